' Builds a listing of client accounts and their partitions, shown either as an on-screen report or
' saved as an Excel file depending on CheckBox5. Both paths walk the form's two shared recordsets
' in nested passes: each client row is matched to its partitions with a Filter. The listing can be
' limited to the accounts linked to the group named in ComboBox1. Rows go either into the
' "rpt_list_cliente" table of a reportviewer passed to Frm_reportes, or into an in-memory ADO
' recordset handed to reporte_excel. The shared recordsets are only requeried here, so they must
' already be open before list_clie runs.
Imports ADODB
Partial Public Class frm_opclient
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Its text is compared with grupos.nombre; when it is non-empty and ComboBox2 is empty, only
    ''' accounts linked to that group through grupos1 are listed.
    ''' </summary>
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' Any text here makes both Select Case conditions false, so no rows are collected in either
    ''' output mode.
    ''' </summary>
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents CheckBox5 As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Client rows shared across the form; list_clie requeries this recordset, narrows it by cuenta
    ''' with Filter, and clears the Filter after each pass.
    ''' </summary>
    Dim rst_clientes As Recordset
    ''' <summary>
    ''' Partition rows, tied to a client by matching their cuenta_mst with the client's cuenta.
    ''' </summary>
    Dim rst_particiones As Recordset

    Private Sub list_clie()
        Try
            ' Unchecked sends the rows to the report viewer; the ElseIf branch builds an Excel
            ' export from the same data.
            If CheckBox5.Checked = False Then
                Dim rptdoc As New reportviewer
                carga_logo(rptdoc)
                Dim oTable As DataTable
                Dim oRow As DataRow
                oTable = rptdoc.Tables("rpt_list_cliente")
                Dim swti As Boolean = True
                ' Select Case on True runs the first Case whose condition is True. ComboBox1 "A"
                ' with ComboBox2 "" takes the group branch; both empty takes the all-clients
                ' branch; ComboBox2 filled matches neither.
                Select Case swti
                    Case (ComboBox2.Text = "" And ComboBox1.Text <> "")
                        Dim rsgrp As New Recordset
                        Dim cmdgrp As New Command
                        cmdgrp.ActiveConnection = dbs
                        cmdgrp.CommandText = "Select grupos1.cuenta_mst, grupos1.id_grupo, grupos.id, grupos.nombre  from grupos1, grupos " & _
                " where grupos.nombre = ? and grupos.id = grupos1.id_grupo"
                        ' The group name is bound as a parameter of up to 255 wide characters
                        ' instead of being joined into the SQL text.
                        cmdgrp.Parameters.Append(cmdgrp.CreateParameter("nombre", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, ComboBox1.Text))
                        rsgrp.Open(cmdgrp, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        Do While Not rsgrp.EOF
                            ' Requery rereads the clients and returns the cursor to the start,
                            ' because the previous group member's pass ended at EOF.
                            rst_clientes.Requery()
                            ' Keeps only the client whose cuenta equals this group member's
                            ' cuenta_mst, so a grupos1 account without a client row adds nothing.
                            rst_clientes.Filter = "cuenta = '" + rsgrp.Fields("cuenta_mst").Value.ToString + "'"
                            Do While Not rst_clientes.EOF
                                rst_particiones.Requery()
                                ' Selects this client's partitions. A client with no partitions
                                ' contributes no row, because each output row is written from a
                                ' partition.
                                rst_particiones.Filter = "cuenta_mst = '" + rst_clientes.Fields("cuenta").Value.ToString + "'"
                                Do While Not rst_particiones.EOF
                                    oRow = oTable.NewRow
                                    oRow("cuenta_mst") = rst_clientes.Fields("cuenta").Value.ToString
                                    oRow("nom_cuenta") = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                                    oRow("num_part") = rst_particiones.Fields("num_part").Value.ToString
                                    oRow("particion") = rst_particiones.Fields("particion").Value.ToString
                                    oTable.Rows.Add(oRow)
                                    rst_particiones.MoveNext()
                                Loop
                                ' Cleared before moving on so the next Requery and Filter start
                                ' from the full partition set.
                                rst_particiones.Filter = ""
                                rst_clientes.MoveNext()
                            Loop
                            rst_clientes.Filter = ""
                            rsgrp.MoveNext()
                        Loop
                        rsgrp.Close()
                    ' With no group chosen, every client is walked and joined with its partitions.
                    Case (ComboBox2.Text = "" And ComboBox1.Text = "")
                        ComboBox1.Text = ""
                        rst_clientes.Requery()
                        Do While Not rst_clientes.EOF
                            rst_particiones.Requery()
                            rst_particiones.Filter = "cuenta_mst = '" + rst_clientes.Fields("cuenta").Value.ToString + "'"
                            Do While Not rst_particiones.EOF
                                oRow = oTable.NewRow
                                oRow("cuenta_mst") = rst_clientes.Fields("cuenta").Value.ToString
                                oRow("nom_cuenta") = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                                oRow("num_part") = rst_particiones.Fields("num_part").Value.ToString
                                oRow("particion") = rst_particiones.Fields("particion").Value.ToString
                                oTable.Rows.Add(oRow)
                                rst_particiones.MoveNext()
                            Loop
                            rst_particiones.Filter = ""
                            rst_clientes.MoveNext()
                        Loop
                        rst_clientes.Filter = ""


                End Select
                ' The report opens only when at least one row was collected; otherwise the method
                ' ends without any message.
                If Not oTable Is Nothing Then
                    If Not oTable.Rows.Count = 0 Then
                        Frm_reportes.cargar_listado_cliente(rptdoc)
                        Frm_reportes.TopLevel = True
                        ' ShowDialog blocks until the report window is closed.
                        Frm_reportes.ShowDialog()
                    End If
                End If
            ElseIf CheckBox5.Checked = True Then
                ' A recordset with no connection that serves as an in-memory table. Its fields
                ' must be appended before Open, and they mirror the four report columns.
                Dim rst_exel As New Recordset
                'Crea el campo cuentas m Variable
                With rst_exel.Fields
                    .Append("cuenta_mst", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Append("nom_cuenta", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("num_part", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Append("particion", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                End With
                rst_exel.Open()
                Dim swti As Boolean = True
                Select Case swti
                    Case (ComboBox2.Text = "" And ComboBox1.Text <> "")
                        Dim rsgrp As New Recordset
                        Dim cmdgrp As New Command
                        cmdgrp.ActiveConnection = dbs
                        cmdgrp.CommandText = "Select grupos1.cuenta_mst, grupos1.id_grupo, grupos.id, grupos.nombre  from grupos1, grupos " & _
                " where grupos.nombre = ? and grupos.id = grupos1.id_grupo"
                        cmdgrp.Parameters.Append(cmdgrp.CreateParameter("nombre", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, ComboBox1.Text))
                        rsgrp.Open(cmdgrp, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        Do While Not rsgrp.EOF
                            rst_clientes.Requery()
                            rst_clientes.Filter = "cuenta = '" + rsgrp.Fields("cuenta_mst").Value.ToString + "'"
                            Do While Not rst_clientes.EOF
                                rst_particiones.Requery()
                                rst_particiones.Filter = "cuenta_mst = '" + rst_clientes.Fields("cuenta").Value.ToString + "'"
                                Do While Not rst_particiones.EOF
                                    ' Each partition produces one row, committed by Update before
                                    ' the cursor moves on.
                                    rst_exel.AddNew()
                                    With rst_exel
                                        .Fields("cuenta_mst").Value = rst_clientes.Fields("cuenta").Value.ToString
                                        .Fields("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                                        .Fields("num_part").Value = rst_particiones.Fields("num_part").Value.ToString
                                        .Fields("particion").Value = rst_particiones.Fields("particion").Value.ToString
                                        .Update()
                                    End With
                                    rst_particiones.MoveNext()
                                Loop
                                rst_particiones.Filter = ""
                                rst_clientes.MoveNext()
                            Loop
                            rst_clientes.Filter = ""
                            rsgrp.MoveNext()
                        Loop
                        rsgrp.Close()
                    Case (ComboBox2.Text = "" And ComboBox1.Text = "")
                        ComboBox1.Text = ""
                        rst_clientes.Requery()
                        Do While Not rst_clientes.EOF
                            rst_particiones.Requery()
                            rst_particiones.Filter = "cuenta_mst = '" + rst_clientes.Fields("cuenta").Value.ToString + "'"
                            Do While Not rst_particiones.EOF
                                rst_exel.AddNew()
                                With rst_exel
                                    .Fields("cuenta_mst").Value = rst_clientes.Fields("cuenta").Value.ToString
                                    .Fields("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                                    .Fields("num_part").Value = rst_particiones.Fields("num_part").Value.ToString
                                    .Fields("particion").Value = rst_particiones.Fields("particion").Value.ToString
                                    .Update()
                                End With
                                rst_particiones.MoveNext()
                            Loop
                            rst_particiones.Filter = ""
                            rst_clientes.MoveNext()
                        Loop
                        rst_clientes.Filter = ""


                End Select
                ' Any idioma value other than "English" gets the Spanish labels.
                If idioma = "English" Then
                    SaveFileDialog1.Filter = "Exel File xls|*.xls"
                    SaveFileDialog1.Title = "Save as"
                Else
                    SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                    SaveFileDialog1.Title = "Guardar Como"
                End If
                ' A cancelled dialog blanks FileName, so the check below treats cancel the same as
                ' no file chosen and shows the warning instead of exporting.
                If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""
                If SaveFileDialog1.FileName <> "" Then
                    ' The export runs even when the recordset is empty, for example when ComboBox2
                    ' had text.
                    Call reporte_excel(rst_exel, SaveFileDialog1.FileName)
                Else
                    If idioma = "English" Then
                        MsgBox("No File Selected", vbExclamation)
                    Else
                        MsgBox("No se Seleccionó ningún Archivo", vbExclamation)
                    End If

                End If
                ' Closes only when State is above zero, meaning the recordset is open, then drops
                ' the reference.
                If Not rst_exel Is Nothing Then
                    If rst_exel.State > 0 Then
                        rst_exel.Close()
                    End If
                    rst_exel = Nothing
                End If
            End If
        Catch ex As Exception
            ' The shared recordsets are left unfiltered when an error cuts a pass short.
            rst_clientes.Filter = ""
            ' Clearing both filters lets the next call start from unfiltered recordsets, even if
            ' the error happened mid-pass.
            rst_particiones.Filter = ""
            MsgBox(ex.Message, vbCritical)
            ' Also resets the legacy Err object so that it does not keep this error.
            Err.Clear()
        End Try
    End Sub

End Class

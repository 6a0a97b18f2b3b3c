' Builds a list of every messaging number stored in whats_msj_conf for a chosen set of client
' accounts, then either shows it as a report or hands it to reporte_excel to write an .xls file
' that the user picks. Two combo boxes set the scope. A group name in ComboBox1 walks that group's
' member accounts, text in ComboBox2 picks one account by its last four characters, and leaving
' both empty takes every client. Each pass requeries and filters the form-level recordset
' rst_clientes, opens per-account queries on the shared connection dbs, and clears the filter
' afterwards so the rest of the form sees all clients again. CheckBox5 chooses between the report
' output and the file output.
Imports GMap
Imports GMap.NET.MapProviders
Imports gma = GMap.NET
Imports GMap.NET.WindowsForms
Imports GMap.NET.WindowsForms.Markers
Imports GMap.NET.CacheProviders
Imports Microsoft.Win32
Imports System.Math
Imports System
Imports System.IO
Imports System.Net.Mail
Imports System.Data.OleDb
Imports System.Security
Imports ADODB
Imports System.Data.SqlClient
Imports System.Threading.Thread
Imports AXVLC
Partial Public Class frm_opclient
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When both combo boxes hold text, no Case matches and no rows are gathered. The report path
    ''' then shows nothing and the file path skips the save dialog, with no message in either.
    ''' </summary>
    Private Sub list_telegram()
        Try
            ' Unchecked gathers rows into the report's DataTable; checked gathers the same four
            ' columns into an in-memory ADO recordset for export.
            If CheckBox5.Checked = False Then

                Dim rep As New reportviewer
                carga_logo(rep)
                ' Rows go straight into the rpt_list_telegram table owned by rep, so the report
                ' object later passed to Frm_reportes already carries the data.
                Dim dt As DataTable = rep.Tables.Item("rpt_list_telegram")
                Dim dw As DataRow
                Dim valor As Boolean = True
                ' Select Case True runs the first Case whose condition evaluates to True. The
                ' three conditions cover group only, neither, and account only, so at most one of
                ' them applies.
                Select Case valor
                    Case ComboBox2.Text = "" And ComboBox1.Text <> ""

                        Dim rst_grupos1 As New ADODB.Recordset()
                        ' The group name must match exactly. Single quotes are doubled so a name
                        ' with an apostrophe stays a valid SQL literal. Each returned row names
                        ' one member account in cuenta_mst.
                        rst_grupos1.Open("select grupos1.cuenta_mst,grupos1.id_grupo,grupos.id, grupos.nombre  from grupos1, grupos  where " _
                    + "grupos.nombre = '" + Replace(ComboBox1.Text, "'", "''") + "' and grupos.id = grupos1.id_grupo", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                        While rst_grupos1.EOF = False

                            ' Requery restarts the shared recordset from current data at its first
                            ' record before the filter narrows it to the member account currently
                            ' being visited.
                            rst_clientes.Requery()
                            rst_clientes.Filter = "cuenta = '" + rst_grupos1.Fields.Item("cuenta_mst").Value.ToString + "'"


                            While rst_clientes.EOF = False

                                Dim rst_telegram As New ADODB.Recordset()
                                ' One query per client, opened and closed inside the loop. An
                                ' account with no whats_msj_conf rows adds nothing, and one with
                                ' several adds a row for each, repeating the account and name.
                                rst_telegram.Open("select * from whats_msj_conf where cuenta = '" + Replace(rst_clientes.Fields.Item("cuenta").Value.ToString, "'", "''") + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                                While rst_telegram.EOF = False

                                    dw = dt.NewRow()
                                    dw.Item("cuenta_mst") = rst_clientes.Fields.Item("cuenta").Value.ToString
                                    dw.Item("nom_cuenta") = valida_text_rep(rst_clientes.Fields.Item("nombre").Value.ToString)
                                    ' The report's num_telegram column is filled from the num_sms
                                    ' field.
                                    dw.Item("num_telegram") = rst_telegram.Fields.Item("num_sms").Value.ToString
                                    ' ToString on a DBNull gives an empty string, so a null
                                    ' reference and a blank one both become an empty cell without
                                    ' passing through valida_text_rep.
                                    If rst_telegram.Fields.Item("referencia").Value.ToString <> "" Then
                                        dw.Item("referencia") = valida_text_rep(rst_telegram.Fields.Item("referencia").Value.ToString)
                                    Else
                                        dw.Item("referencia") = ""
                                    End If
                                    dt.Rows.Add(dw)
                                    rst_telegram.MoveNext()
                                End While
                                rst_telegram.Close()
                                rst_clientes.MoveNext()
                            End While
                            ' Clearing the filter before the next member leaves rst_clientes
                            ' unfiltered for the next Requery and for other code on the form.
                            rst_clientes.Filter = ""
                            rst_grupos1.MoveNext()
                        End While
                        rst_grupos1.Close()

                    ' No group and no account selects every client, with no filter applied.
                    Case ComboBox2.Text = "" And ComboBox1.Text = ""

                        ComboBox1.Text = ""
                        rst_clientes.Requery()
                        While rst_clientes.EOF = False

                            Dim rst_telegram As New ADODB.Recordset()
                            rst_telegram.Open("select * from whats_msj_conf where cuenta = '" + Replace(rst_clientes.Fields.Item("cuenta").Value.ToString, "'", "''") + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                            While rst_telegram.EOF = False


                                dw = dt.NewRow()
                                dw.Item("cuenta_mst") = rst_clientes.Fields.Item("cuenta").Value.ToString
                                dw.Item("nom_cuenta") = valida_text_rep(rst_clientes.Fields.Item("nombre").Value.ToString)
                                dw.Item("num_telegram") = rst_telegram.Fields.Item("num_sms").Value.ToString
                                If rst_telegram.Fields.Item("referencia").Value.ToString <> "" Then
                                    dw.Item("referencia") = valida_text_rep(rst_telegram.Fields.Item("referencia").Value.ToString)
                                Else
                                    dw.Item("referencia") = ""
                                End If
                                dt.Rows.Add(dw)
                                rst_telegram.MoveNext()
                            End While
                            rst_telegram.Close()
                            rst_clientes.MoveNext()
                        End While
                        rst_clientes.Filter = ""

                    Case ComboBox1.Text = "" And ComboBox2.Text <> ""

                        ComboBox1.Text = ""
                        rst_clientes.Requery()
                        ' Only the last four characters of the ComboBox2 text are used as the
                        ' account. For example, "Name 0123" gives the filter cuenta = '0123', and
                        ' text shorter than four characters is used whole.
                        rst_clientes.Filter = "cuenta = '" + (Microsoft.VisualBasic.Right(ComboBox2.Text, 4)) + "'"
                        While rst_clientes.EOF = False

                            Dim rst_telegram As New ADODB.Recordset()
                            rst_telegram.Open("select * from whats_msj_conf where cuenta = '" + Replace(rst_clientes.Fields.Item("cuenta").Value.ToString, "'", "''") + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                            While rst_telegram.EOF = False

                                dw = dt.NewRow()
                                dw.Item("cuenta_mst") = rst_clientes.Fields.Item("cuenta").Value.ToString
                                dw.Item("nom_cuenta") = valida_text_rep(rst_clientes.Fields.Item("nombre").Value.ToString)
                                dw.Item("num_telegram") = rst_telegram.Fields.Item("num_sms").Value.ToString
                                If rst_telegram.Fields.Item("referencia").Value.ToString <> "" Then
                                    dw.Item("referencia") = valida_text_rep(rst_telegram.Fields.Item("referencia").Value.ToString)
                                Else
                                    dw.Item("referencia") = ""
                                End If
                                dt.Rows.Add(dw)
                                rst_telegram.MoveNext()
                            End While
                            rst_telegram.Close()
                            rst_clientes.MoveNext()
                        End While
                        rst_clientes.Filter = ""
                End Select


                ' The report form opens modally only when at least one row was gathered; an empty
                ' result ends quietly.
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        ' The report object is loaded into the form before ShowDialog, so the
                        ' dialog opens with its data in place.
                        Frm_reportes.cargar_listado_telegram(rep)
                        Frm_reportes.TopLevel = True
                        Frm_reportes.ShowDialog()
                    End If
                End If


            ElseIf CheckBox5.Checked = True Then

                ' This recordset has no connection behind it. Its fields have to be appended
                ' before Open, and the sizes bound the text each field accepts: 25 for account and
                ' number, 255 for name and reference.
                Dim rst_info_excel As New ADODB.Recordset
                With rst_info_excel.Fields
                    .Append("cuenta_mst", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Append("nom_cuenta", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("num_telegram", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Append("referencia", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                End With
                rst_info_excel.Open()


                Dim valor As Boolean = True
                Select Case valor

                    Case ComboBox2.Text = "" And ComboBox1.Text <> ""

                        Dim rst_grupos1 As New ADODB.Recordset()
                        rst_grupos1.Open("select grupos1.cuenta_mst,grupos1.id_grupo,grupos.id, grupos.nombre  from grupos1, grupos  where " _
                    + "grupos.nombre = '" + Replace(ComboBox1.Text, "'", "''") + "' and grupos.id = grupos1.id_grupo", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                        ' Same group walk as the report path, writing into rst_info_excel instead
                        ' of the DataTable.
                        While rst_grupos1.EOF = False
                            rst_clientes.Requery()
                            rst_clientes.Filter = "cuenta = '" + rst_grupos1.Fields.Item("cuenta_mst").Value.ToString + "'"
                            While rst_clientes.EOF = False


                                Dim rst_telegram As New ADODB.Recordset()
                                rst_telegram.Open("select * from whats_msj_conf where cuenta = '" + Replace(rst_clientes.Fields.Item("cuenta").Value.ToString, "'", "''") + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                                While rst_telegram.EOF = False

                                    With rst_info_excel
                                        ' AddNew followed by Update commits each row to the
                                        ' in-memory recordset and leaves the cursor on that new
                                        ' row.
                                        .AddNew()
                                        .Fields.Item("cuenta_mst").Value = rst_clientes.Fields.Item("cuenta").Value.ToString
                                        .Fields.Item("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields.Item("nombre").Value.ToString)
                                        .Fields.Item("num_telegram").Value = rst_telegram.Fields.Item("num_sms").Value.ToString
                                        If rst_telegram.Fields.Item("referencia").Value.ToString <> "" Then
                                            .Fields.Item("referencia").Value = valida_text_rep(rst_telegram.Fields.Item("referencia").Value.ToString)
                                        Else
                                            .Fields.Item("referencia").Value = ""
                                        End If
                                        .Update()
                                    End With

                                    rst_telegram.MoveNext()
                                End While
                                rst_telegram.Close()

                                rst_clientes.MoveNext()
                            End While
                            rst_clientes.Filter = ""

                            rst_grupos1.MoveNext()

                        End While
                        rst_grupos1.Close()

                    Case ComboBox2.Text = "" And ComboBox1.Text = ""

                        ComboBox1.Text = ""
                        rst_clientes.Requery()
                        ' Every client, unfiltered, as in the report path.
                        While rst_clientes.EOF = False


                            Dim rst_telegram As New ADODB.Recordset()
                            rst_telegram.Open("select * from whats_msj_conf where cuenta = '" + Replace(rst_clientes.Fields.Item("cuenta").Value.ToString, "'", "''") + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                            While rst_telegram.EOF = False

                                With rst_info_excel
                                    .AddNew()
                                    .Fields.Item("cuenta_mst").Value = rst_clientes.Fields.Item("cuenta").Value.ToString
                                    .Fields.Item("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields.Item("nombre").Value.ToString)
                                    .Fields.Item("num_telegram").Value = rst_telegram.Fields.Item("num_sms").Value.ToString
                                    If rst_telegram.Fields.Item("referencia").Value.ToString <> "" Then
                                        .Fields.Item("referencia").Value = valida_text_rep(rst_telegram.Fields.Item("referencia").Value.ToString)
                                    Else
                                        .Fields.Item("referencia").Value = ""
                                    End If
                                    .Update()
                                End With

                                rst_telegram.MoveNext()
                            End While
                            rst_telegram.Close()

                            rst_clientes.MoveNext()
                        End While
                        rst_clientes.Filter = ""

                    Case ComboBox1.Text = "" And ComboBox2.Text <> ""

                        ComboBox1.Text = ""
                        rst_clientes.Requery()
                        ' Same account selection as the report path, taken from the last four
                        ' characters of ComboBox2.
                        rst_clientes.Filter = "cuenta = '" + (Microsoft.VisualBasic.Right(ComboBox2.Text, 4)) + "'"
                        While rst_clientes.EOF = False

                            Dim rst_telegram As New ADODB.Recordset()
                            rst_telegram.Open("select * from whats_msj_conf where cuenta = '" + Replace(rst_clientes.Fields.Item("cuenta").Value.ToString, "'", "''") + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                            While rst_telegram.EOF = False


                                With rst_info_excel
                                    .AddNew()
                                    .Fields.Item("cuenta_mst").Value = rst_clientes.Fields.Item("cuenta").Value.ToString
                                    .Fields.Item("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields.Item("nombre").Value.ToString)
                                    .Fields.Item("num_telegram").Value = rst_telegram.Fields.Item("num_sms").Value.ToString
                                    If rst_telegram.Fields.Item("referencia").Value.ToString <> "" Then
                                        .Fields.Item("referencia").Value = valida_text_rep(rst_telegram.Fields.Item("referencia").Value.ToString)
                                    Else
                                        .Fields.Item("referencia").Value = ""
                                    End If
                                    .Update()
                                End With

                                rst_telegram.MoveNext()
                            End While
                            rst_telegram.Close()

                            rst_clientes.MoveNext()
                        End While
                        rst_clientes.Filter = ""
                End Select

                ' After at least one AddNew and Update, the cursor sits on the last added row and
                ' EOF is False. With no rows the recordset is empty, EOF is True, and the save
                ' dialog is never shown.
                If rst_info_excel.EOF = False Then
                    ' The value "English" picks English dialog text; any other value of idioma
                    ' gets the Spanish text.
                    If idioma = "English" Then
                        SaveFileDialog1.Filter = "Exel File xls|*.xls"
                        SaveFileDialog1.Title = "Save as"
                    Else
                        SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                        SaveFileDialog1.Title = "Guardar Como"
                    End If
                    ' FileName persists on the dialog component between uses, so clearing it on
                    ' any non-OK result keeps a previous save's path from being reused after a
                    ' cancel.
                    If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""

                    ' An empty FileName, as a cancelled dialog leaves it, is treated as no file
                    ' chosen.
                    If SaveFileDialog1.FileName <> "" Then
                        ' The recordset is passed while still open and is closed below only after
                        ' reporte_excel returns.
                        reporte_excel(rst_info_excel, SaveFileDialog1.FileName)
                    Else
                        If idioma = "English" Then
                            MsgBox("No File Selected", vbExclamation)
                        Else
                            MsgBox("No se Seleccionó ningún Archivo", vbExclamation)
                        End If
                    End If
                End If
                If Not rst_info_excel Is Nothing Then
                    ' A State above zero means the recordset is still open. Close is called only
                    ' then, because calling Close on a recordset that is already closed raises an
                    ' ADO error.
                    If rst_info_excel.State > 0 Then
                        Call rst_info_excel.Close()
                    End If
                    rst_info_excel = Nothing
                End If
            Else
                MsgBox("No se Encontraron Registros", MsgBoxStyle.Critical, "Alerta")
            End If
        Catch ex As Exception
            ' The shared recordsets are left unfiltered when an error cuts a pass short.
            rst_clientes.Filter = ""
            ' The exception text is shown as it is. Err.Clear then resets the VB Err object so
            ' later code checking Err does not see this failure.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Err.Clear()
        End Try
    End Sub
End Class

' Lists the SMS message configurations of client accounts, either as an on-screen report or as an
' Excel export, depending on CheckBox5. The scope comes from two combo boxes: a group name in
' ComboBox1 expands to its member accounts, a client entry in ComboBox2 narrows the list to one
' account, and leaving both empty covers every client. For each chosen account, the shared
' rst_clientes recordset supplies the account name and sms_msj_conf supplies one output row per
' configured message. During a pass, rst_clientes is requeried and filtered, and its filter is
' cleared afterwards so the shared recordset again shows all clients.
Imports ADODB

Partial Public Class frm_opclient
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Both modes build one output row per sms_msj_conf record for the selected accounts, with the
    ''' columns cuenta_mst, nom_cuenta, num_sms and referencia. Nothing is shown or saved when no
    ''' rows result. Select Case True tests the three scope cases in order, and when both combo
    ''' boxes hold text none of them matches, so the table or recordset stays empty.
    ''' </summary>
    Private Sub list_mensajes()
        Try
            ' Unchecked means the on-screen report path; the checked path writes the same columns
            ' to an in-memory recordset for export instead.
            If CheckBox5.Checked = False Then
                Dim rep_mensajes As New reportviewer
                ' carga_logo receives the report object before any rows are added to it.
                carga_logo(rep_mensajes)
                ' The DataTable is looked up by name inside the report object; the rows added here
                ' are what cargar_listado_sms_msj later receives.
                Dim Table_mensajes As DataTable = rep_mensajes.Tables("rpt_list_mensajes")
                Dim tbl_rowl As DataRow
                Select Case True
                    ' Group scope: only a group name is chosen, so the accounts come from the
                    ' grupos1 membership rows joined to the grupos row with that name.
                    Case ComboBox2.Text = "" And ComboBox1.Text <> ""
                        Dim rst_msj_conf As New ADODB.Recordset
                        With rst_msj_conf
                            ' Single quotes in the group name are doubled so a name such as
                            ' O'Brien stays inside the SQL string literal. A name that matches no
                            ' group gives an empty recordset and no rows.
                            .Open("select grupos1.cuenta_mst,grupos1.id_grupo,grupos.id, grupos.nombre  from grupos1, grupos " & _
                                  " where grupos.nombre = '" & Replace(ComboBox1.Text, "'", "''") & "' and grupos.id = grupos1.id_grupo", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                            While Not .EOF
                                ' Requery rereads the shared client recordset for each group
                                ' member, so the filter below starts from fresh data and the first
                                ' record.
                                rst_clientes.Requery()
                                ' Narrows rst_clientes to the member account; if that account is
                                ' not among the clients, the filter leaves the recordset at EOF
                                ' and the member adds no rows.
                                rst_clientes.Filter = "cuenta = '" & .Fields("cuenta_mst").Value.ToString & "'"
                                While Not rst_clientes.EOF
                                    Dim rst_msj_sms As New ADODB.Recordset
                                    With rst_msj_sms
                                        ' Runs one query per client, and each returned
                                        ' configuration becomes one report row. An account with
                                        ' three sms_msj_conf records yields three rows, and an
                                        ' account with none yields nothing.
                                        .Open("select * from sms_msj_conf where cuenta = '" & rst_clientes.Fields("cuenta").Value.ToString & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                                        While Not .EOF
                                            tbl_rowl = Table_mensajes.NewRow()
                                            tbl_rowl("cuenta_mst") = rst_clientes.Fields("cuenta").Value.ToString
                                            tbl_rowl("nom_cuenta") = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                                            tbl_rowl("num_sms") = .Fields("num_sms").Value.ToString
                                            ' An empty reference is stored directly as an empty
                                            ' string rather than passed through valida_text_rep.
                                            If .Fields("referencia").Value.ToString <> "" Then
                                                tbl_rowl("referencia") = valida_text_rep(.Fields("referencia").Value.ToString)
                                            Else
                                                tbl_rowl("referencia") = ""
                                            End If
                                            Table_mensajes.Rows.Add(tbl_rowl)
                                            .MoveNext()
                                        End While
                                        .Close()
                                    End With
                                    rst_clientes.MoveNext()
                                End While
                                ' Clearing the filter before moving to the next member leaves
                                ' rst_clientes showing all clients once the loop ends.
                                rst_clientes.Filter = ""
                                .MoveNext()
                            End While
                            .Close()
                        End With
                    ' All-clients scope: with neither box filled, every record in rst_clientes
                    ' after the requery is walked without a filter.
                    Case ComboBox2.Text = "" And ComboBox1.Text = ""
                        ComboBox1.Text = ""
                        rst_clientes.Requery()
                        While Not rst_clientes.EOF
                            Dim rst_msj_sms As New ADODB.Recordset
                            With rst_msj_sms
                                .Open("select * from sms_msj_conf where cuenta = '" & rst_clientes.Fields("cuenta").Value.ToString & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                                While Not .EOF
                                    tbl_rowl = Table_mensajes.NewRow()
                                    tbl_rowl("cuenta_mst") = rst_clientes.Fields("cuenta").Value.ToString
                                    tbl_rowl("nom_cuenta") = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                                    tbl_rowl("num_sms") = .Fields("num_sms").Value.ToString
                                    If .Fields("referencia").Value.ToString <> "" Then
                                        tbl_rowl("referencia") = valida_text_rep(.Fields("referencia").Value.ToString)
                                    Else
                                        tbl_rowl("referencia") = ""
                                    End If
                                    Table_mensajes.Rows.Add(tbl_rowl)
                                    .MoveNext()
                                End While
                                .Close()
                            End With
                            rst_clientes.MoveNext()
                        End While
                        rst_clientes.Filter = ""
                    ' Single-client scope: only ComboBox2 is filled.
                    Case ComboBox1.Text = "" And ComboBox2.Text <> ""
                        ComboBox1.Text = ""
                        rst_clientes.Requery()
                        ' The account code is the last four characters of the ComboBox2 text, so
                        ' an entry ending in 0123 filters to cuenta '0123'; text shorter than four
                        ' characters is used whole.
                        rst_clientes.Filter = "cuenta = '" & Microsoft.VisualBasic.Right(ComboBox2.Text, 4) & "'"
                        While Not rst_clientes.EOF
                            Dim rst_msj_sms As New ADODB.Recordset
                            With rst_msj_sms
                                .Open("select * from sms_msj_conf where cuenta = '" & rst_clientes.Fields("cuenta").Value.ToString & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                                While Not .EOF
                                    tbl_rowl = Table_mensajes.NewRow()
                                    tbl_rowl("cuenta_mst") = rst_clientes.Fields("cuenta").Value.ToString
                                    tbl_rowl("nom_cuenta") = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                                    tbl_rowl("num_sms") = .Fields("num_sms").Value.ToString
                                    If .Fields("referencia").Value.ToString <> "" Then
                                        tbl_rowl("referencia") = valida_text_rep(.Fields("referencia").Value.ToString)
                                    Else
                                        tbl_rowl("referencia") = ""
                                    End If
                                    Table_mensajes.Rows.Add(tbl_rowl)
                                    .MoveNext()
                                End While
                                .Close()
                            End With
                            rst_clientes.MoveNext()
                        End While
                        rst_clientes.Filter = ""
                End Select
                ' The Tables lookup returns Nothing when the report object has no table of that
                ' name, hence this guard before counting rows.
                If Not Table_mensajes Is Nothing Then
                    ' An empty result shows nothing and gives the user no message.
                    If Table_mensajes.Rows.Count > 0 Then
                        ' Hands the filled report object to the report form; ShowDialog then opens
                        ' it modally, so this method waits until the user closes it.
                        Call Frm_reportes.cargar_listado_sms_msj(rep_mensajes)
                        Frm_reportes.TopLevel = True
                        Frm_reportes.ShowDialog()
                    End If
                End If
            ElseIf CheckBox5.Checked = True Then
                ' Export path: a disconnected recordset with no connection is built field by field
                ' and holds the rows that reporte_excel later writes.
                Dim rs As New ADODB.Recordset
                With rs
                    ' Fields must be appended before Open. cuenta_mst holds up to 25 characters
                    ' and the other three up to 255, all nullable.
                    .Fields.Append("cuenta_mst", ADODB.DataTypeEnum.adVarWChar, 25, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Fields.Append("nom_cuenta", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Fields.Append("num_sms", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Fields.Append("referencia", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Open()
                End With
                ' Uses the same three scope cases and queries as the report path; only the
                ' destination of each row differs.
                Select Case True
                    Case ComboBox2.Text = "" And ComboBox1.Text <> ""
                        Dim rst_msj_conf As New ADODB.Recordset
                        With rst_msj_conf
                            .Open("select grupos1.cuenta_mst,grupos1.id_grupo,grupos.id, grupos.nombre  from grupos1, grupos " & _
                                  " where grupos.nombre = '" & Replace(ComboBox1.Text, "'", "''") & "' and grupos.id = grupos1.id_grupo", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                            While Not .EOF
                                rst_clientes.Requery()
                                rst_clientes.Filter = "cuenta = '" & .Fields("cuenta_mst").Value.ToString & "'"
                                While Not rst_clientes.EOF
                                    Dim rst_msj_sms As New ADODB.Recordset
                                    With rst_msj_sms
                                        .Open("select * from sms_msj_conf where cuenta = '" & rst_clientes.Fields("cuenta").Value.ToString & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                                        While Not .EOF
                                            With rs
                                                ' AddNew then Update commits each row into the
                                                ' in-memory recordset and leaves the new row as the
                                                ' current record.
                                                .AddNew()
                                                .Fields("cuenta_mst").Value = rst_clientes.Fields("cuenta").Value.ToString
                                                .Fields("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                                                .Fields("num_sms").Value = rst_msj_sms.Fields("num_sms").Value.ToString
                                                If rst_msj_sms.Fields("referencia").Value.ToString <> "" Then
                                                    .Fields("referencia").Value = valida_text_rep(rst_msj_sms.Fields("referencia").Value.ToString)
                                                Else
                                                    .Fields("referencia").Value = ""
                                                End If
                                                ' Update writes only to the in-memory recordset; no
                                                ' database table is changed by this loop.
                                                .Update()
                                            End With
                                            .MoveNext()
                                        End While
                                        .Close()
                                    End With
                                    rst_clientes.MoveNext()
                                End While
                                rst_clientes.Filter = ""
                                .MoveNext()
                            End While
                            .Close()
                        End With
                    ' All-clients scope, walked exactly as in the report path.
                    Case ComboBox2.Text = "" And ComboBox1.Text = ""
                        ComboBox1.Text = ""
                        rst_clientes.Requery()
                        While Not rst_clientes.EOF
                            Dim rst_msj_sms As New ADODB.Recordset
                            With rst_msj_sms
                                .Open("select * from sms_msj_conf where cuenta = '" & rst_clientes.Fields("cuenta").Value.ToString & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                                While Not .EOF
                                    With rs
                                        .AddNew()
                                        .Fields("cuenta_mst").Value = rst_clientes.Fields("cuenta").Value.ToString
                                        .Fields("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                                        .Fields("num_sms").Value = rst_msj_sms.Fields("num_sms").Value.ToString
                                        If rst_msj_sms.Fields("referencia").Value.ToString <> "" Then
                                            .Fields("referencia").Value = valida_text_rep(rst_msj_sms.Fields("referencia").Value.ToString)
                                        Else
                                            .Fields("referencia").Value = ""
                                        End If
                                        .Update()
                                    End With
                                    .MoveNext()
                                End While
                                .Close()
                            End With
                            rst_clientes.MoveNext()
                        End While
                        rst_clientes.Filter = ""
                    ' Single-client scope, matching the report path's third case.
                    Case ComboBox1.Text = "" And ComboBox2.Text <> ""
                        ComboBox1.Text = ""
                        rst_clientes.Requery()
                        ' Uses the same last-four-characters account code as the report path.
                        rst_clientes.Filter = "cuenta = '" & Microsoft.VisualBasic.Right(ComboBox2.Text, 4) & "'"
                        While Not rst_clientes.EOF
                            Dim rst_msj_sms As New ADODB.Recordset
                            With rst_msj_sms
                                .Open("select * from sms_msj_conf where cuenta = '" & rst_clientes.Fields("cuenta").Value.ToString & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                                While Not .EOF
                                    With rs
                                        .AddNew()
                                        .Fields("cuenta_mst").Value = rst_clientes.Fields("cuenta").Value.ToString
                                        .Fields("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                                        .Fields("num_sms").Value = rst_msj_sms.Fields("num_sms").Value.ToString
                                        If rst_msj_sms.Fields("referencia").Value.ToString <> "" Then
                                            .Fields("referencia").Value = valida_text_rep(rst_msj_sms.Fields("referencia").Value.ToString)
                                        Else
                                            .Fields("referencia").Value = ""
                                        End If
                                        .Update()
                                    End With
                                    .MoveNext()
                                End While
                                .Close()
                            End With
                            rst_clientes.MoveNext()
                        End While
                        rst_clientes.Filter = ""
                End Select
                ' Each Update leaves the last added row current, so EOF is False here exactly when
                ' at least one row was added. An empty recordset is at EOF and skips the save
                ' dialog.
                If rs.EOF = False Then
                    ' The dialog filter and title follow the idioma setting, English or Spanish.
                    If idioma = "English" Then
                        SaveFileDialog1.Filter = "Exel File xls|*.xls"
                        SaveFileDialog1.Title = "Save as"
                    Else
                        SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                        SaveFileDialog1.Title = "Guardar Como"
                    End If
                    ' A cancelled dialog clears FileName, so cancelling falls into the same "no
                    ' file selected" warning as an empty name.
                    If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""
                    ' A non-empty name hands the whole recordset and the chosen path to
                    ' reporte_excel.
                    If SaveFileDialog1.FileName <> "" Then
                        Call reporte_excel(rs, SaveFileDialog1.FileName)
                    Else
                        If idioma = "English" Then
                            MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                        Else
                            MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                        End If
                    End If
                End If
                If Not rs Is Nothing Then
                    ' State 0 is adStateClosed, so only an open recordset is closed before the
                    ' reference is released.
                    If rs.State > 0 Then rs.Close()
                    rs = Nothing
                End If
            Else
                MsgBox("No se Encontraron Registros", MsgBoxStyle.Critical, "Alerta")
            End If
        Catch ex As Exception
            ' The shared recordsets are left unfiltered when an error cuts a pass short.
            rst_clientes.Filter = ""
            ' Any ADO or report error ends the whole listing and shows its message; rows collected
            ' so far are neither shown nor saved.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Err.Clear()
        End Try
    End Sub
End Class

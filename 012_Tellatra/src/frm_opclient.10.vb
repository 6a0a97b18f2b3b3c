' Builds a per-client listing of the rows of the panel table, either as a report shown in
' Frm_reportes or as a spreadsheet handed to reporte_excel. The single method reads the form's
' controls to choose the scope: a group name in ComboBox1, a client entry in ComboBox2, or neither
' for every client. For each chosen client it walks the class-level rst_clientes recordset over
' the shared connection dbs, queries that client's panel rows, and copies them field by field. The
' copies go into a DataTable of a reportviewer object or into an in-memory ADODB recordset. Both
' outputs use the same sixteen column names, so a column change must be repeated in all six copy
' blocks.
Imports System.IO
Imports ADODB
Imports System.Data.SqlClient
Imports System.Threading.Thread

Partial Public Class frm_opclient

#Region "modificaciones"

    ''' <summary>
    ''' Takes no parameters and returns nothing, so every input comes from form state: CheckBox5
    ''' picks the output, ComboBox1 and ComboBox2 pick the scope, idioma picks the message language,
    ''' and rst_clientes and dbs supply the data. The scopes are tested with Select Case True, so
    ''' the first true case runs. When both combo boxes hold text no case matches, no rows are
    ''' gathered, and neither the report nor the save dialog appears. Any exception ends the whole
    ''' pass in the Catch block at the end.
    ''' </summary>
    Private Sub list_panel()
        'Listado nuevo para Panel
        Try
            ' Unchecked CheckBox5 sends the rows to an on-screen report, and the checked branch
            ' further down builds a spreadsheet instead. Both branches run the same queries for
            ' the same scopes, so they gather the same rows.
            If CheckBox5.Checked = False Then
                ' A new reportviewer object is created on every call and handed to carga_logo
                ' before any panel row is added.
                Dim rpt_panel As New reportviewer
                carga_logo(rpt_panel)

                ' The table is looked up by the name rpt_panel. Every column name written below,
                ' cuenta_mst through dls_cod, must exist in it, or the assignment throws and
                ' control jumps to the Catch block.
                Dim tabla_panel As DataTable = rpt_panel.Tables.Item("rpt_panel") 'Se agrega la dentro de sus tablas

                ' Declared once and reused: each NewRow call below gives it a fresh detached row,
                ' so no row object is added twice.
                Dim ln_datarow_panel As DataRow

                '###Reporte por Cliente
                Select Case True
                    ' Group scope: ComboBox2 is empty and ComboBox1 names a group. The accounts in
                    ' that group are listed first, and then each account's client row and panel
                    ' rows are read in turn.
                    Case ComboBox2.Text = "" And ComboBox1.Text <> ""
                        ' Holds the account list for the group. It is opened read-only and is
                        ' closed once every account has been walked.
                        Dim rs_grupos As New ADODB.Recordset

                        ' Joins grupos1 to grupos on the group id and keeps only the group whose
                        ' nombre equals the combo text. Single quotes in the name are doubled so
                        ' the text stays one SQL string literal; for example, a name typed as
                        ' Sur's is sent as 'Sur''s'. Only cuenta_mst is read from the result.
                        rs_grupos.Open("select grupos1.cuenta_mst,grupos1.id_grupo,grupos.id, grupos.nombre " & _
                                " from grupos1, grupos " & _
                                " where grupos.nombre = '" & Replace(ComboBox1.Text, "'", "''") & "' and grupos.id = grupos1.id_grupo", dbs, CursorType:=ADODB.CursorTypeEnum.adOpenDynamic, Locktype:=ADODB.LockTypeEnum.adLockReadOnly, Options:=ADODB.CommandTypeEnum.adCmdUnspecified)


                        ' One pass per row of the join. If the same account appears twice in the
                        ' group, its panels are listed twice. If the group has no accounts or the
                        ' name matches nothing, the loop does not run and no rows are added.
                        Do While Not rs_grupos.EOF
                            ' Requery re-reads rst_clientes from the database before the filter is
                            ' applied. The search then starts from the current client set and not
                            ' from the EOF position left by the previous account.
                            rst_clientes.Requery()
                            ' Narrows rst_clientes to the rows whose cuenta equals this account
                            ' and leaves it on the first match. The filter stays in force until it
                            ' is cleared after the inner loop.
                            rst_clientes.Filter = "cuenta = '" & rs_grupos.Fields("cuenta_mst").Value.ToString & "'"

                            ' Usually one client row per account, but the loop walks every row
                            ' that passes the filter. An account with no client row adds nothing.
                            Do While Not rst_clientes.EOF



                                Dim rst_panel As New ADODB.Recordset
                                ' Panel rows are only read. The query runs once per client and
                                ' is closed before the next client.
                                rst_panel.Open("select * from panel where cuenta_mst = '" & rst_clientes.Fields("cuenta").Value.ToString & "'", dbs, CursorType:=ADODB.CursorTypeEnum.adOpenDynamic, Locktype:=ADODB.LockTypeEnum.adLockReadOnly, Options:=ADODB.CommandTypeEnum.adCmdUnspecified)

                                ' When a client has no panel rows, the loop body never runs and
                                ' the client is left out of the listing entirely. Client data is
                                ' written only alongside a panel row.
                                Do While rst_panel.EOF = False
                                    ' NewRow builds a row with the table's schema, but the row
                                    ' becomes part of the table only at Rows.Add below. An
                                    ' exception before that point discards it.
                                    ln_datarow_panel = tabla_panel.NewRow()

                                    ' The account and the client name come from the client row and
                                    ' are repeated on every panel row of that client.
                                    ln_datarow_panel.Item("cuenta_mst") = rst_clientes.Fields("cuenta").Value.ToString
                                    ' Free-text columns go through valida_text_rep: nombre,
                                    ' ubicacion, observaciones and the five nullable columns
                                    ' further down. The remaining columns, such as marca, numero
                                    ' and direccion_ip, are copied as plain ToString.
                                    ln_datarow_panel.Item("nom_cuenta") = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)

                                    ''tabla de panel
                                    ln_datarow_panel.Item("marca") = rst_panel.Fields("marca").Value.ToString
                                    ' A null in these plain columns still yields an empty string,
                                    ' because ToString on DBNull returns an empty string. Only
                                    ' tecnico and the code columns below are tested with IsDBNull.
                                    ln_datarow_panel.Item("modelo") = rst_panel.Fields("modelo").Value.ToString
                                    ln_datarow_panel.Item("version") = rst_panel.Fields("version").Value.ToString
                                    ln_datarow_panel.Item("ubicacion") = valida_text_rep(rst_panel.Fields("ubicacion").Value.ToString)
                                    ln_datarow_panel.Item("numero") = rst_panel.Fields("numero").Value.ToString
                                    ln_datarow_panel.Item("bkp_numero") = rst_panel.Fields("bkp_numero").Value.ToString
                                    ln_datarow_panel.Item("direccion_ip") = rst_panel.Fields("direccion_ip").Value.ToString
                                    ' fecha_inst is stored as text, in whatever form ToString
                                    ' gives for the database value.
                                    ln_datarow_panel.Item("fecha_inst") = rst_panel.Fields("fecha_inst").Value.ToString
                                    ln_datarow_panel.Item("observaciones") = valida_text_rep(rst_panel.Fields("observaciones").Value.ToString)
                                    ' For tecnico and the four code columns, a null value is
                                    ' written directly as an empty string, so valida_text_rep is
                                    ' not called for a null value.
                                    If Not IsDBNull(rst_panel.Fields("tecnico").Value) Then
                                        ln_datarow_panel.Item("tecnico") = valida_text_rep(rst_panel.Fields("tecnico").Value.ToString)
                                    Else
                                        ln_datarow_panel.Item("tecnico") = ""
                                    End If
                                    If Not IsDBNull(rst_panel.Fields("coaccion_cod").Value) Then
                                        ln_datarow_panel.Item("coaccion_cod") = valida_text_rep(rst_panel.Fields("coaccion_cod").Value.ToString)
                                    Else
                                        ln_datarow_panel.Item("coaccion_cod") = ""
                                    End If
                                    If Not IsDBNull(rst_panel.Fields("master_cod").Value) Then
                                        ln_datarow_panel.Item("master_cod") = valida_text_rep(rst_panel.Fields("master_cod").Value.ToString)
                                    Else
                                        ln_datarow_panel.Item("master_cod") = ""
                                    End If
                                    If Not IsDBNull(rst_panel.Fields("install_cod").Value) Then
                                        ln_datarow_panel.Item("install_cod") = valida_text_rep(rst_panel.Fields("install_cod").Value.ToString)
                                    Else
                                        ln_datarow_panel.Item("install_cod") = ""
                                    End If
                                    If Not IsDBNull(rst_panel.Fields("dls_cod").Value) Then
                                        ln_datarow_panel.Item("dls_cod") = valida_text_rep(rst_panel.Fields("dls_cod").Value.ToString)
                                    Else
                                        ln_datarow_panel.Item("dls_cod") = ""
                                    End If
                                    ' Only now does the row join tabla_panel and count toward the
                                    ' Rows.Count test that decides whether the report opens.
                                    tabla_panel.Rows.Add(ln_datarow_panel)
                                    rst_panel.MoveNext()
                                Loop
                                rst_panel.Close()
                                ' Moves to the next client within the current account filter. At
                                ' EOF, control returns to the group loop.
                                rst_clientes.MoveNext()
                            Loop
                            ' Clearing the filter before the next account restores the full client
                            ' view that the next Requery and Filter pair works from. Once the loop
                            ' ends, it also leaves rst_clientes unfiltered for other code.
                            rst_clientes.Filter = ""
                            rs_grupos.MoveNext()
                        Loop
                        ' Every account has been processed, so the group recordset is closed.
                        rs_grupos.Close()


                    ' No group and no client: every row of rst_clientes is listed, each followed
                    ' by its panel rows.
                    Case ComboBox2.Text = "" And ComboBox1.Text = ""

                        ComboBox1.Text = ""

                        ' Requery re-reads the clients and starts the walk at the first record. No
                        ' filter is set in this case.
                        rst_clientes.Requery()

                        Do While Not rst_clientes.EOF

                            Dim rst_panel As New ADODB.Recordset
                            ' Same per-client panel query as in the group case, with the account
                            ' taken from the current client row.
                            rst_panel.Open("select * from panel where cuenta_mst = '" & rst_clientes.Fields("cuenta").Value.ToString & "'", dbs, CursorType:=ADODB.CursorTypeEnum.adOpenDynamic, Locktype:=ADODB.LockTypeEnum.adLockReadOnly, Options:=ADODB.CommandTypeEnum.adCmdUnspecified)

                            Do While rst_panel.EOF = False
                                ' This copy block matches the one in the group case. A column
                                ' change must be repeated here, in the client case, and in the
                                ' three spreadsheet blocks.
                                ln_datarow_panel = tabla_panel.NewRow()

                                ln_datarow_panel.Item("cuenta_mst") = rst_clientes.Fields("cuenta").Value.ToString
                                ln_datarow_panel.Item("nom_cuenta") = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)

                                ''tabla de panel
                                ln_datarow_panel.Item("marca") = rst_panel.Fields("marca").Value.ToString
                                ln_datarow_panel.Item("modelo") = rst_panel.Fields("modelo").Value.ToString
                                ln_datarow_panel.Item("version") = rst_panel.Fields("version").Value.ToString
                                ln_datarow_panel.Item("ubicacion") = valida_text_rep(rst_panel.Fields("ubicacion").Value.ToString)
                                ln_datarow_panel.Item("numero") = rst_panel.Fields("numero").Value.ToString
                                ln_datarow_panel.Item("bkp_numero") = rst_panel.Fields("bkp_numero").Value.ToString
                                ln_datarow_panel.Item("direccion_ip") = rst_panel.Fields("direccion_ip").Value.ToString
                                ln_datarow_panel.Item("fecha_inst") = rst_panel.Fields("fecha_inst").Value.ToString
                                ln_datarow_panel.Item("observaciones") = valida_text_rep(rst_panel.Fields("observaciones").Value.ToString)
                                If Not IsDBNull(rst_panel.Fields("tecnico").Value) Then
                                    ln_datarow_panel.Item("tecnico") = valida_text_rep(rst_panel.Fields("tecnico").Value.ToString)
                                Else
                                    ln_datarow_panel.Item("tecnico") = ""
                                End If
                                If Not IsDBNull(rst_panel.Fields("coaccion_cod").Value) Then
                                    ln_datarow_panel.Item("coaccion_cod") = valida_text_rep(rst_panel.Fields("coaccion_cod").Value.ToString)
                                Else
                                    ln_datarow_panel.Item("coaccion_cod") = ""
                                End If
                                If Not IsDBNull(rst_panel.Fields("master_cod").Value) Then
                                    ln_datarow_panel.Item("master_cod") = valida_text_rep(rst_panel.Fields("master_cod").Value.ToString)
                                Else
                                    ln_datarow_panel.Item("master_cod") = ""
                                End If
                                If Not IsDBNull(rst_panel.Fields("install_cod").Value) Then
                                    ln_datarow_panel.Item("install_cod") = valida_text_rep(rst_panel.Fields("install_cod").Value.ToString)
                                Else
                                    ln_datarow_panel.Item("install_cod") = ""
                                End If
                                If Not IsDBNull(rst_panel.Fields("dls_cod").Value) Then
                                    ln_datarow_panel.Item("dls_cod") = valida_text_rep(rst_panel.Fields("dls_cod").Value.ToString)
                                Else
                                    ln_datarow_panel.Item("dls_cod") = ""
                                End If
                                tabla_panel.Rows.Add(ln_datarow_panel)
                                rst_panel.MoveNext()
                            Loop
                            rst_panel.Close()
                            rst_clientes.MoveNext()
                        Loop
                        ' No filter was set in this case, so the reset only leaves rst_clientes in
                        ' the same unfiltered state as the other cases.
                        rst_clientes.Filter = ""



                    ' Client scope: ComboBox1 is empty and ComboBox2 holds a client entry.
                    Case ComboBox1.Text = "" And ComboBox2.Text <> ""
                        ComboBox1.Text = ""

                        rst_clientes.Requery()
                        ' The account is taken as the last four characters of the combo text, so
                        ' entries must end with the account code. For example, a text of Client
                        ' 0042 gives the filter cuenta = '0042'. A text shorter than four
                        ' characters is used whole.
                        rst_clientes.Filter = "cuenta = '" & Strings.Right(ComboBox2.Text, 4) & "'"

                        ' If no client matches those four characters, EOF is true at once and the
                        ' listing stays empty.
                        Do While Not rst_clientes.EOF


                            Dim rst_panel As New ADODB.Recordset
                            rst_panel.Open("select * from panel where cuenta_mst = '" & rst_clientes.Fields("cuenta").Value.ToString & "'", dbs, CursorType:=ADODB.CursorTypeEnum.adOpenDynamic, Locktype:=ADODB.LockTypeEnum.adLockReadOnly, Options:=ADODB.CommandTypeEnum.adCmdUnspecified)

                            Do While rst_panel.EOF = False
                                ln_datarow_panel = tabla_panel.NewRow()

                                ln_datarow_panel.Item("cuenta_mst") = rst_clientes.Fields("cuenta").Value.ToString
                                ln_datarow_panel.Item("nom_cuenta") = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)

                                ''tabla de panel
                                ln_datarow_panel.Item("marca") = rst_panel.Fields("marca").Value.ToString
                                ln_datarow_panel.Item("modelo") = rst_panel.Fields("modelo").Value.ToString
                                ln_datarow_panel.Item("version") = rst_panel.Fields("version").Value.ToString
                                ln_datarow_panel.Item("ubicacion") = valida_text_rep(rst_panel.Fields("ubicacion").Value.ToString)
                                ln_datarow_panel.Item("numero") = rst_panel.Fields("numero").Value.ToString
                                ln_datarow_panel.Item("bkp_numero") = rst_panel.Fields("bkp_numero").Value.ToString
                                ln_datarow_panel.Item("direccion_ip") = rst_panel.Fields("direccion_ip").Value.ToString
                                ln_datarow_panel.Item("fecha_inst") = rst_panel.Fields("fecha_inst").Value.ToString
                                ln_datarow_panel.Item("observaciones") = valida_text_rep(rst_panel.Fields("observaciones").Value.ToString)
                                If Not IsDBNull(rst_panel.Fields("tecnico").Value) Then
                                    ln_datarow_panel.Item("tecnico") = valida_text_rep(rst_panel.Fields("tecnico").Value.ToString)
                                Else
                                    ln_datarow_panel.Item("tecnico") = ""
                                End If
                                If Not IsDBNull(rst_panel.Fields("coaccion_cod").Value) Then
                                    ln_datarow_panel.Item("coaccion_cod") = valida_text_rep(rst_panel.Fields("coaccion_cod").Value.ToString)
                                Else
                                    ln_datarow_panel.Item("coaccion_cod") = ""
                                End If
                                If Not IsDBNull(rst_panel.Fields("master_cod").Value) Then
                                    ln_datarow_panel.Item("master_cod") = valida_text_rep(rst_panel.Fields("master_cod").Value.ToString)
                                Else
                                    ln_datarow_panel.Item("master_cod") = ""
                                End If
                                If Not IsDBNull(rst_panel.Fields("install_cod").Value) Then
                                    ln_datarow_panel.Item("install_cod") = valida_text_rep(rst_panel.Fields("install_cod").Value.ToString)
                                Else
                                    ln_datarow_panel.Item("install_cod") = ""
                                End If
                                If Not IsDBNull(rst_panel.Fields("dls_cod").Value) Then
                                    ln_datarow_panel.Item("dls_cod") = valida_text_rep(rst_panel.Fields("dls_cod").Value.ToString)
                                Else
                                    ln_datarow_panel.Item("dls_cod") = ""
                                End If
                                tabla_panel.Rows.Add(ln_datarow_panel)
                                rst_panel.MoveNext()
                            Loop
                            rst_panel.Close()
                            rst_clientes.MoveNext()
                        Loop
                        ' Removes the four-character account filter so later users of rst_clientes
                        ' see every client.
                        rst_clientes.Filter = ""
                End Select

                ' Opens the report only when at least one panel row was gathered. An empty result,
                ' including the case where both combo boxes hold text, ends the method without any
                ' message.
                If Not tabla_panel Is Nothing Then
                    If tabla_panel.Rows.Count > 0 Then

                        ' The filled reportviewer object is handed to Frm_reportes through
                        ' cargar_listado_panel before the form is shown.
                        Frm_reportes.cargar_listado_panel(rpt_panel)
                        Frm_reportes.TopLevel = True
                        ' ShowDialog is modal, so list_panel does not return until the report form
                        ' is closed.
                        Frm_reportes.ShowDialog()
                    End If
                End If
            ElseIf CheckBox5.Checked = True Then

                ' Spreadsheet branch: rows are collected in an in-memory ADODB recordset that has
                ' no connection, and are then passed on to reporte_excel.
                Dim m_rst_exel_panel As New ADODB.Recordset
                With m_rst_exel_panel

                    ' The fields are appended before Open because a recordset built without a data
                    ' source takes its column set from these calls and cannot gain fields once
                    ' open. The names match the report table's columns, the sizes count characters
                    ' for adVarWChar, and every field accepts null.
                    .Fields.Append("cuenta_mst", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Fields.Append("nom_cuenta", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    'Se crean todos los campos
                    .Fields.Append("marca", ADODB.DataTypeEnum.adVarWChar, 100, FieldAttributeEnum.adFldIsNullable)
                    .Fields.Append("modelo", ADODB.DataTypeEnum.adVarWChar, 100, FieldAttributeEnum.adFldIsNullable)
                    .Fields.Append("version", ADODB.DataTypeEnum.adVarWChar, 100, FieldAttributeEnum.adFldIsNullable)
                    .Fields.Append("ubicacion", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Fields.Append("numero", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Fields.Append("bkp_numero", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Fields.Append("direccion_ip", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Fields.Append("fecha_inst", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Fields.Append("observaciones", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Fields.Append("tecnico", ADODB.DataTypeEnum.adVarWChar, 105, FieldAttributeEnum.adFldIsNullable)
                    .Fields.Append("coaccion_cod", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Fields.Append("master_cod", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Fields.Append("install_cod", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Fields.Append("dls_cod", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)

                    ' Open with no source and no connection creates the empty in-memory recordset.
                    ' While it has no records, it reports EOF.
                    .Open()

                End With

                ' Same three scopes as the report branch, tested in the same order with the same
                ' queries. Only the destination of each row differs.
                Select Case True
                    Case ComboBox2.Text = "" And ComboBox1.Text <> ""
                        Dim rs_grupos As New ADODB.Recordset

                        ' Identical group query, with any quotes in the group name doubled as in
                        ' the report branch.
                        rs_grupos.Open("select grupos1.cuenta_mst,grupos1.id_grupo,grupos.id, grupos.nombre " & _
                                " from grupos1, grupos " & _
                                " where grupos.nombre = '" & Replace(ComboBox1.Text, "'", "''") & "' and grupos.id = grupos1.id_grupo", dbs, CursorType:=ADODB.CursorTypeEnum.adOpenDynamic, Locktype:=ADODB.LockTypeEnum.adLockReadOnly, Options:=ADODB.CommandTypeEnum.adCmdUnspecified)


                        Do While Not rs_grupos.EOF
                            ' Requery and Filter are applied per account, as in the report branch,
                            ' so each account starts from the full client set.
                            rst_clientes.Requery()
                            rst_clientes.Filter = "cuenta = '" & rs_grupos.Fields("cuenta_mst").Value.ToString & "'"

                            Do While Not rst_clientes.EOF



                                Dim rst_panel As New ADODB.Recordset
                                rst_panel.Open("select * from panel where cuenta_mst = '" & rst_clientes.Fields("cuenta").Value.ToString & "'", dbs, CursorType:=ADODB.CursorTypeEnum.adOpenDynamic, Locktype:=ADODB.LockTypeEnum.adLockReadOnly, Options:=ADODB.CommandTypeEnum.adCmdUnspecified)

                                Do While rst_panel.EOF = False
                                    With m_rst_exel_panel
                                        ' AddNew starts a new record in the in-memory set. The
                                        ' field values below are held on it until Update commits
                                        ' them.
                                        .AddNew()

                                        .Fields("cuenta_mst").Value = rst_clientes.Fields("cuenta").Value.ToString
                                        .Fields("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)

                                        ''tabla de panel
                                        .Fields("marca").Value = rst_panel.Fields("marca").Value.ToString
                                        .Fields("modelo").Value = rst_panel.Fields("modelo").Value.ToString
                                        .Fields("version").Value = rst_panel.Fields("version").Value.ToString
                                        .Fields("ubicacion").Value = valida_text_rep(rst_panel.Fields("ubicacion").Value.ToString)
                                        .Fields("numero").Value = rst_panel.Fields("numero").Value.ToString
                                        .Fields("bkp_numero").Value = rst_panel.Fields("bkp_numero").Value.ToString
                                        .Fields("direccion_ip").Value = rst_panel.Fields("direccion_ip").Value.ToString
                                        .Fields("fecha_inst").Value = rst_panel.Fields("fecha_inst").Value.ToString
                                        .Fields("observaciones").Value = valida_text_rep(rst_panel.Fields("observaciones").Value.ToString)
                                        If Not IsDBNull(rst_panel.Fields("tecnico").Value) Then
                                            .Fields("tecnico").Value = valida_text_rep(rst_panel.Fields("tecnico").Value.ToString)
                                        Else
                                            ' Null values become empty strings here too, so
                                            ' spreadsheet cells match the report's.
                                            .Fields("tecnico").Value = ""
                                        End If
                                        If Not IsDBNull(rst_panel.Fields("coaccion_cod").Value) Then
                                            .Fields("coaccion_cod").Value = valida_text_rep(rst_panel.Fields("coaccion_cod").Value.ToString)
                                        Else
                                            .Fields("coaccion_cod").Value = ""
                                        End If
                                        If Not IsDBNull(rst_panel.Fields("master_cod").Value) Then
                                            .Fields("master_cod").Value = valida_text_rep(rst_panel.Fields("master_cod").Value.ToString)
                                        Else
                                            .Fields("master_cod").Value = ""
                                        End If
                                        If Not IsDBNull(rst_panel.Fields("install_cod").Value) Then
                                            .Fields("install_cod").Value = valida_text_rep(rst_panel.Fields("install_cod").Value.ToString)
                                        Else
                                            .Fields("install_cod").Value = ""
                                        End If
                                        If Not IsDBNull(rst_panel.Fields("dls_cod").Value) Then
                                            .Fields("dls_cod").Value = valida_text_rep(rst_panel.Fields("dls_cod").Value.ToString)
                                        Else
                                            .Fields("dls_cod").Value = ""
                                        End If

                                        ' Update commits the record and leaves the recordset
                                        ' positioned on the newly added row. That is why EOF reads
                                        ' false once any row exists.
                                        .Update()

                                    End With
                                    rst_panel.MoveNext()
                                Loop
                                rst_panel.Close()
                                rst_clientes.MoveNext()
                            Loop
                            ' The filter is cleared before the next account, as in the report
                            ' branch.
                            rst_clientes.Filter = ""
                            rs_grupos.MoveNext()
                        Loop
                        rs_grupos.Close()
                    Case ComboBox2.Text = "" And ComboBox1.Text = ""

                        ComboBox1.Text = ""

                        ' All-clients scope: no filter is applied after the Requery.
                        rst_clientes.Requery()

                        Do While Not rst_clientes.EOF

                            Dim rst_panel As New ADODB.Recordset
                            rst_panel.Open("select * from panel where cuenta_mst = '" & rst_clientes.Fields("cuenta").Value.ToString & "'", dbs, CursorType:=ADODB.CursorTypeEnum.adOpenDynamic, Locktype:=ADODB.LockTypeEnum.adLockReadOnly, Options:=ADODB.CommandTypeEnum.adCmdUnspecified)

                            Do While rst_panel.EOF = False
                                With m_rst_exel_panel
                                    ' Same sixteen fields as the group block above. Keep the
                                    ' blocks in step.
                                    .AddNew()
                                    .Fields("cuenta_mst").Value = rst_clientes.Fields("cuenta").Value.ToString
                                    .Fields("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)

                                    ''tabla de panel
                                    .Fields("marca").Value = rst_panel.Fields("marca").Value.ToString
                                    .Fields("modelo").Value = rst_panel.Fields("modelo").Value.ToString
                                    .Fields("version").Value = rst_panel.Fields("version").Value.ToString
                                    .Fields("ubicacion").Value = valida_text_rep(rst_panel.Fields("ubicacion").Value.ToString)
                                    .Fields("numero").Value = rst_panel.Fields("numero").Value.ToString
                                    .Fields("bkp_numero").Value = rst_panel.Fields("bkp_numero").Value.ToString
                                    .Fields("direccion_ip").Value = rst_panel.Fields("direccion_ip").Value.ToString
                                    .Fields("fecha_inst").Value = rst_panel.Fields("fecha_inst").Value.ToString
                                    .Fields("observaciones").Value = valida_text_rep(rst_panel.Fields("observaciones").Value.ToString)
                                    If Not IsDBNull(rst_panel.Fields("tecnico").Value) Then
                                        .Fields("tecnico").Value = valida_text_rep(rst_panel.Fields("tecnico").Value.ToString)
                                    Else
                                        .Fields("tecnico").Value = ""
                                    End If
                                    If Not IsDBNull(rst_panel.Fields("coaccion_cod").Value) Then
                                        .Fields("coaccion_cod").Value = valida_text_rep(rst_panel.Fields("coaccion_cod").Value.ToString)
                                    Else
                                        .Fields("coaccion_cod").Value = ""
                                    End If
                                    If Not IsDBNull(rst_panel.Fields("master_cod").Value) Then
                                        .Fields("master_cod").Value = valida_text_rep(rst_panel.Fields("master_cod").Value.ToString)
                                    Else
                                        .Fields("master_cod").Value = ""
                                    End If
                                    If Not IsDBNull(rst_panel.Fields("install_cod").Value) Then
                                        .Fields("install_cod").Value = valida_text_rep(rst_panel.Fields("install_cod").Value.ToString)
                                    Else
                                        .Fields("install_cod").Value = ""
                                    End If
                                    If Not IsDBNull(rst_panel.Fields("dls_cod").Value) Then
                                        .Fields("dls_cod").Value = valida_text_rep(rst_panel.Fields("dls_cod").Value.ToString)
                                    Else
                                        .Fields("dls_cod").Value = ""
                                    End If
                                    .Update()
                                End With
                                rst_panel.MoveNext()
                            Loop
                            rst_panel.Close()
                            rst_clientes.MoveNext()
                        Loop
                        rst_clientes.Filter = ""

                    Case ComboBox1.Text = "" And ComboBox2.Text <> ""
                        ComboBox1.Text = ""

                        rst_clientes.Requery()
                        ' The account is taken from the last four characters of ComboBox2, exactly
                        ' as in the report branch.
                        rst_clientes.Filter = "cuenta = '" & Strings.Right(ComboBox2.Text, 4) & "'"

                        ' While...End While behaves like the Do While loops of the other cases: it
                        ' stops as soon as the filtered clients run out.
                        While rst_clientes.EOF = False

                            Dim rst_panel As New ADODB.Recordset
                            rst_panel.Open("select * from panel where cuenta_mst = '" & rst_clientes.Fields("cuenta").Value.ToString & "'", dbs, CursorType:=ADODB.CursorTypeEnum.adOpenDynamic, Locktype:=ADODB.LockTypeEnum.adLockReadOnly, Options:=ADODB.CommandTypeEnum.adCmdUnspecified)

                            Do While rst_panel.EOF = False
                                With m_rst_exel_panel
                                    .AddNew()
                                    .Fields("cuenta_mst").Value = rst_clientes.Fields("cuenta").Value.ToString
                                    .Fields("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                                    ''tabla de panel
                                    .Fields("marca").Value = rst_panel.Fields("marca").Value.ToString
                                    .Fields("modelo").Value = rst_panel.Fields("modelo").Value.ToString
                                    .Fields("version").Value = rst_panel.Fields("version").Value.ToString
                                    .Fields("ubicacion").Value = valida_text_rep(rst_panel.Fields("ubicacion").Value.ToString)
                                    .Fields("numero").Value = rst_panel.Fields("numero").Value.ToString
                                    .Fields("bkp_numero").Value = rst_panel.Fields("bkp_numero").Value.ToString
                                    .Fields("direccion_ip").Value = rst_panel.Fields("direccion_ip").Value.ToString
                                    .Fields("fecha_inst").Value = rst_panel.Fields("fecha_inst").Value.ToString
                                    .Fields("observaciones").Value = valida_text_rep(rst_panel.Fields("observaciones").Value.ToString)
                                    If Not IsDBNull(rst_panel.Fields("tecnico").Value) Then
                                        .Fields("tecnico").Value = valida_text_rep(rst_panel.Fields("tecnico").Value.ToString)
                                    Else
                                        .Fields("tecnico").Value = ""
                                    End If
                                    If Not IsDBNull(rst_panel.Fields("coaccion_cod").Value) Then
                                        .Fields("coaccion_cod").Value = valida_text_rep(rst_panel.Fields("coaccion_cod").Value.ToString)
                                    Else
                                        .Fields("coaccion_cod").Value = ""
                                    End If
                                    If Not IsDBNull(rst_panel.Fields("master_cod").Value) Then
                                        .Fields("master_cod").Value = valida_text_rep(rst_panel.Fields("master_cod").Value.ToString)
                                    Else
                                        .Fields("master_cod").Value = ""
                                    End If
                                    If Not IsDBNull(rst_panel.Fields("install_cod").Value) Then
                                        .Fields("install_cod").Value = valida_text_rep(rst_panel.Fields("install_cod").Value.ToString)
                                    Else
                                        .Fields("install_cod").Value = ""
                                    End If
                                    If Not IsDBNull(rst_panel.Fields("dls_cod").Value) Then
                                        .Fields("dls_cod").Value = valida_text_rep(rst_panel.Fields("dls_cod").Value.ToString)
                                    Else
                                        .Fields("dls_cod").Value = ""
                                    End If
                                    ' Each panel row becomes one committed record before the panel
                                    ' cursor moves on.
                                    .Update()
                                End With
                                rst_panel.MoveNext()
                            Loop
                            rst_panel.Close()
                            rst_clientes.MoveNext()
                        End While
                        ' The filter is reset so rst_clientes is unfiltered after the spreadsheet
                        ' pass.
                        rst_clientes.Filter = ""
                End Select

                ' EOF is false only when at least one record was added, because the last Update
                ' leaves the cursor on that record. With no rows, no save dialog is shown and the
                ' method goes straight to releasing the recordset.
                If Not m_rst_exel_panel.EOF Then
                    ' idioma must equal English exactly for the English captions and messages. Any
                    ' other value selects the Spanish texts.
                    If idioma = "English" Then
                        'Se abre el dialogo para guardar el archivo
                        'Se le asigna a SaveFileDialog1
                        SaveFileDialog1.Filter = "Exel File xls|*.xls"
                        SaveFileDialog1.Title = "Save as"
                    Else
                        SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                        SaveFileDialog1.Title = "Guardar Como"
                    End If
                    ' Any result other than OK clears FileName. A cancelled dialog therefore
                    ' cannot reuse a name left from an earlier save, and it falls through to the
                    ' no-file message.
                    If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""

                    ''el archivo a guardar para el usuario
                    If SaveFileDialog1.FileName <> "" Then
                        ' The filled recordset and the chosen path go to reporte_excel. The dialog
                        ' filter offers only .xls names.
                        reporte_excel(m_rst_exel_panel, SaveFileDialog1.FileName)
                    Else
                        ' Shown when the dialog was cancelled or closed without a name. Nothing is
                        ' passed to reporte_excel.
                        If idioma = "English" Then
                            MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                        Else
                            MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                        End If
                    End If
                End If

                ' The in-memory recordset is closed only when its State is above adStateClosed,
                ' because Close on an already closed ADO recordset raises an error. The reference
                ' is dropped afterwards.
                If Not m_rst_exel_panel Is Nothing Then
                    If m_rst_exel_panel.State > ObjectStateEnum.adStateClosed Then
                        m_rst_exel_panel.Close()
                    End If
                    m_rst_exel_panel = Nothing
                End If
            Else
                MsgBox("No se Encontraron Registros", MsgBoxStyle.Critical, "Alerta")
            End If
        Catch ex As Exception
            ' The shared recordsets are left unfiltered when an error cuts a pass short.
            rst_clientes.Filter = ""
            ' The exception text is shown as it is, in whichever language the runtime produced it.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            ' Err.Clear resets the Visual Basic Err object, which is also set when an exception is
            ' caught, so no error number lingers after the message.
            Err.Clear()
        End Try
    End Sub

#End Region


End Class

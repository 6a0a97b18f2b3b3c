' Builds a list of client e-mail addresses for the client account chosen in ComboBox2, for the
' group chosen in ComboBox1, or for every client when both are empty, and shows it either as an
' on-screen report or as a spreadsheet file. The method walks the form's shared rst_clientes
' recordset and narrows it with Filter. For each client it opens that account's correos_conf rows,
' and each mail row becomes one output row holding account, client name, address and reference.
' CheckBox5 picks the destination: when unchecked, the rows go into the rpt_list_correo table
' handed to Frm_reportes; when checked, they go into an in-memory ADO recordset passed to
' reporte_excel. rst_clientes and dbs must be open before the method runs.
Partial Public Class frm_opclient
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Both destinations repeat the same three selection cases, so a change to one case's query or
    ''' columns must be copied to the matching case in the other branch, or the screen report and
    ''' the file will differ. When both combos hold text, no Case matches, so nothing is gathered
    ''' and nothing is shown or saved.
    ''' </summary>
    Private Sub list_correo()
        Try
            If CheckBox5.Checked = False Then

                ' A new reportviewer is created on each call, so rows from an earlier listing
                ' never carry over into this one.
                Dim rp As New reportviewer
                carga_logo(rp)
                ' dt is the report's own table, so every row added to it is what Frm_reportes
                ' later displays; the name must match a table defined in reportviewer.
                Dim dt As DataTable = rp.Tables("rpt_list_correo")

                Dim new_row As DataRow
                ' Select Case True runs the first Case whose condition evaluates to True, and the
                ' three conditions never overlap.
                Select Case True
                    ' Group case: ComboBox1 names a group and ComboBox2 is empty, so the listing
                    ' covers every account linked to that group through grupos1.
                    Case ComboBox2.Text = "" And ComboBox1.Text <> ""
                        Dim rst_grupo As New ADODB.Recordset
                        ' Quotes in the group name are doubled so the name stays inside the SQL
                        ' literal, e.g. O'Neil becomes O''Neil.
                        rst_grupo.Open("select grupos1.cuenta_mst,grupos1.id_grupo,grupos.id, grupos.nombre" _
                                       & "  from grupos1, grupos " _
                                       & " where grupos.nombre = '" & Replace(ComboBox1.Text, "'", "''") & "'" _
                                       & " and grupos.id = grupos1.id_grupo", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        While Not rst_grupo.EOF
                            ' Requery reloads the client rows before each group member, because
                            ' the previous pass left rst_clientes at EOF; the filter on the next
                            ' line then narrows it to that member's account.
                            rst_clientes.Requery()
                            ' The group member's cuenta_mst is matched against the client's
                            ' cuenta, so a member with no matching client adds nothing.
                            rst_clientes.Filter = "cuenta = '" & rst_grupo.Fields("cuenta_mst").Value.ToString & "'"
                            While Not rst_clientes.EOF
                                Dim rst_carta2 As New ADODB.Recordset
                                ' One correos_conf query runs per client, so a client with three
                                ' addresses yields three output rows and a client with none yields
                                ' no row at all.
                                rst_carta2.Open("select * from correos_conf " _
                                              & " where cuenta = '" & Replace(rst_clientes.Fields("cuenta").Value.ToString, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                While Not rst_carta2.EOF

                                    new_row = dt.NewRow()
                                    new_row("cuenta_mst") = rst_clientes.Fields("cuenta").Value.ToString
                                    ' The name, mail and reference pass through valida_text_rep
                                    ' before reaching the report, but the account code is copied
                                    ' as it is.
                                    new_row("nom_cuenta") = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                                    new_row("correo") = valida_text_rep(rst_carta2.Fields("mail").Value.ToString)

                                    ' ToString turns a DBNull reference into "", so a null
                                    ' reference and an empty reference both take the Else path and
                                    ' are stored as "".
                                    If rst_carta2.Fields("referencia").Value.ToString <> "" Then
                                        new_row("referencia") = valida_text_rep(rst_carta2.Fields("referencia").Value.ToString)
                                    Else
                                        new_row("referencia") = ""
                                    End If

                                    dt.Rows.Add(new_row)
                                    rst_carta2.MoveNext()
                                End While
                                ' Each per-client recordset is closed before moving on, so only
                                ' one correos_conf cursor is open at a time.
                                rst_carta2.Close()
                                rst_clientes.MoveNext()
                            End While
                            ' The filter is cleared so that the next member's pass, and any other
                            ' code that shares rst_clientes, sees the full set again.
                            rst_clientes.Filter = ""

                            rst_grupo.MoveNext()
                        End While
                        rst_grupo.Close()

                    ' With both combos empty, every client in rst_clientes is listed with no
                    ' filter.
                    Case ComboBox2.Text = "" And ComboBox1.Text = ""
                        ComboBox1.Text = ""
                        rst_clientes.Requery()
                        While Not rst_clientes.EOF
                            Dim rst_carta2 As New ADODB.Recordset
                            rst_carta2.Open("select * from correos_conf " _
                                                & " where cuenta = '" & Replace(rst_clientes.Fields("cuenta").Value.ToString, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            While Not rst_carta2.EOF

                                new_row = dt.NewRow()
                                new_row("cuenta_mst") = rst_clientes.Fields("cuenta").Value.ToString
                                new_row("nom_cuenta") = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                                new_row("correo") = valida_text_rep(rst_carta2.Fields("mail").Value.ToString)

                                If rst_carta2.Fields("referencia").Value.ToString <> "" Then
                                    new_row("referencia") = valida_text_rep(rst_carta2.Fields("referencia").Value.ToString)
                                Else
                                    new_row("referencia") = ""
                                End If

                                dt.Rows.Add(new_row)
                                rst_carta2.MoveNext()
                            End While
                            rst_carta2.Close()
                            rst_clientes.MoveNext()

                        End While
                        rst_clientes.Filter = ""
                    ' Single-client case: only ComboBox2 holds text, and its last four characters
                    ' are taken as the account code.
                    Case ComboBox1.Text = "" And ComboBox2.Text <> ""
                        ComboBox1.Text = ""
                        rst_clientes.Requery()

                        ' Example: a ComboBox2 text of "Acme Foods 0123" filters on cuenta =
                        ' '0123'; text shorter than four characters is used whole.
                        rst_clientes.Filter = "cuenta = '" & Microsoft.VisualBasic.Right(ComboBox2.Text, 4) & "'"
                        While Not rst_clientes.EOF
                            Dim rst_carta2 As New ADODB.Recordset
                            rst_carta2.Open("select * from correos_conf " _
                                                & " where cuenta = '" & Replace(rst_clientes.Fields("cuenta").Value.ToString, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            While Not rst_carta2.EOF

                                new_row = dt.NewRow()
                                new_row("cuenta_mst") = rst_clientes.Fields("cuenta").Value.ToString
                                new_row("nom_cuenta") = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                                new_row("correo") = valida_text_rep(rst_carta2.Fields("mail").Value.ToString)

                                If rst_carta2.Fields("referencia").Value.ToString <> "" Then
                                    new_row("referencia") = valida_text_rep(rst_carta2.Fields("referencia").Value.ToString)
                                Else
                                    new_row("referencia") = ""
                                End If

                                dt.Rows.Add(new_row)
                                rst_carta2.MoveNext()
                            End While
                            rst_carta2.Close()
                            rst_clientes.MoveNext()

                        End While
                        rst_clientes.Filter = ""
                End Select
                ' The report window opens only when at least one mail row was found; otherwise the
                ' method ends without any message.
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        ' cargar_listado_correo receives the filled reportviewer, and ShowDialog
                        ' blocks until the user closes the report.
                        Frm_reportes.cargar_listado_correo(rp)
                        Frm_reportes.TopLevel = True
                        Frm_reportes.ShowDialog()

                    End If
                End If

            ElseIf CheckBox5.Checked = True Then

                ' This recordset has no connection; its four appended columns mirror the report
                ' table, so reporte_excel receives the same shape of data.
                Dim rst_carta_excel As New ADODB.Recordset
                With rst_carta_excel.Fields
                    ' cuenta_mst is given 25 characters, and the other three columns are given 255
                    ' each.
                    .Append("cuenta_mst", ADODB.DataTypeEnum.adVarWChar, 25, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("nom_cuenta", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("correo", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("referencia", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                End With
                ' Open with no source turns the appended fields into a usable in-memory set; the
                ' fields must be appended before this call.
                rst_carta_excel.Open()
                ' These are the same three cases as the report branch, but each mail row is
                ' written into rst_carta_excel instead of dt.
                Select Case True
                    Case ComboBox2.Text = "" And ComboBox1.Text <> ""
                        Dim rst_grupo As New ADODB.Recordset
                        rst_grupo.Open("select grupos1.cuenta_mst,grupos1.id_grupo,grupos.id, grupos.nombre" _
                                       & "  from grupos1, grupos " _
                                       & " where grupos.nombre = '" & Replace(ComboBox1.Text, "'", "''") & "'" _
                                       & " and grupos.id = grupos1.id_grupo", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        While Not rst_grupo.EOF
                            rst_clientes.Requery()
                            ' The group member's account drives the client filter, exactly as in
                            ' the report branch.
                            rst_clientes.Filter = "cuenta = '" & rst_grupo.Fields("cuenta_mst").Value.ToString & "'"
                            While Not rst_clientes.EOF
                                Dim rst_carta2 As New ADODB.Recordset
                                rst_carta2.Open("select * from correos_conf " _
                                              & " where cuenta = '" & Replace(rst_clientes.Fields("cuenta").Value.ToString, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                While Not rst_carta2.EOF
                                    With rst_carta_excel
                                        ' AddNew starts a row and Update commits it into the
                                        ' in-memory set before the next mail row is read.
                                        .AddNew()
                                        .Fields("cuenta_mst").Value = rst_clientes.Fields("cuenta").Value.ToString
                                        .Fields("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                                        .Fields("correo").Value = valida_text_rep(rst_carta2.Fields("mail").Value.ToString)
                                        If rst_carta2.Fields("referencia").Value.ToString <> "" Then
                                            .Fields("referencia").Value = valida_text_rep(rst_carta2.Fields("referencia").Value.ToString)
                                        Else
                                            .Fields("referencia").Value = ""
                                        End If

                                        .Update()

                                    End With

                                    rst_carta2.MoveNext()
                                End While
                                rst_carta2.Close()
                                rst_clientes.MoveNext()
                            End While
                            rst_clientes.Filter = ""

                            rst_grupo.MoveNext()
                        End While
                        rst_grupo.Close()

                    Case ComboBox2.Text = "" And ComboBox1.Text = ""
                        ComboBox1.Text = ""
                        rst_clientes.Requery()
                        ' This loop covers every client, with one correos_conf lookup per account.
                        While Not rst_clientes.EOF
                            Dim rst_carta2 As New ADODB.Recordset
                            rst_carta2.Open("select * from correos_conf " _
                                                & " where cuenta = '" & Replace(rst_clientes.Fields("cuenta").Value.ToString, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            While Not rst_carta2.EOF

                                With rst_carta_excel
                                    .AddNew()
                                    .Fields("cuenta_mst").Value = rst_clientes.Fields("cuenta").Value.ToString
                                    .Fields("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                                    .Fields("correo").Value = valida_text_rep(rst_carta2.Fields("mail").Value.ToString)
                                    If rst_carta2.Fields("referencia").Value.ToString <> "" Then
                                        .Fields("referencia").Value = valida_text_rep(rst_carta2.Fields("referencia").Value.ToString)
                                    Else
                                        .Fields("referencia").Value = ""
                                    End If

                                    .Update()

                                End With
                                rst_carta2.MoveNext()
                            End While
                            rst_carta2.Close()
                            rst_clientes.MoveNext()

                        End While
                        rst_clientes.Filter = ""
                    Case ComboBox1.Text = "" And ComboBox2.Text <> ""
                        ComboBox1.Text = ""
                        rst_clientes.Requery()

                        ' As in the report branch, only the last four characters of ComboBox2 are
                        ' matched against cuenta.
                        rst_clientes.Filter = "cuenta = '" & Microsoft.VisualBasic.Right(ComboBox2.Text, 4) & "'"
                        While Not rst_clientes.EOF
                            Dim rst_carta2 As New ADODB.Recordset
                            rst_carta2.Open("select * from correos_conf " _
                                                & " where cuenta = '" & Replace(rst_clientes.Fields("cuenta").Value.ToString, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            While Not rst_carta2.EOF
                                With rst_carta_excel
                                    .AddNew()
                                    .Fields("cuenta_mst").Value = rst_clientes.Fields("cuenta").Value.ToString
                                    .Fields("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                                    .Fields("correo").Value = valida_text_rep(rst_carta2.Fields("mail").Value.ToString)
                                    If rst_carta2.Fields("referencia").Value.ToString <> "" Then
                                        .Fields("referencia").Value = valida_text_rep(rst_carta2.Fields("referencia").Value.ToString)
                                    Else
                                        .Fields("referencia").Value = ""
                                    End If

                                    .Update()

                                End With
                                rst_carta2.MoveNext()
                            End While
                            rst_carta2.Close()
                            rst_clientes.MoveNext()

                        End While
                        rst_clientes.Filter = ""
                End Select

                ' After each Update the cursor sits on the row just added, so EOF is False exactly
                ' when at least one row was written; a set with no rows is already at EOF after
                ' Open.
                If rst_carta_excel.EOF = False Then
                    ' idioma chooses English or Spanish text for the dialog and the warnings.
                    If idioma = "English" Then
                        SaveFileDialog1.Filter = "Exel File xls|*.xls"
                        SaveFileDialog1.Title = "Save as"
                    Else
                        SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                        SaveFileDialog1.Title = "Guardar Como"
                    End If

                    ' Cancelling the dialog blanks FileName, so a name left from an earlier save
                    ' is not reused and the check below shows the no-file warning instead.
                    If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""
                    If SaveFileDialog1.FileName <> "" Then
                        ' reporte_excel receives the filled recordset together with the chosen
                        ' path.
                        reporte_excel(rst_carta_excel, SaveFileDialog1.FileName)
                    Else
                        If idioma = "English" Then
                            MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                        Else
                            MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                        End If

                    End If


                End If
                ' The in-memory rows are released whether or not any row was added.
                If rst_carta_excel IsNot Nothing Then
                    ' A State greater than zero means the recordset is open, and only an open
                    ' recordset can be closed.
                    If rst_carta_excel.State > 0 Then
                        rst_carta_excel.Close()
                    End If
                    rst_carta_excel = Nothing
                End If
            Else
                MsgBox("No se Encontraron Registros", MsgBoxStyle.Critical, "Alerta")
            End If

        Catch ex As Exception
            ' The shared recordsets are left unfiltered when an error cuts a pass short.
            rst_clientes.Filter = ""
            ' Any failure in the queries, filters, dialogs or export lands here; the message is
            ' shown and the method returns without rethrowing.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Err.Clear()
        End Try

    End Sub


End Class

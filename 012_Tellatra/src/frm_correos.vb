''' <summary>
''' Manages the mail addresses of one account and links each address to types, using the
''' correos_conf and correos_tipo tables through the shared dbs connection. A caller first invokes
''' cargar_correo, which puts the account into Label1 and fills ListView1; every later query reads
''' the account back from Label1. Selecting an address in ListView1 rebuilds ListView2 from all rows
''' of tipos and ticks those already linked to that address. Ticking or unticking an item then
''' inserts or deletes the link, while the val_check flag keeps ticks made during the rebuild from
''' being written back.
''' </summary>
Public Class frm_correos
    Dim lengua As New lenguaje
    ''' <summary>
    ''' Set to 1 just before actualiza_lv2 ticks an item in code, so the ItemCheck handler skips its
    ''' database write; the handler resets it to 0 each time it runs.
    ''' </summary>
    Dim val_check As Integer = 0
    Dim rst_correos As New ADODB.Recordset
    Dim rst_tipos As New ADODB.Recordset
    Dim rst_tipos_sms As New ADODB.Recordset

    ''' <summary>
    ''' Entry point for callers: Label1 keeps the account code and Label2 its display name, and both
    ''' lists are emptied so nothing from a previous account remains before ListView1 is reloaded.
    ''' </summary>
    Friend Sub cargar_correo(ByVal cuenta As String, ByVal nom_cuenta As String)
        lengua.lgj_frm_correos()
        Label1.Text = cuenta
        Label2.Text = nom_cuenta
        ListView1.Items.Clear()
        ListView2.Items.Clear()
        actualiza_lv1(cuenta)
    End Sub

    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a quoted SQL literal, e.g. it's
    ''' becomes it''s.
    ''' </summary>
    Private Function texto_sql(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Rebuilds ListView1 from correos_conf for the account: column 0 holds the row id, later used
    ''' as id_mail, and column 1 holds the address. Column 2 is added only when referencia is
    ''' neither null nor empty, so rows have two or three columns.
    ''' </summary>
    Private Sub actualiza_lv1(ByVal cuenta As String)
        rst_correos = New ADODB.Recordset
        ListView1.Items.Clear()
        rst_correos.Open("select * from correos_conf where cuenta = '" & texto_sql(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Do While Not rst_correos.EOF
            Dim item As ListViewItem
            item = ListView1.Items.Add(rst_correos.Fields("id").Value.ToString)
            item.SubItems.Add(1).Text = rst_correos.Fields("mail").Value.ToString
            If IsDBNull(rst_correos.Fields("referencia").Value) = False Then
                If rst_correos.Fields("referencia").Value.ToString = "" Then
                Else

                    item.SubItems.Add(2).Text = rst_correos.Fields("referencia").Value.ToString
                End If
            End If
            item = Nothing
            rst_correos.MoveNext()
        Loop
        rst_correos.Close()
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Try
            ' Checks run in order and stop at the first failure: empty text, then no @, then no
            ' dot after the @, then an address already listed.
            If TextBox1.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter the Mail for Messaging", MsgBoxStyle.Critical, "Error")
                Else
                    MsgBox("Ingrese el Correo para Envío de Mensajes", MsgBoxStyle.Critical, "Error")
                End If
                Exit Sub
            Else
                If InStr(TextBox1.Text, "@") = 0 Then
                    If idioma = "English" Then
                        MsgBox("The Email Address is not Valid!!! Exm usuario@correo.example", MsgBoxStyle.Critical, "Error")
                    Else
                        MsgBox("La Dirección de Correo no es Válida!!! Ejm usuario@correo.example", MsgBoxStyle.Critical, "Error")
                    End If
                    Exit Sub
                Else
                    If InStr(InStr(TextBox1.Text, "@"), TextBox1.Text, ".") = 0 Then
                        If idioma = "English" Then
                            MsgBox("The Email Address is not Valid!!! Exm usuario@correo.example", MsgBoxStyle.Critical, "Error")
                        Else
                            MsgBox("La Dirección de Correo no es Válida!!! Ejm usuario@correo.example", MsgBoxStyle.Critical, "Error")
                        End If
                        Exit Sub
                    Else
                        Dim x As Integer
                        If ListView1.Items.Count > 0 Then

                            ' Compares against the address column of each listed row; the list was
                            ' loaded from correos_conf for this account, so no database lookup is
                            ' needed.
                            For x = 0 To ListView1.Items.Count - 1 Step 1
                                If TextBox1.Text = ListView1.Items.Item(x).SubItems.Item(1).Text Then
                                    If idioma = "English" Then
                                        MsgBox("Mail Address Already Exists", MsgBoxStyle.Critical, "Error")
                                    Else
                                        MsgBox("El Correo Ya esta Ingresado", MsgBoxStyle.Critical, "Error")
                                    End If
                                    Exit Sub
                                End If
                            Next
                        End If

                        ' No id is supplied here; reloading the list afterwards shows the new row
                        ' with its stored id.
                        dbs.Execute("Insert into correos_conf(cuenta,mail,referencia)values('" & texto_sql(Label1.Text) & "','" & texto_sql(TextBox1.Text) & "','" & texto_sql(TextBox2.Text) & "')")

                        ' Clearing the boxes also raises their TextChanged handlers.
                        TextBox1.Text = ""
                        TextBox2.Text = ""
                        actualiza_lv1(Label1.Text)

                    End If
                End If

            End If

        Catch ex As Exception
            ' Any database or conversion error is shown, and the typed values stay in the boxes if
            ' it happened before they were cleared.
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        If ListView1.Items.Count > 0 Then
            If ListView1.SelectedItems.Count > 0 Then
                ' Works on the focused row, not on the selected collection. The delete also
                ' matches account and address, so a row is removed only if id, account and address
                ' all agree.
                dbs.Execute("delete from correos_conf where id = " & CLng(ListView1.FocusedItem.Text) & " and cuenta = '" & texto_sql(Label1.Text) & "' and mail = '" & texto_sql(ListView1.FocusedItem.SubItems.Item(1).Text) & "'")
                ' Removes the type links of the deleted address; id_mail is compared as text, so
                ' the id is quoted here.
                dbs.Execute("delete from correos_tipo where cuenta = '" & texto_sql(Label1.Text) & "' and id_mail = '" & texto_sql(ListView1.FocusedItem.Text) & "'")
                actualiza_lv1(Label1.Text)
                ' No address is selected after the reload, so the type list is emptied rather than
                ' left showing the deleted address's types.
                ListView2.Items.Clear()
            Else
                If idioma = "English" Then
                    MsgBox("You Must Choose a Number for Delete", MsgBoxStyle.Critical, "Error")
                Else
                    MsgBox("Debe Elejir un Número para Eliminar", MsgBoxStyle.Critical, "Error")
                End If
            End If
        Else
            If idioma = "English" Then
                MsgBox("There are no Numbers to Delete", MsgBoxStyle.Critical, "Error")
            Else
                MsgBox("No Existen Números para Eliminar", MsgBoxStyle.Critical, "Error")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Letters, digits, control keys such as Backspace and separators such as space pass through.
    ''' Punctuation goes to a nested test on the quote characters. Any other character, for example
    ''' a symbol like + or $, is swallowed by setting Handled.
    ''' </summary>
    Private Sub TextBox1_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        If (Char.IsLetterOrDigit(e.KeyChar) = True) Then

            e.Handled = False
        ElseIf (Char.IsControl(e.KeyChar) = True) Then
            e.Handled = False
        ElseIf (Char.IsSeparator(e.KeyChar) = True) Then
            e.Handled = False
        ElseIf (Char.IsPunctuation(e.KeyChar) = True) Then
            ' error puntuacion
            If e.Handled = Not (e.KeyChar = "'") Then
                e.Handled = True
            ElseIf e.Handled = Not (e.KeyChar = """") Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            e.Handled = True

        End If

    End Sub
    ''' <summary>
    ''' Same key filter as TextBox1, applied to the reference field.
    ''' </summary>
    Private Sub TextBox2_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        If (Char.IsLetterOrDigit(e.KeyChar) = True) Then


            e.Handled = False
        ElseIf (Char.IsControl(e.KeyChar) = True) Then
            e.Handled = False
        ElseIf (Char.IsSeparator(e.KeyChar) = True) Then
            e.Handled = False
        ElseIf (Char.IsPunctuation(e.KeyChar) = True) Then
            ' error puntuacion
            If e.Handled = Not (e.KeyChar = "'") Then
                e.Handled = True
            ElseIf e.Handled = Not (e.KeyChar = """") Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            e.Handled = True

        End If

    End Sub

    ''' <summary>
    ''' ItemCheck is raised before Checked changes, so Checked = False here means the user is
    ''' ticking the item and a link is inserted, while True means unticking it and the link is
    ''' deleted.
    ''' </summary>
    Private Sub ListView2_ItemCheck(sender As System.Object, e As System.Windows.Forms.ItemCheckEventArgs) Handles ListView2.ItemCheck
        Try
            ' Skips the write when the tick came from actualiza_lv2.
            If val_check = 0 Then
                If ListView1.Items.Count > 0 Then
                    If ListView1.SelectedItems.Count > 0 Then
                        If ListView2.Items.Count > 0 Then

                            If ListView2.Items(e.Index).Checked = False Then
                                rst_tipos_sms = New ADODB.Recordset
                                ' Looks for an existing link first, so a repeated tick does not
                                ' insert a second identical row.
                                rst_tipos_sms.Open("select * from correos_tipo where id_mail = '" & texto_sql(ListView1.FocusedItem.Text) & "' and cuenta = '" & texto_sql(Label1.Text) & "' and tipo = '" & texto_sql(ListView2.Items(e.Index).Text) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                                If rst_tipos_sms.EOF = True Then
                                    dbs.Execute("insert into correos_tipo(cuenta,id_mail,tipo) values ('" & texto_sql(Label1.Text) & "','" & texto_sql(ListView1.FocusedItem.Text) & "','" & texto_sql(ListView2.Items(e.Index).Text) & "')")
                                End If
                                rst_tipos_sms.Close()
                            ElseIf ListView2.Items(e.Index).Checked = True Then
                                dbs.Execute("delete from correos_tipo where id_mail = '" & texto_sql(ListView1.FocusedItem.Text) & "' and cuenta = '" & texto_sql(Label1.Text) & "' and tipo = '" & texto_sql(ListView2.Items(e.Index).Text) & "'")
                            End If
                        End If
                    End If
                End If
            End If
            ' Reset after every event, so only the single tick made right after val_check = 1 is
            ' ignored.
            val_check = 0
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()

        End Try

    End Sub

    Private Sub ListView2_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListView2.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Choosing another address rebuilds the type list for it; the guards skip the call when the
    ''' selection is cleared, which also raises this event.
    ''' </summary>
    Private Sub ListView1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListView1.SelectedIndexChanged

        If ListView1.Items.Count > 0 Then
            If ListView1.SelectedItems.Count > 0 Then
                actualiza_lv2(Label1.Text, ListView1.FocusedItem.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both queries read the account from Label1 and the address id from ListView1's focused row.
    ''' </summary>
    Private Sub actualiza_lv2(ByVal cuenta As String, ByVal id_sms As Long)
        Try

            rst_tipos_sms = New ADODB.Recordset
            ' All links of this address are loaded once and rescanned for each type.
            rst_tipos_sms.Open("select * from correos_tipo where id_mail = '" & texto_sql(ListView1.FocusedItem.Text) & "' and cuenta = '" & texto_sql(Label1.Text) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            ListView2.Items.Clear()
            rst_tipos = New ADODB.Recordset
            rst_tipos.Open("select * from tipos  order by nombre asc", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Do While Not rst_tipos.EOF
                ListView2.Items.Add(rst_tipos.Fields("nombre").Value.ToString)

                ' Requery reruns the query and returns to the first row, so each type is compared
                ' against every link; with 5 types and 3 links this makes 15 comparisons.
                rst_tipos_sms.Requery()
                Do While Not rst_tipos_sms.EOF
                    If rst_tipos_sms.Fields("tipo").Value.ToString = rst_tipos.Fields("nombre").Value.ToString Then
                        ' Must be set before Checked changes, because that assignment raises
                        ' ItemCheck at once.
                        val_check = 1
                        ListView2.Items(ListView2.Items.Count - 1).Checked = True
                    End If
                    rst_tipos_sms.MoveNext()
                Loop
                rst_tipos.MoveNext()
            Loop
            rst_tipos.Close()
            rst_tipos_sms.Close()

        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub


    Private Sub SalirToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub frm_correos_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Drops the form's references to the three recordsets when the window closes.
        rst_correos = Nothing
        rst_tipos = Nothing
        rst_tipos_sms = Nothing
    End Sub

    Private Sub TextBox1_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBox1.TextChanged
        ' Every edit, including typing and clearing, is passed through valida_textbox and the
        ' result written back.
        TextBox1.Text = valida_textbox(TextBox1.Text)
    End Sub

    Private Sub TextBox2_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBox2.TextChanged
        TextBox2.Text = valida_textbox(TextBox2.Text)
    End Sub
End Class

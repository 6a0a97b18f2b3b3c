' Manages the email addresses linked to one GPRS tag and the message types each address receives.
' Both are stored in the correos_tag_gprs_conf and correos_tag_gprs_tipo tables through the shared
' ADODB connection dbs. cargar_correo must run first, because it puts the tag in Label1 and every
' later query is keyed on that label. Selecting an address fills ListView2 with all types from
' tipos and checks the ones already linked; checking or unchecking an item then inserts or deletes
' the link. The val_check field stops the check marks set during loading from being written back.
Imports ADODB
Public Class frm_correos_tag_gprs
    ''' <summary>
    ''' Language helper; cargar_correo calls its method for this form before the lists are filled.
    ''' </summary>
    Dim lengua As New lenguaje
    ' val_check se emplea para controlar la back que se llama al cargar el datagrid en un checkBox y no vuelve a validar
    Dim val_check As Integer = 0
    ''' <summary>
    ''' Shared recordset fields. Each routine replaces one with a new instance before its query and
    ''' closes it at the end, so no cursor stays open between events.
    ''' </summary>
    Dim rst_correos As New ADODB.Recordset
    Dim rst_tipos As New ADODB.Recordset
    Dim rst_tipos_sms As New ADODB.Recordset
    ''' <summary>
    ''' Entry point for one tag. Label1 keeps the tag and Label2 its display name, and ListView2 is
    ''' emptied because no address is selected yet.
    ''' </summary>
    Friend Sub cargar_correo(ByVal tag_gprs As String, ByVal nom_tag_gprs As String)
        lengua.lgj_frm_correos_tag_gprs()
        Label1.Text = tag_gprs
        Label2.Text = nom_tag_gprs
        ListView1.Items.Clear()
        ListView2.Items.Clear()
        actualiza_lv1(tag_gprs)
    End Sub
    ''' <summary>
    ''' Doubles every single quote so a value can sit inside a quoted SQL literal; for example it's
    ''' becomes it''s, which the database reads back as it's.
    ''' </summary>
    Private Function texto_sql(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function
    Private Sub actualiza_lv1(ByVal tag_gprs As String)
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' Funcion :-> actualiza el listview con la información de los
        '            correos que pueden emplearse para gestión.
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        rst_correos = New ADODB.Recordset
        ListView1.Items.Clear()
        ' Only addresses whose tag column equals the current tag are listed.
        rst_correos.Open("select * from correos_tag_gprs_conf where  tag = '" + texto_sql(tag_gprs) + "'", dbs, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        Do While Not rst_correos.EOF
            ' The item text is the row id, which the delete and type handlers read back through
            ' FocusedItem.Text. Subitem 1 holds the mail, and subitem 2 is added only when
            ' referencia is neither null nor empty.
            With ListView1.Items.Add(rst_correos.Fields("id").Value.ToString)
                .SubItems.Add(1).Text = rst_correos.Fields("mail").Value.ToString
                If Not IsDBNull(rst_correos.Fields("referencia").Value) Then
                    If rst_correos.Fields("referencia").Value.ToString <> "" Then
                        .SubItems.Add(2).Text = rst_correos.Fields("referencia").Value.ToString
                    End If
                End If
            End With
            rst_correos.MoveNext()
        Loop
        rst_correos.Close()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' Funcion :-> Ingresa un correo si cumple con las condiciones.
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        Try
            ' Validation runs in order and stops at the first failure: box not empty, contains
            ' "@", then contains a "." somewhere from the "@" onward.
            If TextBox1.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter the Mail for Messaging", MsgBoxStyle.Critical, "Error")
                    Exit Sub
                Else
                    MsgBox("Ingrese el Correo para Envío de Mensajes", MsgBoxStyle.Critical, "Error")
                    Exit Sub
                End If
            End If
            If InStr(TextBox1.Text, "@") = 0 Then
                If idioma = "English" Then
                    MsgBox("The Email Address is not Valid!!! Exm tellatra@tellatra.com", MsgBoxStyle.Critical, "Error")
                    Exit Sub
                Else
                    MsgBox("La Dirección de Correo no es Válida!!! Ejm tellatra@tellatra.com", MsgBoxStyle.Critical, "Error")
                    Exit Sub
                End If
            End If
            If InStr(InStr(TextBox1.Text, "@"), TextBox1.Text, ".") = 0 Then
                If idioma = "English" Then
                    MsgBox("The Email Address is not Valid!!! Exm tellatra@tellatra.com", MsgBoxStyle.Critical, "Error")
                    Exit Sub
                Else
                    MsgBox("La Dirección de Correo no es Válida!!! Ejm tellatra@tellatra.com", MsgBoxStyle.Critical, "Error")
                    Exit Sub
                End If
            End If
            Dim i As Integer
            ' Duplicate check is an exact, case-sensitive comparison against the mail column of
            ' the rows shown, so it covers only this tag's addresses.
            If ListView1.Items.Count > 0 Then
                For i = 0 To ListView1.Items.Count - 1
                    If TextBox1.Text = ListView1.Items.Item(i).SubItems(1).Text Then
                        If idioma = "English" Then
                            MsgBox("Mail Address Already Exists", MsgBoxStyle.Critical, "Error")
                            Exit Sub
                        Else
                            MsgBox("El Correo Ya esta Ingresado", MsgBoxStyle.Critical, "Error")
                            Exit Sub
                        End If
                    End If
                Next i
            End If
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = dbs
            ' The cuenta column is copied from tag_gprs by a scalar subquery on the same tag; if
            ' no tag_gprs row matches, the subquery yields NULL.
            cmd.CommandText = "Insert into correos_tag_gprs_conf(tag,cuenta,mail,referencia)values(?,(select cuenta_mst from tag_gprs where tag = ?),?,?)"
            ' Parameters are positional, so the array order must match the four placeholders: tag,
            ' tag again for the subquery, mail, then reference.
            For Each valor As String In {Label1.Text, Label1.Text, TextBox1.Text, TextBox2.Text}
                ' Math.Max keeps the declared parameter size at 1 or more when the reference box
                ' is empty.
                cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
            Next
            cmd.Execute()
            ' The inputs are cleared and the list reloaded, so the new row appears with the id the
            ' database assigned.
            TextBox1.Text = ""
            TextBox2.Text = ""
            actualiza_lv1(Label1.Text)
        Catch ex As Exception
            ' Any failure, including a database error on insert, is only shown to the user; the
            ' typed values stay in the boxes.
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' Funcion :-> Borra un correo seleccionado y la asociación de la información
        '            que tenga ese correo.
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        If ListView1.Items.Count > 0 Then
            If ListView1.SelectedItems.Count > 0 Then
                ' The row to remove is the focused item. Its id goes into the SQL unquoted, and
                ' tag and mail must also match before anything is deleted.
                dbs.Execute("delete from correos_tag_gprs_conf where  id = " + ListView1.FocusedItem.Text + " and tag = '" + texto_sql(Label1.Text) + "' and mail = '" + texto_sql(ListView1.FocusedItem.SubItems(1).Text) + "'")
                ' The type links for that address are removed too; id_mail is compared as quoted
                ' text.
                dbs.Execute("delete from correos_tag_gprs_tipo where tag = '" + texto_sql(Label1.Text) + "' and id_mail = '" + texto_sql(ListView1.FocusedItem.Text) + "'")
                actualiza_lv1(Label1.Text)
                ' After the reload no address is selected, so the type list is emptied rather than
                ' left showing the deleted address's types.
                ListView2.Items.Clear()
                Exit Sub
            Else

                If idioma = "English" Then
                    MsgBox("You Must Choose a Number for Delete", MsgBoxStyle.Critical, "Error")
                    Exit Sub
                Else
                    MsgBox("Debe Elejir un Número para Eliminar", MsgBoxStyle.Critical, "Error")
                    Exit Sub
                End If
            End If
        Else
            If idioma = "English" Then
                MsgBox("There are no Numbers to Delete", MsgBoxStyle.Critical, "Error")
                Exit Sub
            Else
                MsgBox("No Existen Números para Eliminar", MsgBoxStyle.Critical, "Error")
                Exit Sub
            End If
        End If
    End Sub
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' Funcion :->Valida los caracteres que se pueden ingresar en el textbox1.
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            If e.Handled = Not e.KeyChar = Chr(39) Then
                e.Handled = True
            ElseIf e.Handled = Not e.KeyChar = Chr(34) Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            e.Handled = True
        End If
    End Sub
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' Funcion :->Valida los caracteres que se pueden ingresar en el textbox2.
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            If e.Handled = Not e.KeyChar = Chr(39) Then
                e.Handled = True
            ElseIf e.Handled = Not e.KeyChar = Chr(34) Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            e.Handled = True
        End If
    End Sub
    Private Sub ListView2_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ListView2.ItemCheck
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' Funcion :-> guarda o elimina la asociación del tipo de mensaje marcado
        '            con el correo seleccionado.
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        Try
            ' ItemCheck fires before the check state changes. Checked = False therefore means the
            ' item is being checked, and its link is inserted; Checked = True means it is being
            ' unchecked, and its link is deleted.
            If val_check = 0 Then
                If ListView1.Items.Count > 0 Then
                    If ListView1.SelectedItems.Count > 0 Then
                        If ListView2.Items.Count > 0 Then
                            If ListView2.Items(e.Index).Checked = False Then
                                rst_tipos_sms = New ADODB.Recordset
                                rst_tipos_sms.Open("select * from correos_tag_gprs_tipo where id_mail = '" + texto_sql(ListView1.FocusedItem.Text) + "' and tag = '" + texto_sql(Label1.Text) + "' and tipo = '" + texto_sql(ListView2.Items(e.Index).Text) + "'", dbs, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                                ' Inserts only when no link row already exists for this address,
                                ' tag and type, so repeated checks do not create duplicates.
                                If rst_tipos_sms.EOF Then
                                    dbs.Execute("insert into correos_tag_gprs_tipo(tag,id_mail,tipo) values ('" + texto_sql(Label1.Text) + "','" + texto_sql(ListView1.FocusedItem.Text) + "','" + texto_sql(ListView2.Items(e.Index).Text) + "')")
                                End If
                                rst_tipos_sms.Close()
                            ElseIf ListView2.Items(e.Index).Checked = True Then
                                dbs.Execute("delete from correos_tag_gprs_tipo where id_mail = '" + texto_sql(ListView1.FocusedItem.Text) + "' and tag = '" + texto_sql(Label1.Text) + "' and tipo = '" + texto_sql(ListView2.Items(e.Index).Text) + "'")
                            End If
                        End If
                    End If
                End If
            End If
            ' Reset on every pass, so the skip set by actualiza_lv2 covers just one check event.
            val_check = 0
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub
    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' Funcion :-> carga los tipos de mensajes de texto que puede enviarse al
        '            correo seleccionado.
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        If ListView1.Items.Count > 0 Then
            If ListView1.SelectedItems.Count > 0 Then
                ' Reloads the type list for the newly focused address, discarding the previous
                ' address's marks.
                actualiza_lv2(Label1.Text, ListView1.FocusedItem.Text)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds ListView2 with one item per row of tipos in name order, checking each type that has
    ''' a link row. The address id and tag are read from the focused item and Label1.
    ''' </summary>
    Private Sub actualiza_lv2(ByVal cuenta As String, ByVal id_sms As Long)
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' Funcion :-> carga los tipos de mensajes de texto que puede enviarse al
        '            correo seleccionado.
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        Try
            rst_tipos_sms = New ADODB.Recordset
            rst_tipos_sms.Open("select * from correos_tag_gprs_tipo where id_mail = '" + texto_sql(ListView1.FocusedItem.Text) + "' and tag = '" + texto_sql(Label1.Text) + "'", dbs, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            ListView2.Items.Clear()
            rst_tipos = New ADODB.Recordset
            rst_tipos.Open("select * from tipos  order by nombre asc", dbs, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            Do While Not rst_tipos.EOF
                ListView2.Items.Add(rst_tipos.Fields("nombre").Value.ToString)
                ' Requery rewinds the link recordset so every type is compared against all links;
                ' the work grows as the number of types times the number of links.
                rst_tipos_sms.Requery()
                Do While Not rst_tipos_sms.EOF
                    If rst_tipos_sms.Fields("tipo").Value.ToString = rst_tipos.Fields("nombre").Value.ToString Then
                        ' The flag is set before the assignment because setting Checked raises
                        ' ItemCheck, which then skips the database write and resets the flag.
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
    Private Sub SalirToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' Funcion :-> Cerrar el formulario
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        Me.Close()
    End Sub
    ''' <summary>
    ''' Releases the recordset references; each one was already closed by the routine that opened
    ''' it.
    ''' </summary>
    Private Sub frm_correos_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' Funcion :-> Libera los recordsets al cerrar el formulario
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        rst_correos = Nothing
        rst_tipos = Nothing
        rst_tipos_sms = Nothing
    End Sub

    Private Sub TextBox1_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBox1.TextChanged
        ' The box's own text is replaced by what valida_textbox returns, so the box shows that
        ' result.
        TextBox1.Text = valida_textbox(TextBox1.Text)
    End Sub

    Private Sub TextBox2_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBox2.TextChanged
        TextBox2.Text = valida_textbox(TextBox2.Text)
    End Sub
End Class

''' <summary>
''' Maintains the operador table, where each entry has a number, a name, a station number and ten
''' yes/no flags. The entries are listed in ListView1 and edited through ComboBox1, TextBox2,
''' TextBox3 and CheckBox1 to CheckBox10. Load opens one recordset over the table ordered by indice,
''' and actualiza_lv1 requeries it to rebuild the list. Double-clicking a row copies its cells into
''' the editors. Button2 then updates the entry with that number or inserts a new one, and Button4
''' deletes the focused row, both through SQL sent on the shared dbs connection. Each save or delete
''' clears the editors, refreshes the list and writes an audit entry through hist_aud, in English or
''' Spanish as the global idioma chooses.
''' </summary>
Public Class frm_opr

    Dim lengua As New lenguaje

    ''' <summary>
    ''' One recordset over operador is shared by the whole form: Load opens it, actualiza_lv1 and
    ''' Button2 requery it, and FormClosed closes it.
    ''' </summary>
    Dim rst_pass As ADODB.Recordset

    ''' <summary>
    ''' Rebuilds ListView1 from scratch. The row text is indice, followed by twelve subitems in
    ''' fixed order: name, station, then fields a to j. ListView1_DoubleClick reads them back by
    ''' position, so the order here and the indexes there must change together.
    ''' </summary>
    Private Sub actualiza_lv1()
        Try
            ListView1.Items.Clear()
            rst_pass.Requery()
            While rst_pass.EOF = False
                With ListView1.Items.Add(rst_pass.Fields("indice").Value.ToString)
                    ' Null and empty values both become an empty cell, so every row gets all
                    ' twelve subitems. The number passed to Add is only the initial text and is
                    ' overwritten at once; the column position comes from the order of the Add
                    ' calls alone.
                    If IsDBNull(rst_pass.Fields("nombre").Value) = False And rst_pass.Fields("nombre").Value.ToString <> "" Then
                        .SubItems.Add(1).Text = rst_pass.Fields("nombre").Value.ToString
                    Else
                        .SubItems.Add(1).Text = ""
                    End If
                    If IsDBNull(rst_pass.Fields("estacion").Value) = False And rst_pass.Fields("estacion").Value.ToString <> "" Then
                        .SubItems.Add(2).Text = rst_pass.Fields("estacion").Value.ToString
                    Else
                        .SubItems.Add(2).Text = ""
                    End If
                    ' Fields a to j hold the text True or False that Button2 writes, and these
                    ' cells later set CheckBox1 to CheckBox10.
                    If IsDBNull(rst_pass.Fields("a").Value) = False And rst_pass.Fields("a").Value.ToString <> "" Then
                        .SubItems.Add(3).Text = rst_pass.Fields("a").Value.ToString
                    Else
                        .SubItems.Add(3).Text = ""
                    End If
                    If IsDBNull(rst_pass.Fields("b").Value) = False And rst_pass.Fields("b").Value.ToString <> "" Then
                        .SubItems.Add(4).Text = rst_pass.Fields("b").Value.ToString
                    Else
                        .SubItems.Add(4).Text = ""
                    End If
                    If IsDBNull(rst_pass.Fields("c").Value) = False And rst_pass.Fields("c").Value.ToString <> "" Then
                        .SubItems.Add(5).Text = rst_pass.Fields("c").Value.ToString
                    Else
                        .SubItems.Add(5).Text = ""
                    End If
                    If IsDBNull(rst_pass.Fields("d").Value) = False And rst_pass.Fields("d").Value.ToString <> "" Then
                        .SubItems.Add(6).Text = rst_pass.Fields("d").Value.ToString
                    Else
                        .SubItems.Add(6).Text = ""
                    End If
                    If IsDBNull(rst_pass.Fields("e").Value) = False And rst_pass.Fields("e").Value.ToString <> "" Then
                        .SubItems.Add(7).Text = rst_pass.Fields("e").Value.ToString
                    Else
                        .SubItems.Add(7).Text = ""
                    End If
                    If IsDBNull(rst_pass.Fields("f").Value) = False And rst_pass.Fields("f").Value.ToString <> "" Then
                        .SubItems.Add(8).Text = rst_pass.Fields("f").Value.ToString
                    Else
                        .SubItems.Add(8).Text = ""
                    End If
                    If IsDBNull(rst_pass.Fields("g").Value) = False And rst_pass.Fields("g").Value.ToString <> "" Then
                        .SubItems.Add(9).Text = rst_pass.Fields("g").Value.ToString
                    Else
                        .SubItems.Add(9).Text = ""
                    End If
                    If IsDBNull(rst_pass.Fields("h").Value) = False And rst_pass.Fields("h").Value.ToString <> "" Then
                        .SubItems.Add(10).Text = rst_pass.Fields("h").Value.ToString
                    Else
                        .SubItems.Add(10).Text = ""
                    End If
                    If IsDBNull(rst_pass.Fields("i").Value) = False And rst_pass.Fields("i").Value.ToString <> "" Then
                        .SubItems.Add(11).Text = rst_pass.Fields("i").Value.ToString
                    Else
                        .SubItems.Add(11).Text = ""
                    End If
                    If IsDBNull(rst_pass.Fields("j").Value) = False And rst_pass.Fields("j").Value.ToString <> "" Then
                        .SubItems.Add(12).Text = rst_pass.Fields("j").Value.ToString
                    Else
                        .SubItems.Add(12).Text = ""
                    End If
                End With
                ' Without MoveNext the loop would never reach EOF.
                rst_pass.MoveNext()
            End While
        Catch ex As Exception
            ' Any error, including a recordset that was never opened, ends the refresh quietly and
            ' leaves the rows already added.
            Err.Clear()
        End Try
    End Sub

    Private Sub frm_opr_FormClosed(ByVal sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If Not rst_pass Is Nothing Then
            ' A State above zero means the recordset is open, so only an open recordset is closed
            ' before the reference is released.
            If rst_pass.State > 0 Then
                rst_pass.Close()
            End If
            rst_pass = Nothing
        End If
    End Sub

    Private Sub frm_opr_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        lengua.lgj_frm_opr()

        ComboBox1.Items.Clear()

        ' The blank first entry matches the empty text that limpia_ctr sets.
        ComboBox1.Items.Add("")

        ' Numbers 1 to 999 are offered as entry numbers, and Button2 turns the chosen text back
        ' into an integer with Val.
        For i = 1 To 999

            ComboBox1.Items.Add(CStr(i))

        Next

        limpia_ctr()

        ' The recordset has to exist and be open before actualiza_lv1 runs, because the refresh
        ' starts with Requery.
        rst_pass = New ADODB.Recordset

        ' Opens a dynamic, optimistic cursor on the shared dbs connection. Ordering by indice
        ' keeps the list in number order after each Requery.
        rst_pass.Open("select * from operador order by indice asc", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        actualiza_lv1()
       
    End Sub

    ''' <summary>
    ''' Resets every editor to its empty state. It runs on load and after each save or delete.
    ''' </summary>
    Private Sub limpia_ctr()
        Try

            TextBox2.Text = ""
            ComboBox1.Text = ""
            TextBox2.Text = ""
            TextBox3.Text = ""

            CheckBox1.Checked = False
            CheckBox2.Checked = False
            CheckBox3.Checked = False
            CheckBox4.Checked = False
            CheckBox5.Checked = False
            CheckBox6.Checked = False
            CheckBox7.Checked = False
            CheckBox8.Checked = False
            CheckBox9.Checked = False
            CheckBox10.Checked = False

        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        ' Letters and digits pass, and lower case is turned to upper case, so names are typed in
        ' capitals.
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False

            If Char.IsLower(e.KeyChar) Then
                e.KeyChar = UCase(e.KeyChar)
            End If

        ElseIf Char.IsControl(e.KeyChar) Then
            ' Control keys such as Backspace are accepted, as are separators such as the space.
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False

        ElseIf Char.IsPunctuation(e.KeyChar) Then
            If e.Handled = (e.KeyChar <> "'"c) Then
                e.Handled = True
            ElseIf e.Handled = (e.KeyChar <> """"c) Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            ' Any other character that is not punctuation is rejected.
            e.Handled = True
        End If
    End Sub

    Private Sub LogDeRegistrosToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LogDeRegistrosToolStripMenuItem.Click
        ' Shows the log form's default instance modally, so this form waits until that form
        ' closes.
        Frm_rep_log.TopLevel = True
        Frm_rep_log.ShowDialog()
    End Sub

    Private Sub TextBox3_KeyPress1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        ' Only digits and control keys reach the station box. Button2 reads it with Val, so an
        ' empty box is stored as 0.
        If Char.IsDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged
        ' Every change, including pasted text that bypasses KeyPress, goes through valida_textbox
        ' and the result is written back.
        TextBox2.Text = valida_textbox(TextBox2.Text)
    End Sub
    Private Sub TextBox3_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox3.TextChanged
        TextBox3.Text = valida_textbox(TextBox3.Text)
    End Sub

    ''' <summary>
    ''' Saves the editors as one operator entry, keyed by the number in ComboBox1.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            ' The name is captured before limpia_ctr clears TextBox2, so the audit message still
            ' carries it.
            Dim usuario_del As String = TextBox2.Text

            ' The user number is needed to go on; the name may be left empty.
            If ComboBox1.Text <> "" Then

                rst_pass.Requery()
                ' Val reads the leading number, so "42" gives 42 and non-numeric text gives 0.
                Dim indice As Integer = Val(ComboBox1.Text)
                ' Requery puts the cursor back on the first row, so Find searches every row.
                ' When no row matches, EOF is True and the
                ' entry is inserted instead.
                rst_pass.Find("indice = '" & indice & "'", 0, ADODB.SearchDirectionEnum.adSearchForward)
                If rst_pass.EOF = False Then
                    Dim direccion As String = ""

                    ' Only a Yes answer runs the update. On No the form is still cleared, the list
                    ' refreshed and the audit entry written.
                    If idioma = "English" Then
                        direccion = MsgBox("To Update the Registry?", MsgBoxStyle.YesNo, "Update")
                    Else
                        direccion = MsgBox("Desea Cambiar el Registro ?", MsgBoxStyle.YesNo, "Actualizar")
                    End If

                    If direccion = vbYes Then
                        ' Checked values concatenate as the text True or False, which
                        ' ListView1_DoubleClick converts back. Single quotes in the name are
                        ' doubled so the name stays inside its quotes. The station goes in
                        ' unquoted as Val(TextBox3.Text), so a blank box stores 0.
                        dbs.Execute("update operador set nombre = '" & Replace(TextBox2.Text, "'", "''") & "', a = '" & CheckBox1.Checked & "', b = '" & CheckBox2.Checked & "', c = '" & CheckBox3.Checked & "', d = '" & CheckBox4.Checked & "', e = '" & CheckBox5.Checked & "', f = '" & CheckBox6.Checked & "', g = '" & CheckBox7.Checked & "', h = '" & CheckBox8.Checked & "', i = '" & CheckBox9.Checked & "', j = '" & CheckBox10.Checked & "', estacion = " & Val(TextBox3.Text) & " where indice = '" & Replace(ComboBox1.Text, "'", "''") & "'")
                    End If
                Else
                    ' A number with no matching row becomes a new entry without any prompt, using
                    ' the same columns and value forms as the update.
                    dbs.Execute("insert into operador (indice,nombre,a,b,c,d,e,f,g,h,i,j,estacion) values ('" & Replace(ComboBox1.Text, "'", "''") & "','" & Replace(TextBox2.Text, "'", "''") & "','" & CheckBox1.Checked & "','" & CheckBox2.Checked & "','" & CheckBox3.Checked & "','" & CheckBox4.Checked & "','" & CheckBox5.Checked & "','" & CheckBox6.Checked & "','" & CheckBox7.Checked & "','" & CheckBox8.Checked & "','" & CheckBox9.Checked & "','" & CheckBox10.Checked & "'," & Val(TextBox3.Text) & ")")
                End If

                limpia_ctr()

                actualiza_lv1()

                ' The audit message combines the captured name with hora_mon, operador_trn and two
                ' Frmmon labels, and its wording follows idioma.
                If idioma = "English" Then
                    hist_aud("0000", "001", "CONFIGURATION CHANGE", "ADD / EDIT OPERATOR - " & usuario_del, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                Else
                    hist_aud("0000", "001", "CAMBIO CONFIGURACION", "AGREGA / MODIFICA OPERADOR - " & usuario_del, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                End If

            Else

                If idioma = "English" Then
                    MsgBox("Enter the Required Fields", MsgBoxStyle.Exclamation, "Error Message")
                Else
                    MsgBox("Ingrese los Campos Necesarios", MsgBoxStyle.Exclamation, "Mensaje de Error")
                End If

            End If

        Catch ex As Exception
            ' When the error comes before limpia_ctr, the editors keep the user's input for
            ' another try.
            MsgBox(ex.Message)
            Err.Clear()

        End Try

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Try

            ' Both counts are checked, but the row that is deleted and named in the audit is
            ' FocusedItem.
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then


                    Dim direccion As String = ""

                    If idioma = "English" Then
                        direccion = MsgBox("To delete the Registry?", MsgBoxStyle.YesNo, "Delete")
                    Else
                        direccion = MsgBox("Desea Borrar el Registro ?", MsgBoxStyle.YesNo, "Borrar")
                    End If

                    If direccion = vbYes Then

                        ' The name is read from subitem 1 before actualiza_lv1 clears the list and
                        ' discards this item.
                        Dim usuario_del As String = ListView1.FocusedItem.SubItems(1).Text

                        ' Deletes by the row text, which holds the indice value from the first
                        ' column.
                        dbs.Execute("delete from operador where indice = '" & Replace(ListView1.FocusedItem.Text, "'", "''") & "'")

                        limpia_ctr()

                        actualiza_lv1()

                        If idioma = "English" Then
                            hist_aud("0000", "001", "CONFIGURATION CHANGE", "DELETE OPERATOR - " & usuario_del, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                        Else
                            hist_aud("0000", "001", "CAMBIO CONFIGURACION", "BORRA OPERADOR - " & usuario_del, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the focused row back into the editors so that Button2 can save changes to it.
    ''' </summary>
    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        Try
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    ' Putting the row's number in ComboBox1 makes Button2 find the existing entry
                    ' and update it instead of inserting.
                    ComboBox1.Text = ListView1.FocusedItem.Text
                    TextBox2.Text = ListView1.FocusedItem.SubItems(1).Text
                    TextBox3.Text = ListView1.FocusedItem.SubItems(2).Text
                    ' Each cell holds True or False text, which converts implicitly to Boolean. An
                    ' empty cell cannot convert, so the exception goes to the message box and the
                    ' later checkboxes keep their old state.
                    CheckBox1.Checked = ListView1.FocusedItem.SubItems(3).Text
                    CheckBox2.Checked = ListView1.FocusedItem.SubItems(4).Text
                    CheckBox3.Checked = ListView1.FocusedItem.SubItems(5).Text
                    CheckBox4.Checked = ListView1.FocusedItem.SubItems(6).Text
                    CheckBox5.Checked = ListView1.FocusedItem.SubItems(7).Text
                    CheckBox6.Checked = ListView1.FocusedItem.SubItems(8).Text
                    CheckBox7.Checked = ListView1.FocusedItem.SubItems(9).Text
                    CheckBox8.Checked = ListView1.FocusedItem.SubItems(10).Text
                    CheckBox9.Checked = ListView1.FocusedItem.SubItems(11).Text
                    CheckBox10.Checked = ListView1.FocusedItem.SubItems(12).Text
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub CheckBox10_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox10.CheckedChanged

    End Sub
End Class

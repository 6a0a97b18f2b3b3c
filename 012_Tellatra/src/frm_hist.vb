''' <summary>
''' Lets the user pick a client and one of its partitions, then opens detail views or saves a
''' closing time for that partition. On load, two form-level ADO recordsets are opened over the
''' shared connection dbs. Client rows fill the combo as 'name - account' items, and partition rows,
''' filtered by the chosen account, fill the list view. Each action handler takes the account from
''' the last four characters of the combo text, requeries the client recordset and moves to that row
''' with Find. It then passes account, name and the focused partition to frm_dat_ev or Frm_lst_IP.
''' </summary>
Public Class frm_hist
    Dim lengua As New lenguaje()

    ''' <summary>
    ''' Client rows stay open for the form's life. Each lookup handler requeries this recordset and
    ''' moves its current row with Find, so its position is shared state between handlers, and the
    ''' Button2 next-match walk depends on it.
    ''' </summary>
    Dim rst_hst_clientes As New ADODB.Recordset
    ''' <summary>
    ''' Partition rows are filtered by account whenever the combo selection changes; the filter is
    ''' cleared after each fill, on error as well, so later use sees all rows.
    ''' </summary>
    Dim rst_hst_particiones As New ADODB.Recordset

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub frm_hist_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Both recordsets start closed from their field initializers and are opened only in Load,
        ' so the state check avoids calling Close on one that Load never opened, for example after
        ' a failed query.
        If rst_hst_particiones.State <> ADODB.ObjectStateEnum.adStateClosed Then rst_hst_particiones.Close()
        If rst_hst_clientes.State <> ADODB.ObjectStateEnum.adStateClosed Then rst_hst_clientes.Close()
    End Sub

    Private Sub frm_hist_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If

    End Sub

    Private Sub frm_hist_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' This call runs outside the Try, so an exception from it is not caught by the handler
        ' below and gets no message box.
        lengua.lgj_frm_hist()

        Try

            ' Another form's status label text is used as an account to prefill the search box; no
            ' client is selected until the user presses Enter there.
            Dim cliente As String = Frmmon.ToolStripStatusLabel2.Text

            TextBox1.Text = ""
            ' The picker is reset to midnight of the current date; Button1 later compares against
            ' this same formatted string to tell whether the user changed the time.
            DateTimePicker1.Text = FormatDateTime(Date.Parse("00:00:00"), DateFormat.LongTime)
            ComboBox1.Items.Clear()
            ' A blank first entry lets the combo show no client.
            ComboBox1.Items.Add("")
            ListView1.Items.Clear()

            ' All radio and option buttons start unchecked, and each action handler clears them
            ' all again after it runs, so they act as one-shot commands rather than a kept
            ' selection.
            RadioButton1.Checked = False
            RadioButton2.Checked = False
            RadioButton3.Checked = False
            RadioButton4.Checked = False
            RadioButton6.Checked = False
            RadioButton5.Checked = False
            option1.Checked = False
            option2.Checked = False
            option3.Checked = False
            option4.Checked = False

            If cliente <> "" Then
                TextBox1.Text = cliente
            End If

            ' Fresh recordset objects replace the ones created with the fields before opening.
            rst_hst_particiones = New ADODB.Recordset
            rst_hst_clientes = New ADODB.Recordset

            ' Both queries read whole tables with dynamic, optimistic cursors, which the later
            ' Requery, Filter and Find calls operate on.
            rst_hst_particiones.Open("select * from particiones", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            rst_hst_clientes.Open("select * from cliente", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            While rst_hst_clientes.EOF = False
                ' Clients with a null or empty name are left out of the combo list.
                If IsDBNull(rst_hst_clientes.Fields("nombre").Value) = False Then
                    If rst_hst_clientes.Fields("nombre").Value.ToString() <> "" Then
                        ' Items look like 'ACME - 0123'; handlers recover the account as the last
                        ' four characters, '0123', which is the whole account only when it has
                        ' four characters.
                        ComboBox1.Items.Add(rst_hst_clientes.Fields("nombre").Value.ToString() & " - " & rst_hst_clientes.Fields("cuenta").Value.ToString())
                    End If
                End If
                rst_hst_clientes.MoveNext()
            End While

            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    ListView1.SelectedItems.Clear()
                End If
            End If

            TextBox1.Focus()


        Catch ex As Exception
            ' Any failure while loading leaves the form open with whatever was filled so far, and
            ' the error is shown.
            If idioma = "English" Then
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Error Message")
            Else
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Mensaje de Error")
            End If
            Err.Clear()
        End Try
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        Try
            ' The list is cleared before filtering, so an account with no partitions leaves it
            ' empty.
            ListView1.Items.Clear()
            ' Requery reloads the table, so partitions added since the last fill appear and the
            ' cursor starts at the first row.
            rst_hst_particiones.Requery()
            ' The filter uses the last four characters of the combo text; the blank item gives an
            ' empty string, which matches only rows whose cuenta_mst is empty.
            rst_hst_particiones.Filter = "cuenta_mst = '" & Microsoft.VisualBasic.Right(ComboBox1.Text, 4) & "'"
            While rst_hst_particiones.EOF = False
                ' Column 0 holds num_part and column 1 the partition name; Add(1) creates the
                ' subitem with text '1', which is overwritten at once. The action handlers read
                ' these two columns back from the focused item.
                ListView1.Items.Add(rst_hst_particiones.Fields("num_part").Value.ToString()).SubItems.Add(1).Text = rst_hst_particiones.Fields("particion").Value.ToString()
                rst_hst_particiones.MoveNext()
            End While
            rst_hst_particiones.Filter = ""
        Catch ex As Exception
            ' The filter is cleared on error too, and the exception is dropped without a message,
            ' so a failure shows only as a partly filled or empty list.
            rst_hst_particiones.Filter = ""
            Err.Clear()
        End Try
    End Sub

    Private Sub option1_Click(sender As Object, e As EventArgs) Handles option1.Click
        Try
            ' A partition action needs a listed and selected partition. With an empty list nothing
            ' happens and no message appears, while a list with no selection gets the 'Choose a
            ' Partition' message.
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    ' Requery returns to the first row so that Find, which searches forward from
                    ' the current row, scans the whole table; with no match the recordset ends at
                    ' EOF.
                    rst_hst_clientes.Requery()
                    rst_hst_clientes.Find("cuenta = '" & Microsoft.VisualBasic.Right(ComboBox1.Text, 4) & "'")
                    If rst_hst_clientes.EOF = False Then
                        ' Account and name come from the client row, while partition number and
                        ' name come from the focused list item rather than from SelectedItems.
                        frm_dat_ev.historia(rst_hst_clientes.Fields("cuenta").Value.ToString(), ListView1.FocusedItem.Text, rst_hst_clientes.Fields("nombre").Value.ToString(), ListView1.FocusedItem.SubItems(1).Text)
                    End If

                    ' The dialog opens even when Find found no client, in which case no loader
                    ' method was called for this click.
                    frm_dat_ev.ShowDialog()
                Else
                    If idioma = "English" Then
                        MsgBox("Choose a Partition", MsgBoxStyle.Exclamation, "Error Message")
                    Else

                        MsgBox("Elija una Partición", MsgBoxStyle.Exclamation, "Mensaje de Error")
                    End If
                End If
            End If
            ' The reset runs only after the dialog closes, because ShowDialog blocks until then.
            RadioButton1.Checked = False
            RadioButton2.Checked = False
            RadioButton3.Checked = False
            RadioButton4.Checked = False
            RadioButton6.Checked = False
            RadioButton5.Checked = False
            option1.Checked = False
            option2.Checked = False
            option3.Checked = False
            option4.Checked = False
        Catch ex As Exception
            ' Exceptions are discarded without a message, and the button reset above is skipped
            ' when the failure came before it.
            Err.Clear()
        End Try
    End Sub

    Private Sub option2_Click(sender As Object, e As EventArgs) Handles option2.Click
        Try
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then

                    rst_hst_clientes.Requery()
                    rst_hst_clientes.Find("cuenta = '" & Microsoft.VisualBasic.Right(ComboBox1.Text, 4) & "'")
                    If rst_hst_clientes.EOF = False Then
                        ' Same flow as option1, loading frm_dat_ev through zonas instead of
                        ' historia.
                        frm_dat_ev.zonas(rst_hst_clientes.Fields("cuenta").Value.ToString(), ListView1.FocusedItem.Text, rst_hst_clientes.Fields("nombre").Value.ToString(), ListView1.FocusedItem.SubItems(1).Text)
                    End If

                    frm_dat_ev.ShowDialog()
                Else
                    If idioma = "English" Then
                        MsgBox("Choose a Partition", MsgBoxStyle.Exclamation, "Error Message")
                    Else
                        MsgBox("Elija una Partición", MsgBoxStyle.Exclamation, "Mensaje de Error")
                    End If

                End If
            End If
            RadioButton1.Checked = False
            RadioButton2.Checked = False
            RadioButton3.Checked = False
            RadioButton4.Checked = False
            RadioButton6.Checked = False
            RadioButton5.Checked = False
            option1.Checked = False
            option2.Checked = False
            option3.Checked = False
            option4.Checked = False
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub option3_Click(sender As Object, e As EventArgs) Handles option3.Click
        Try
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    rst_hst_clientes.Requery()
                    rst_hst_clientes.Find("cuenta = '" & Microsoft.VisualBasic.Right(ComboBox1.Text, 4) & "'")
                    If rst_hst_clientes.EOF = False Then
                        ' Same flow again through usuarios, which takes a fifth argument of 5.
                        frm_dat_ev.usuarios(rst_hst_clientes.Fields("cuenta").Value.ToString(), ListView1.FocusedItem.Text, rst_hst_clientes.Fields("nombre").Value.ToString(), ListView1.FocusedItem.SubItems(1).Text, 5)
                    End If
                    frm_dat_ev.ShowDialog()
                Else
                    If idioma = "English" Then
                        MsgBox("Choose a Partition", MsgBoxStyle.Exclamation, "Error Message")
                    Else
                        MsgBox("Elija una Partición", MsgBoxStyle.Exclamation, "Mensaje de Error")
                    End If

                End If
            End If
            RadioButton1.Checked = False
            RadioButton2.Checked = False
            RadioButton3.Checked = False
            RadioButton4.Checked = False
            RadioButton6.Checked = False
            RadioButton5.Checked = False
            option1.Checked = False
            option2.Checked = False
            option3.Checked = False
            option4.Checked = False
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub option4_Click(sender As Object, e As EventArgs) Handles option4.Click
        Try
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then

                    rst_hst_clientes.Requery()
                    rst_hst_clientes.Find("cuenta = '" & Microsoft.VisualBasic.Right(ComboBox1.Text, 4) & "'")
                    If rst_hst_clientes.EOF = False Then
                        ' Same flow through horario.
                        frm_dat_ev.horario(rst_hst_clientes.Fields("cuenta").Value.ToString(), ListView1.FocusedItem.Text, rst_hst_clientes.Fields("nombre").Value.ToString(), ListView1.FocusedItem.SubItems(1).Text)
                    End If
                    frm_dat_ev.ShowDialog()
                Else
                    If idioma = "English" Then
                        MsgBox("Choose a Partition", MsgBoxStyle.Exclamation, "Error Message")
                    Else
                        MsgBox("Elija una Partición", MsgBoxStyle.Exclamation, "Mensaje de Error")
                    End If

                End If
            End If
            RadioButton1.Checked = False
            RadioButton2.Checked = False
            RadioButton3.Checked = False
            RadioButton4.Checked = False
            RadioButton6.Checked = False
            RadioButton5.Checked = False
            option1.Checked = False
            option2.Checked = False
            option3.Checked = False
            option4.Checked = False
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub RadioButton1_Click(sender As Object, e As EventArgs) Handles RadioButton1.Click
        Try
            ' Client-level actions need only a client in the combo, not a partition. The check
            ' tests the combo text, so any typed text passes it, and Find then simply misses if
            ' that text names no client.
            If ComboBox1.Text <> "" Then
                rst_hst_clientes.Requery()
                rst_hst_clientes.Find("cuenta = '" & Microsoft.VisualBasic.Right(ComboBox1.Text, 4) & "'")
                If rst_hst_clientes.EOF = False Then
                    ' This handler opens no dialog itself; it only hands account, name and False
                    ' to Frm_lst_IP.carga_IP, and nothing runs when Find misses.
                    Frm_lst_IP.carga_IP(rst_hst_clientes.Fields("cuenta").Value.ToString(), rst_hst_clientes.Fields("nombre").Value.ToString(), Boolean.Parse("False"))
                End If
            Else
                If idioma = "English" Then
                    MsgBox("Choose a Client", MsgBoxStyle.Exclamation, "Error Message")
                Else
                    MsgBox("Elija un Client", MsgBoxStyle.Exclamation, "Mensaje de Error")
                End If
            End If
            RadioButton1.Checked = False
            RadioButton2.Checked = False
            RadioButton3.Checked = False
            RadioButton4.Checked = False
            RadioButton6.Checked = False
            RadioButton5.Checked = False
            option1.Checked = False
            option2.Checked = False
            option3.Checked = False
            option4.Checked = False
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub RadioButton2_Click(sender As Object, e As EventArgs) Handles RadioButton2.Click
        Try
            If ComboBox1.Text <> "" Then
                rst_hst_clientes.Requery()
                rst_hst_clientes.Find("cuenta = '" & Microsoft.VisualBasic.Right(ComboBox1.Text, 4) & "'")
                If rst_hst_clientes.EOF = False Then
                    ' Loads frm_dat_ev through recordatorios with account and name only; the
                    ' dialog below opens even if the client was not found.
                    frm_dat_ev.recordatorios(rst_hst_clientes.Fields("cuenta").Value.ToString(), rst_hst_clientes.Fields("nombre").Value.ToString())
                End If

                frm_dat_ev.ShowDialog()
            Else
                If idioma = "English" Then
                    MsgBox("Choose a Client", MsgBoxStyle.Exclamation, "Error Message")
                Else
                    MsgBox("Elija un Cliente", MsgBoxStyle.Exclamation, "Mensaje de Error")
                End If

            End If
            RadioButton1.Checked = False
            RadioButton2.Checked = False
            RadioButton3.Checked = False
            RadioButton4.Checked = False
            RadioButton6.Checked = False
            RadioButton5.Checked = False
            option1.Checked = False
            option2.Checked = False
            option3.Checked = False
            option4.Checked = False
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub RadioButton3_Click(sender As Object, e As EventArgs) Handles RadioButton3.Click
        Try
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then

                    rst_hst_clientes.Requery()
                    rst_hst_clientes.Find("cuenta = '" & Microsoft.VisualBasic.Right(ComboBox1.Text, 4) & "'")
                    If rst_hst_clientes.EOF = False Then

                        ' A partition-level action like the option handlers, using datos_part.
                        frm_dat_ev.datos_part(rst_hst_clientes.Fields("cuenta").Value.ToString(), ListView1.FocusedItem.Text, rst_hst_clientes.Fields("nombre").Value.ToString(), ListView1.FocusedItem.SubItems(1).Text)
                    End If

                    frm_dat_ev.ShowDialog()
                Else
                    If idioma = "English" Then
                        MsgBox("Choose a Partition", MsgBoxStyle.Exclamation, "Error Message")
                    Else
                        MsgBox("Elija una Partición", MsgBoxStyle.Exclamation, "Mensaje de Error")
                    End If

                End If
            End If
            RadioButton1.Checked = False
            RadioButton2.Checked = False
            RadioButton3.Checked = False
            RadioButton4.Checked = False
            RadioButton6.Checked = False
            RadioButton5.Checked = False
            option1.Checked = False
            option2.Checked = False
            option3.Checked = False
            option4.Checked = False
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub TextBox1_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyDown

        If e.KeyCode = Keys.Enter Then

            rst_hst_clientes.Requery()
            ' The whole typed text must exactly match cuenta; on a miss the combo keeps its
            ' previous text.
            rst_hst_clientes.Find("cuenta = '" & TextBox1.Text & "'")
            If rst_hst_clientes.EOF = False Then
                ' The client is written in the same 'name - account' form as the combo items, so
                ' the last-four-characters lookups in the other handlers find the account.
                ComboBox1.Text = rst_hst_clientes.Fields("nombre").Value.ToString() & " - " & rst_hst_clientes.Fields("cuenta").Value.ToString()
            End If

        End If
    End Sub

    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress

        ' Letters and digits are accepted, with lower case turned to upper case as typed, so
        ' 'ab12' is entered as 'AB12'. Control keys such as Backspace and separators such as space
        ' also pass.
        If (Char.IsLetterOrDigit(e.KeyChar)) Then
            e.Handled = False

            If (Char.IsLower(e.KeyChar)) Then
                e.KeyChar = UCase(e.KeyChar)
            End If
        ElseIf (Char.IsControl(e.KeyChar)) Then
            e.Handled = False
        ElseIf (Char.IsSeparator(e.KeyChar)) Then
            e.Handled = False
        ElseIf (Char.IsPunctuation(e.KeyChar)) Then
            ' e.Handled is False on entry, so this test is True only when the key is a single
            ' quote, which is then blocked. The nested test likewise blocks a double quote, and
            ' all other punctuation gets through. Symbols such as '+' or '$' are not punctuation,
            ' so they fall to the final branch and are blocked.
            If (e.Handled = (e.KeyChar <> "'")) Then
                e.Handled = True
            Else
                If (e.Handled = (e.KeyChar <> """")) Then
                    e.Handled = True
                Else
                    e.Handled = False
                End If
            End If
        Else
            e.Handled = True
        End If

    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        ' Pasted text does not go through KeyPress, so valida_textbox here is the only one of the
        ' two checks applied to it.
        TextBox1.Text = valida_textbox(TextBox1.Text)
    End Sub

    Private Sub RadioButton4_Click(sender As Object, e As EventArgs) Handles RadioButton4.Click
        Try
            If ComboBox1.Text <> "" Then
                rst_hst_clientes.Requery()
                rst_hst_clientes.Find("cuenta = '" & Microsoft.VisualBasic.Right(ComboBox1.Text, 4) & "'")
                If rst_hst_clientes.EOF = False Then
                    ' Loads frm_dat_ev through seguimiento with account and name.
                    frm_dat_ev.seguimiento(rst_hst_clientes.Fields("cuenta").Value.ToString(), rst_hst_clientes.Fields("nombre").Value.ToString())
                End If
                frm_dat_ev.ShowDialog()
            Else
                If idioma = "English" Then
                    MsgBox("Choose a Client", MsgBoxStyle.Exclamation, "Error Message")
                Else
                    MsgBox("Elija un Cliente", MsgBoxStyle.Exclamation, "Mensaje de Error")
                End If

            End If
            RadioButton1.Checked = False
            RadioButton2.Checked = False
            RadioButton3.Checked = False
            RadioButton4.Checked = False
            RadioButton6.Checked = False
            RadioButton5.Checked = False
            option1.Checked = False
            option2.Checked = False
            option3.Checked = False
            option4.Checked = False
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub RadioButton5_Click(sender As Object, e As EventArgs) Handles RadioButton5.Click
        Try
            If ComboBox1.Text <> "" Then
                rst_hst_clientes.Requery()
                rst_hst_clientes.Find("cuenta = '" & Microsoft.VisualBasic.Right(ComboBox1.Text, 4) & "'")
                If rst_hst_clientes.EOF = False Then
                    ' Loads frm_dat_ev through datos_panel with account and name.
                    frm_dat_ev.datos_panel(rst_hst_clientes.Fields("cuenta").Value.ToString(), rst_hst_clientes.Fields("nombre").Value.ToString())
                End If
                frm_dat_ev.ShowDialog()
            Else
                If idioma = "English" Then
                    MsgBox("Choose a Client", MsgBoxStyle.Exclamation, "Error Message")
                Else
                    MsgBox("Elija un Cliente", MsgBoxStyle.Exclamation, "Mensaje de Error")
                End If

            End If
            RadioButton1.Checked = False
            RadioButton2.Checked = False
            RadioButton3.Checked = False
            RadioButton4.Checked = False
            RadioButton6.Checked = False
            RadioButton5.Checked = False
            option1.Checked = False
            option2.Checked = False
            option3.Checked = False
            option4.Checked = False
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub RadioButton6_Click(sender As Object, e As EventArgs) Handles RadioButton6.Click
        Try
            If ComboBox1.Text <> "" Then
                rst_hst_clientes.Requery()
                rst_hst_clientes.Find("cuenta = '" & Microsoft.VisualBasic.Right(ComboBox1.Text, 4) & "'")
                If rst_hst_clientes.EOF = False Then
                    ' Loads frm_dat_ev through emergentes, which takes a third argument of 6.
                    frm_dat_ev.emergentes(rst_hst_clientes.Fields("cuenta").Value.ToString(), rst_hst_clientes.Fields("nombre").Value.ToString(), 6)
                End If


                frm_dat_ev.ShowDialog()
            Else
                If idioma = "English" Then
                    MsgBox("Choose a Client", MsgBoxStyle.Exclamation, "Error Message")
                Else
                    MsgBox("Elija un Cliente", MsgBoxStyle.Exclamation, "Mensaje de Error")
                End If

            End If
            RadioButton1.Checked = False
            RadioButton2.Checked = False
            RadioButton3.Checked = False
            RadioButton4.Checked = False
            RadioButton6.Checked = False
            RadioButton5.Checked = False
            option1.Checked = False
            option2.Checked = False
            option3.Checked = False
            option4.Checked = False
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub RadioButton6_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton6.CheckedChanged

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            ' The checks run in order: client, partitions listed, partition selected, time
            ' changed. The first failing one shows its message, and an empty list and a missing
            ' selection both give 'Choose a Partition'.
            If ComboBox1.Text <> "" Then
                If ListView1.Items.Count > 0 Then
                    If ListView1.SelectedItems.Count > 0 Then
                        ' A picker still showing the midnight string written in Load counts as
                        ' unchanged, so midnight itself cannot be saved.
                        If DateTimePicker1.Text <> FormatDateTime(Date.Parse("00:00:00"), DateFormat.LongTime) Then
                            rst_hst_clientes.Requery()
                            rst_hst_clientes.Find("cuenta = '" & Microsoft.VisualBasic.Right(ComboBox1.Text, 4) & "'")
                            If rst_hst_clientes.EOF = False Then
                                Dim cuenta As String = rst_hst_clientes.Fields("cuenta").Value.ToString()
                                Dim particion As String = ListView1.FocusedItem.Text
                                Dim cliente As String = rst_hst_clientes.Fields("nombre").Value.ToString()
                                Dim nombrep As String = ListView1.FocusedItem.SubItems(1).Text
                                ' With Monday as the first day, Weekday gives 1 for Monday up to 7
                                ' for Sunday. On a Wednesday the value is 3, so the ret_cie_mie
                                ' column is written. The day comes from the current clock, not
                                ' from the picker.
                                Dim numero_de_dia As Integer = Weekday(Now(), FirstDayOfWeek.Monday)
                                Select Case True
                                    Case numero_de_dia = 1
                                        ' The stored value is the picker's full DateTime as text
                                        ' in the current culture's format, date part included.
                                        actualiza_ret_cie("ret_cie_lun", DateTimePicker1.Value.ToString(), cuenta, particion)
                                    Case numero_de_dia = 2
                                        actualiza_ret_cie("ret_cie_mar", DateTimePicker1.Value.ToString(), cuenta, particion)
                                    Case numero_de_dia = 3
                                        actualiza_ret_cie("ret_cie_mie", DateTimePicker1.Value.ToString(), cuenta, particion)
                                    Case numero_de_dia = 4
                                        actualiza_ret_cie("ret_cie_jue", DateTimePicker1.Value.ToString(), cuenta, particion)
                                    Case numero_de_dia = 5
                                        actualiza_ret_cie("ret_cie_vie", DateTimePicker1.Value.ToString(), cuenta, particion)
                                    Case numero_de_dia = 6
                                        actualiza_ret_cie("ret_cie_sab", DateTimePicker1.Value.ToString(), cuenta, particion)
                                    Case numero_de_dia = 7
                                        actualiza_ret_cie("ret_cie_dom", DateTimePicker1.Value.ToString(), cuenta, particion)
                                End Select
                            End If
                        Else
                            If idioma = "English" Then
                                MsgBox("Change Time Select", MsgBoxStyle.Exclamation, "Error Message")
                            Else
                                MsgBox("Cambie el Tiempo Necesario", MsgBoxStyle.Exclamation, "Mensaje de Error")
                            End If
                        End If
                    Else
                        If idioma = "English" Then
                            MsgBox("Choose a Partition", MsgBoxStyle.Exclamation, "Error Message")
                        Else
                            MsgBox("Elija una Partición", MsgBoxStyle.Exclamation, "Mensaje de Error")
                        End If
                    End If
                Else
                    If idioma = "English" Then
                        MsgBox("Choose a Partition", MsgBoxStyle.Exclamation, "Error Message")
                    Else
                        MsgBox("Elija una Partición", MsgBoxStyle.Exclamation, "Mensaje de Error")
                    End If
                End If
            Else
                If idioma = "English" Then
                    MsgBox("Choose a Client", MsgBoxStyle.Exclamation, "Error Message")
                Else
                    MsgBox("Elija un Cliente", MsgBoxStyle.Exclamation, "Mensaje de Error")
                End If
            End If
        Catch ex As Exception
            ' Unlike the other action handlers, failures here are shown to the user, and that
            ' includes database errors raised by the update.
            If idioma = "English" Then
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Error Message")
            Else
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Mensaje de Error")
            End If
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Writes one closing-time column and sets ret_cie_activo to the text 'True' for rows matching
    ''' the account and partition. The number of changed rows is not checked, so if no row matches,
    ''' nothing is updated and nothing is reported.
    ''' </summary>
    Private Sub actualiza_ret_cie(columna As String, valor As String, cuenta As String, particion As String)
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        ' Only the column name is built into the SQL, and it comes from Button1's fixed names. The
        ' three values are bound to the ? markers by position, so the Append order below must stay
        ' valor, cuenta, particion.
        cmd.CommandText = "update horario set ret_cie_activo = 'True', " & columna & " = ? where cuenta_mst = ? and num_part = ?"
        ' The size is the string length but at least 1, so an empty value still gets a positive
        ' size for the variable-length text type; for example, 'AB12' gets size 4.
        cmd.Parameters.Append(cmd.CreateParameter("valor", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(valor.Length, 1), valor))
        cmd.Parameters.Append(cmd.CreateParameter("cuenta", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(cuenta.Length, 1), cuenta))
        cmd.Parameters.Append(cmd.CreateParameter("particion", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(particion.Length, 1), particion))
        ' An error here propagates to Button1's catch, which shows its message.
        cmd.Execute()
    End Sub

    Private Sub TextBox2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox2.KeyPress

        ' Same key filter as TextBox1: letters and digits are upper-cased, control keys and
        ' separators are allowed, quotes and symbols are blocked, and other punctuation is
        ' allowed.
        If (Char.IsLetterOrDigit(e.KeyChar)) Then
            e.Handled = False

            If (Char.IsLower(e.KeyChar)) Then
                e.KeyChar = UCase(e.KeyChar)
            End If
        ElseIf (Char.IsControl(e.KeyChar)) Then
            e.Handled = False
        ElseIf (Char.IsSeparator(e.KeyChar)) Then
            e.Handled = False
        ElseIf (Char.IsPunctuation(e.KeyChar)) Then
            If (e.Handled = (e.KeyChar <> "'")) Then
                e.Handled = True
            Else
                If (e.Handled = (e.KeyChar <> """")) Then
                    e.Handled = True
                Else
                    e.Handled = False
                End If
            End If
        Else
            e.Handled = True
        End If

    End Sub

    Private Sub TextBox2_TextChanged(sender As Object, e As EventArgs) Handles TextBox2.TextChanged
        ' Pasted text skips KeyPress, so only valida_textbox applies to it.
        TextBox2.Text = valida_textbox(TextBox2.Text)
    End Sub

    Private Sub TextBox2_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox2.KeyDown
        If e.KeyCode = Keys.Enter Then

            rst_hst_clientes.Requery()
            ' This is a substring search on nombre using '*' wildcards; after Requery, Find stops
            ' on the first matching client in table order.
            rst_hst_clientes.Find("nombre like '*" & TextBox2.Text & "*'")
            If rst_hst_clientes.EOF = False Then
                ComboBox1.Text = rst_hst_clientes.Fields("nombre").Value.ToString() & " - " & rst_hst_clientes.Fields("cuenta").Value.ToString()
                ' Enabling Button2 lets the next-match walk start from this row; on a miss the
                ' button keeps its previous state.
                Button2.Enabled = True
            End If
        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' The search continues from the current client row without Requery, so repeated clicks
        ' step through later matches. Once Find passes the last match, the recordset sits at EOF
        ' and clicks do nothing until a new Enter search. Other handlers also requery and move
        ' this recordset, so the walk resumes from wherever they left it.
        If TextBox2.Text <> "" AndAlso rst_hst_clientes.EOF = False Then
            ' SkipRecords 1 starts the search on the row after the current match, so the same
            ' client is not found again.
            rst_hst_clientes.Find("nombre like '*" & TextBox2.Text & "*'", 1)
            If rst_hst_clientes.EOF = False Then
                ComboBox1.Text = rst_hst_clientes.Fields("nombre").Value.ToString() & " - " & rst_hst_clientes.Fields("cuenta").Value.ToString()
            End If
        End If
    End Sub
End Class

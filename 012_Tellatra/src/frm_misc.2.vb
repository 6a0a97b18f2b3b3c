' Handles the events of a miscellaneous settings form. Text boxes pass their input through
' valida_textbox as it changes. One button writes a backup date computed from a chosen day
' interval, another renumbers a client account, and a third opens the export form modally.
' Renumbering takes the old account from the last four characters of ComboBox3 and the new one
' from TextBox15, checks the new number against cliente, then rewrites the account column across
' many tables inside one database transaction. TextBox15 filters keystrokes, and Enter in it runs
' the same routine as Button26. All database work goes through the shared connection dbs, and
' messages are picked in English or Spanish from idioma.
Partial Public Class frm_misc
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses on the TextChanged handlers below can attach to
    ''' these boxes.
    ''' </summary>
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox8 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox13 As System.Windows.Forms.TextBox

    Private Sub TextBox12_TextChanged(sender As Object, e As EventArgs) Handles TextBox12.TextChanged
        ' Each TextChanged handler replaces the box's text with whatever valida_textbox returns,
        ' so every edit is normalised in place; the same one-line pattern repeats for each box
        ' that follows.
        TextBox12.Text = valida_textbox((TextBox12.Text))
    End Sub

    Private Sub TextBox13_TextChanged(sender As Object, e As EventArgs) Handles TextBox13.TextChanged
        TextBox13.Text = valida_textbox((TextBox13.Text))
    End Sub

    Private Sub TextBox14_TextChanged(sender As Object, e As EventArgs) Handles TextBox14.TextChanged
        TextBox14.Text = valida_textbox((TextBox14.Text))
    End Sub

    Private Sub TextBox2_TextChanged(sender As Object, e As EventArgs) Handles TextBox2.TextChanged
        TextBox2.Text = valida_textbox((TextBox2.Text))
    End Sub

    Private Sub TextBox3_TextChanged(sender As Object, e As EventArgs) Handles TextBox3.TextChanged
        TextBox3.Text = valida_textbox((TextBox3.Text))
    End Sub

    Private Sub TextBox4_TextChanged(sender As Object, e As EventArgs) Handles TextBox4.TextChanged
        TextBox4.Text = valida_textbox((TextBox4.Text))
    End Sub


    Private Sub TextBox5_TextChanged(sender As Object, e As EventArgs) Handles TextBox5.TextChanged
        TextBox5.Text = valida_textbox((TextBox5.Text))
    End Sub

    Private Sub TextBox6_TextChanged(sender As Object, e As EventArgs) Handles TextBox6.TextChanged
        TextBox6.Text = valida_textbox((TextBox6.Text))
    End Sub

    Private Sub TextBox7_TextChanged(sender As Object, e As EventArgs) Handles TextBox7.TextChanged
        TextBox7.Text = valida_textbox((TextBox7.Text))
    End Sub

    Private Sub TextBox8_TextChanged(sender As Object, e As EventArgs) Handles TextBox8.TextChanged
        TextBox8.Text = valida_textbox((TextBox8.Text))
    End Sub

    Private Sub TextBox9_TextChanged(sender As Object, e As EventArgs) Handles TextBox9.TextChanged
        TextBox9.Text = valida_textbox((TextBox9.Text))
    End Sub


    Private Sub Button17_Click_1(sender As Object, e As EventArgs) Handles Button17.Click
        Dim newDate As Date
        Dim resta As Integer
        Dim fecha2 As String
        ' An empty interval is rejected with a message; any other text is read with Val, so text
        ' that is not numeric counts as 0.
        If ComboBox1.Text <> "" Then
            ' Now is converted to UTC and back to local time, then formatted as a short date and
            ' assigned to a Date, so newDate ends up holding today's date with no time part.
            Dim fecha As Date = Now
            fecha = fecha.ToUniversalTime()
            newDate = FormatDateTime(fecha.ToLocalTime(), DateFormat.ShortDate)
            ' One day more than the chosen interval is subtracted: choosing 7 gives resta = 8, so
            ' the stored date is eight days before today; choosing 0 gives yesterday.
            resta = Val(ComboBox1.Text) + 1
            newDate = newDate.AddDays(-resta)
            fecha2 = Format(newDate, "dd/MM/yyyy")
            ' The statement has no WHERE clause, so every row of backup receives this dd/MM/yyyy
            ' string.
            dbs.Execute("update backup set fecha = '" & fecha2 & "'")
        Else
            If idioma = "English" Then
                MsgBox("Choose Day Interval")
            Else
                MsgBox("Debe Elegir los dias de intervalo")
            End If
        End If
    End Sub

    Private Sub Button26_Click(sender As Object, e As EventArgs) Handles Button26.Click
        Dim rsmst1cons As ADODB.Recordset = Nothing
        Dim enTransaccion As Boolean = False
        Try
            ' Checks run in order (client chosen, account entered, length), and the first failure
            ' only shows a message, so no database work happens.
            If ComboBox3.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Select a Client", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("Seleccione un Cliente", MsgBoxStyle.Exclamation)
                End If
            ElseIf TextBox15.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter the Account Number to Identify the Client")
                Else
                    MsgBox("Ingrese el Número de Cuenta para Identificar al Cliente")
                End If
            ElseIf Len(TextBox15.Text) < 4 Then
                If idioma = "English" Then
                    MsgBox("Enter 4 Digit Accounts", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("Ingrese cuentas de 4 Dígitos", MsgBoxStyle.Exclamation)
                End If
            Else
                rsmst1cons = New ADODB.Recordset
                Dim cuentavieja As String
                ' Single quotes are doubled in both values so each can sit inside the quoted SQL
                ' literals below.
                Dim cuentanueva As String = Replace(TextBox15.Text, "'", "''")
                ' The old account is the last four characters of the selected client text, so the
                ' combo entries must end with the account number.
                cuentavieja = Replace(Microsoft.VisualBasic.Right(ComboBox3.Text, 4), "'", "''")
                ' Only cliente is checked, so rows in other tables that already carry the new number
                ' are not detected.
                rsmst1cons.Open("select cuenta from cliente where cuenta = '" & cuentanueva & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' EOF means no cliente row has the new number yet; otherwise the change is refused
                ' with a message.
                If rsmst1cons.EOF Then
                    ' All statements run in one transaction; if one fails, control jumps to the Catch
                    ' and the statements already run are rolled back.
                    dbs.Execute("START TRANSACTION")
                    ' Set right after START TRANSACTION so the Catch knows a ROLLBACK is due, and
                    ' cleared after COMMIT so a later error cannot try to undo committed work.
                    enTransaccion = True
                    dbs.Execute("update accesso_php set cuenta = '" & cuentanueva & "' where cuenta = '" & cuentavieja & "'")
                    dbs.Execute("update apertura set cuenta_mst = '" & cuentanueva & "' where cuenta_mst = '" & cuentavieja & "'")
                    dbs.Execute("update autotest set cuenta_mst = '" & cuentanueva & "' where cuenta_mst = '" & cuentavieja & "'")
                    dbs.Execute("update camaraip set cuenta_mst = '" & cuentanueva & "' where cuenta_mst = '" & cuentavieja & "'")
                    dbs.Execute("update cierre set cuenta_mst = '" & cuentanueva & "' where cuenta_mst = '" & cuentavieja & "'")
                    ' Tables name the account column either cuenta or cuenta_mst, and each
                    ' statement must use the right one for its table; a missing table or column
                    ' raises an error and undoes the whole change.
                    dbs.Execute("update cliente set cuenta = '" & cuentanueva & "' where cuenta = '" & cuentavieja & "'")
                    dbs.Execute("update correos_conf set cuenta = '" & cuentanueva & "' where cuenta = '" & cuentavieja & "'")
                    dbs.Execute("update correos_tag_gprs_conf set cuenta = '" & cuentanueva & "' where cuenta = '" & cuentavieja & "'")
                    dbs.Execute("update correos_tipo set cuenta = '" & cuentanueva & "' where cuenta = '" & cuentavieja & "'")
                    dbs.Execute("update deshabilitada set cuenta_mst = '" & cuentanueva & "' where cuenta_mst = '" & cuentavieja & "'")
                    dbs.Execute("update emergentes set cuenta_mst = '" & cuentanueva & "' where cuenta_mst = '" & cuentavieja & "'")
                    dbs.Execute("update gps_reg set cuenta_mst = '" & cuentanueva & "' where cuenta_mst = '" & cuentavieja & "'")
                    dbs.Execute("update grupos1 set cuenta_mst = '" & cuentanueva & "' where cuenta_mst = '" & cuentavieja & "'")
                    dbs.Execute("update hist_cuentas set cuenta_mst = '" & cuentanueva & "' where cuenta_mst = '" & cuentavieja & "'")
                    dbs.Execute("update horario set cuenta_mst = '" & cuentanueva & "' where cuenta_mst = '" & cuentavieja & "'")
                    dbs.Execute("update imagenes set cuenta_mst = '" & cuentanueva & "' where cuenta_mst = '" & cuentavieja & "'")
                    dbs.Execute("update panel set cuenta_mst = '" & cuentanueva & "' where cuenta_mst = '" & cuentavieja & "'")
                    dbs.Execute("update particiones set cuenta_mst = '" & cuentanueva & "' where cuenta_mst = '" & cuentavieja & "'")
                    dbs.Execute("update polling set cuenta = '" & cuentanueva & "' where cuenta = '" & cuentavieja & "'")
                    dbs.Execute("update recordatorio set cuenta_mst = '" & cuentanueva & "' where cuenta_mst = '" & cuentavieja & "'")
                    dbs.Execute("update seguimiento set cuenta_mst = '" & cuentanueva & "' where cuenta_mst = '" & cuentavieja & "'")
                    dbs.Execute("update sms_msj_conf set cuenta = '" & cuentanueva & "' where cuenta = '" & cuentavieja & "'")
                    dbs.Execute("update sms_msj_tag_gprs_conf set cuenta = '" & cuentanueva & "' where cuenta = '" & cuentavieja & "'")
                    dbs.Execute("update sms_msj_tipo set cuenta = '" & cuentanueva & "' where cuenta = '" & cuentavieja & "'")
                    dbs.Execute("update temporales set cuenta_mst = '" & cuentanueva & "' where cuenta_mst = '" & cuentavieja & "'")
                    dbs.Execute("update usuarios set cuenta_mst = '" & cuentanueva & "' where cuenta_mst = '" & cuentavieja & "'")
                    dbs.Execute("update web_conf set cuenta_mst = '" & cuentanueva & "' where cuenta_mst = '" & cuentavieja & "'")
                    dbs.Execute("update web_tipo set cuenta_mst = '" & cuentanueva & "' where cuenta_mst = '" & cuentavieja & "'")
                    dbs.Execute("update whats_msj_conf set cuenta = '" & cuentanueva & "' where cuenta = '" & cuentavieja & "'")
                    dbs.Execute("update whats_msj_tag_gprs_conf set cuenta = '" & cuentanueva & "' where cuenta = '" & cuentavieja & "'")
                    dbs.Execute("update whats_msj_tipo set cuenta = '" & cuentanueva & "' where cuenta = '" & cuentavieja & "'")
                    dbs.Execute("update zonas set cuenta_mst = '" & cuentanueva & "' where cuenta_mst = '" & cuentavieja & "'")
                    dbs.Execute("COMMIT")
                    enTransaccion = False

                    If idioma = "English" Then
                        MsgBox("Account is Changed", MsgBoxStyle.Exclamation)
                    Else
                        MsgBox("La Cuenta fue Cambiada", MsgBoxStyle.Exclamation)
                    End If
                Else
                    If idioma = "English" Then
                        MsgBox("Account is Already Assigned", MsgBoxStyle.Exclamation)
                    Else
                        MsgBox("La Cuenta ya está Asignada", MsgBoxStyle.Exclamation)

                    End If
                End If
                ' Reached on both the free and the taken path, so the recordset is closed either
                ' way; after an exception the Catch closes it.
                rsmst1cons.Close()
                rsmst1cons = Nothing
            End If
        Catch ex As Exception
            If enTransaccion Then
                dbs.Execute("ROLLBACK")
            End If
            ' State And 1 tests the adStateOpen bit, so Close is called only on a recordset that
            ' is still open.
            If rsmst1cons IsNot Nothing AndAlso (rsmst1cons.State And 1) <> 0 Then
                rsmst1cons.Close()
            End If
            rsmst1cons = Nothing
            ' Err.Description carries the message of the caught exception.
            MsgBox(Err.Description)
            Err.Clear()
        End Try
    End Sub


    Private Sub TextBox15_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox15.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter in the account box runs the same change routine as clicking Button26; the text
            ' box is passed as sender, which that handler does not read.
            Call Button26_Click((sender), e)
        End If
    End Sub

    Private Sub TextBox15_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox15.KeyPress
        ' Letters, digits and control characters such as Backspace pass through; anything else,
        ' such as spaces or punctuation, is dropped by setting Handled. Char.IsLetterOrDigit also
        ' accepts letters outside ASCII.
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox15_TextChanged(sender As Object, e As EventArgs) Handles TextBox15.TextChanged
        ' Text that reaches the box by other means than typed keys is still passed through
        ' valida_textbox here.
        TextBox15.Text = valida_textbox((TextBox15.Text))
    End Sub

    Private Sub Button27_Click(sender As Object, e As EventArgs) Handles Button27.Click
        Try
            ' Frm_export is used through its default instance; ShowDialog blocks until that form
            ' closes, and any exception while opening it is shown in a message box.
            Frm_export.TopLevel = True
            Frm_export.ShowDialog()

        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub


End Class

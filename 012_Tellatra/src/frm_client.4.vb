' Filters typing in the client form's text boxes, looks up phone numbers for the entry chosen in
' ComboBox1, and opens related dialogs. KeyPress handlers accept or reject each typed character
' per box. TextChanged handlers pass each box's text through valida_textbox and write the result
' back. Choosing an entry in ComboBox1 re-queries rst81 and copies nine phone columns of the
' matching row into Label18–Label26. Several buttons check form fields or pass Label1.Text and
' TextBox1.Text to another form's loader before calling ShowDialog, and messages appear in English
' when idioma is "English" and in Spanish otherwise.
Imports ADODB
Imports System.Data.SqlClient
Imports System.IO.Ports

Partial Public Class frm_client
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Label18 through Label26 display the nine telef_* columns filled in by
    ''' ComboBox1_SelectedIndexChanged, in the order telef_pol1–3, telef_bomb1–3, telef_hosp1–3.
    ''' </summary>
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label

    ''' <summary>
    ''' Accepts digits, control keys such as Backspace, and separators such as space. It also
    ''' accepts punctuation other than the apostrophe and the double quote, and rejects everything
    ''' else, including letters.
    ''' </summary>
    Private Sub TextBox6_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox6.KeyPress
        If Char.IsDigit(e.KeyChar) Then
            'Indica que se aplique la tecla.
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            'Permite aplicar las teclas de borrar.
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            'Sepador por espacios.
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            'Permite apliccar signos de puntuacion "'"
            If e.Handled = Not (e.KeyChar = "'"c) Then
                ' Reached only for an apostrophe. With Handled still False, Not (True) is False
                ' and False = False is True, so the key is dropped. Any other punctuation makes
                ' the test False = True, which is False, so it falls through.
                e.Handled = True
            ElseIf e.Handled = Not (e.KeyChar = """"c) Then
                ' The same comparison trick rejects the double quote.
                e.Handled = True
            Else
                ' Other punctuation such as '.' or '-' gets here and is accepted.
                e.Handled = False
            End If
        Else
            'No aplica la tecla generada.
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Uses the same rules as TextBox6: digits, control keys, separators and punctuation except '
    ''' and ".
    ''' </summary>
    Private Sub TextBox7_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox7.KeyPress
        If Char.IsDigit(e.KeyChar) Then
            'Indica que se aplique la tecla.
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            'Permite aplicar las teclas de borrar.
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            'Sepador por espacios.
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            'Permite apliccar signos de puntuacion "'"
            If e.Handled = Not (e.KeyChar = "'"c) Then
                e.Handled = True
            ElseIf e.Handled = Not (e.KeyChar = """"c) Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            'No aplica la tecla generada.
            e.Handled = True
        End If
    End Sub
    Private Sub CámarasIPToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CámarasIPToolStripMenuItem.Click
        Frm_Cam_IP.ShowDialog()
    End Sub


    ''' <summary>
    ''' Shows the phone numbers stored for the name now in ComboBox1. If no row has that name, the
    ''' labels keep whatever they showed before.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        Try
            ' Requery reloads the rows and puts the cursor back on the first record. Find searches
            ' forward from the cursor, so without this step a row above the previous match would
            ' not be found.
            rst81.Requery()
            ' Single quotes in the name are doubled so the Find criterion stays one quoted string.
            ' For example, O'Neil becomes nombre = 'O''Neil'.
            rst81.Find("nombre = '" & Replace(ComboBox1.Text, "'", "''") & "'",, SearchDirectionEnum.adSearchForward)

            ' A failed Find leaves the recordset at EOF. Reading fields there would throw, so this
            ' branch does nothing.
            If rst81.EOF = True Then
            Else
                ' Each of the nine columns gets the same treatment: a database Null becomes an
                ' empty label, and any other value is shown through ToString.
                If IsDBNull(rst81.Fields("telef_pol1").Value) Then
                    Label18.Text = ""
                Else
                    Label18.Text = rst81.Fields("telef_pol1").Value.ToString
                End If

                If IsDBNull(rst81.Fields("telef_pol2").Value) Then
                    Label19.Text = ""
                Else
                    Label19.Text = rst81.Fields("telef_pol2").Value.ToString
                End If

                If IsDBNull(rst81.Fields("telef_pol3").Value) Then
                    Label20.Text = ""
                Else
                    Label20.Text = rst81.Fields("telef_pol3").Value.ToString
                End If


                If IsDBNull(rst81.Fields("telef_bomb1").Value) Then
                    Label21.Text = ""
                Else
                    Label21.Text = rst81.Fields("telef_bomb1").Value.ToString
                End If

                If IsDBNull(rst81.Fields("telef_bomb2").Value) Then
                    Label22.Text = ""
                Else
                    Label22.Text = rst81.Fields("telef_bomb2").Value.ToString
                End If
                If IsDBNull(rst81.Fields("telef_bomb3").Value) Then
                    Label23.Text = ""
                Else
                    Label23.Text = rst81.Fields("telef_bomb3").Value.ToString
                End If

                If IsDBNull(rst81.Fields("telef_hosp1").Value) Then
                    Label24.Text = ""
                Else
                    Label24.Text = rst81.Fields("telef_hosp1").Value.ToString
                End If

                If IsDBNull(rst81.Fields("telef_hosp2").Value) Then
                    Label25.Text = ""
                Else
                    Label25.Text = rst81.Fields("telef_hosp2").Value.ToString
                End If
                If IsDBNull(rst81.Fields("telef_hosp3").Value) Then
                    Label26.Text = ""
                Else
                    Label26.Text = rst81.Fields("telef_hosp3").Value.ToString
                End If
            End If
        Catch ex As Exception
            ' Any ADO failure, such as a closed recordset or a bad criterion, is reported as a
            ' message box instead of stopping the form.
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub ComboBox1_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectionChangeCommitted

    End Sub

    ''' <summary>
    ''' Limits ComboBox3 to three characters. For example, typing "1234" leaves "123" with the caret
    ''' placed after the third character.
    ''' </summary>
    Private Sub ComboBox3_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox3.TextChanged
        Dim Con As Long
        If Len(ComboBox3.Text) > 3 Then
            Dim Txt3 As String
            Txt3 = Strings.Left(ComboBox3.Text, 3)
            ' Assigning Text raises TextChanged again, but the new length is 3, so the inner call
            ' does nothing and the recursion stops.
            ComboBox3.Text = Txt3
            Con = Len(Txt3)
            ComboBox3.SelectionStart = Con
        End If
    End Sub

    Private Sub ComboBox4_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox4.SelectedIndexChanged
        tabla_call()
    End Sub

    ''' <summary>
    ''' Same filter as TextBox6, except that letters are accepted as well as digits.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            'Indica que se aplique la tecla.
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            'Permite aplicar las teclas de borrar.
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            'Sepador por espacios.
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            'Permite apliccar signos de puntuacion "'"
            If e.Handled = Not (e.KeyChar = "'"c) Then
                e.Handled = True
            ElseIf e.Handled = Not (e.KeyChar = """"c) Then
                e.Handled = True
            Else
                e.Handled = False
            End If

        Else
            'No aplica la tecla generada.
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Pressing F7 in TextBox3 spell-checks the text of TextBox1 (not TextBox3) through Word
    ''' automation and writes the corrected text back to TextBox1.
    ''' </summary>
    Private Sub TextBox3_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox3.KeyDown
        Dim auxida As New Object
        Dim minombre As String
        Dim ubica
        Dim miletra As String
        Try
            If (e.KeyCode = Keys.F7) Then
                Dim word As Object
                Dim txtr As Control
                Dim SeleCount As Object
                Dim MiVar As String
                Dim Salir
                'Create Object.
                word = CreateObject("Word.Application")
                word.WordBasic.FileNew() 'Create new Document
                word.WordBasic.Insert(TextBox1.Text)
                ' Opens Word's spelling dialog on the inserted text and waits for the user to
                ' finish it before the next step.
                word.WordBasic.ToolsSpelling()
                word.WordBasic.EditSelectAll()
                ' The whole document is stored in a document variable so it can be read back as a
                ' plain string.
                word.WordBasic.SetDocumentVar("MyVar", word.WordBasic.Selection) 'Stores the selection in the MyVar variable.
                word.Visible = False 'Make True for testing purposes.
                MiVar = word.WordBasic.GetDocumentVar("MyVar") 'Retrieves the value of the MyVar variable.
                ' Select-all includes the document's final paragraph mark, so the last character
                ' is removed. If the result were empty, Len - 1 would be -1, Left would throw, and
                ' the Catch would handle it.
                minombre = Strings.Left(MiVar, Len(MiVar) - 1)
                TextBox1.Text = minombre
                ' Closing with 0 discards the temporary document without saving. Quit then ends
                ' the Word process that was started above.
                word.Documents.Close(0)
                word.Quit()
                word = Nothing
                TextBox1.Focus()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Same filter as TextBox2: letters, digits, control keys, separators and punctuation except '
    ''' and ".
    ''' </summary>
    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            'Indica que se aplique la tecla.
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            'Permite aplicar las teclas de borrar.
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            'Sepador por espacios.
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            'Permite apliccar signos de puntuacion "'"
            If e.Handled = Not (e.KeyChar = "'"c) Then
                e.Handled = True
            ElseIf e.Handled = Not (e.KeyChar = """"c) Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            'No aplica la tecla generada.
            e.Handled = True
        End If
    End Sub

    Private Sub RecordatoriosToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RecordatoriosToolStripMenuItem.Click
        Frm_Recordatorios.TopLevel = True
        Frm_Recordatorios.ShowDialog()
    End Sub

    Private Sub frm_client_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged

    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' The loader receives Label1.Text and TextBox1.Text before ShowDialog, so the dialog opens
        ' with this client's data. Button7, Button10, Button14 and the Seguimiento menu item
        ' follow the same order.
        frm_sms.cargar_sms(Label1.Text, TextBox1.Text)
        frm_sms.TopLevel = True
        frm_sms.ShowDialog()
    End Sub
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        frm_correos.cargar_correo(Label1.Text, TextBox1.Text)
        frm_correos.TopLevel = True
        frm_correos.ShowDialog()

    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        Frm_grupo.TopLevel = True
        Frm_grupo.ShowDialog()

    End Sub
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        frm_whats.cargar_sms(Label1.Text, TextBox1.Text)
        frm_whats.TopLevel = True
        frm_whats.ShowDialog()
    End Sub


    ''' <summary>
    ''' Each TextChanged handler replaces the text with valida_textbox's result. Whenever the
    ''' returned text differs, the assignment raises TextChanged again, so each handler settles only
    ''' once valida_textbox returns its input unchanged.
    ''' </summary>
    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        TextBox1.Text = valida_textbox(TextBox1.Text)
    End Sub


    Private Sub TextBox10_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox10.TextChanged
        TextBox10.Text = valida_textbox(TextBox10.Text)
    End Sub

    Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged
        TextBox2.Text = valida_textbox(TextBox2.Text)

    End Sub

    Private Sub TextBox3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox3.TextChanged
        TextBox3.Text = valida_textbox(TextBox3.Text)
    End Sub

    Private Sub TextBox4_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox4.TextChanged
        TextBox4.Text = valida_textbox(TextBox4.Text)
    End Sub

    Private Sub TextBox5_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox5.TextChanged
        TextBox5.Text = valida_textbox(TextBox5.Text)
    End Sub

    Private Sub TextBox6_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox6.TextChanged
        TextBox6.Text = valida_textbox(TextBox6.Text)
    End Sub

    Private Sub TextBox7_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox7.TextChanged
        TextBox7.Text = valida_textbox(TextBox7.Text)
    End Sub

    Private Sub TextBox8_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox8.TextChanged
        TextBox8.Text = valida_textbox(TextBox8.Text)
    End Sub

    Private Sub ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click
        Frm_panel.TopLevel = True
        Frm_panel.ShowDialog()
    End Sub

    Private Sub SeguimientoToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SeguimientoToolStripMenuItem.Click
        frm_seguimiento.carga_seguimiento(Label1.Text, TextBox1.Text)
        frm_seguimiento.TopLevel = True
        frm_seguimiento.ShowDialog()
    End Sub

    Private Sub Button11_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button11.Click

        Try

            ' Both partition fields are checked in order, number first and then name. Only the
            ' first empty one is reported.
            If ComboBox3.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter Number of Partition")
                Else
                    MsgBox("Ingrese el número de Partición")
                End If

            Else
                If TextBox4.Text = "" Then
                    If idioma = "English" Then
                        MsgBox("Enter Name of Partition")
                    Else
                        MsgBox("Ingrese el Nombre de Partición")
                    End If

                Else

                    ' CheckForm decides which instance is used. When it returns True, a new
                    ' frm_dat_ev is created and loaded. Otherwise the default frm_dat_ev instance
                    ' is loaded and shown.
                    If CheckForm(frm_dat_ev) = True Then
                        Dim frmform As New frm_dat_ev
                        frmform.historia(Label1.Text, ComboBox3.Text, TextBox1.Text, TextBox4.Text)
                        frmform.ShowDialog()
                    Else
                        frm_dat_ev.historia(Label1.Text, ComboBox3.Text, TextBox1.Text, TextBox4.Text)
                        frm_dat_ev.ShowDialog()
                    End If
                End If

            End If
        Catch ex As Exception
            ' Errors here are cleared without any message, so a failure leaves the user with no
            ' dialog and no notice.
            Err.Clear()
        End Try

    End Sub
    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click
        frm_emergentes.TopLevel = True
        frm_emergentes.ShowDialog()
    End Sub

    ''' <summary>
    ''' Only digits and control keys are accepted. The MaxLength set by RadioButton1 or RadioButton2
    ''' caps the length.
    ''' </summary>
    Private Sub TextBox9_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox9.KeyPress
        If Char.IsDigit(e.KeyChar) Then
            e.Handled = False            'Indicates that the key is executed.
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False            'Allows the delete keys.
        Else
            e.Handled = True                'Otherwise it does not apply the typed key.
        End If
    End Sub

    Private Sub RadioButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.Click
        If RadioButton1.Checked = True Then
            ' RadioButton1 allows 13 characters and RadioButton2 allows 10. Changing MaxLength
            ' only limits further typing. Text already longer than the new limit is not cut.
            TextBox9.MaxLength = 13
        End If
    End Sub

    Private Sub RadioButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.Click
        If RadioButton2.Checked = True Then
            TextBox9.MaxLength = 10
        End If
    End Sub

    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button13.Click
        ' The test interval is treated as missing when the picker's text equals midnight formatted
        ' as a long time. The comparison is on text, so it matches only when the picker shows the
        ' same string that FormatDateTime produces for "00:00:00".
        If CheckBox1.Checked = True And DateTimePicker1.Text = FormatDateTime(Date.Parse("00:00:00"), DateFormat.LongTime) Then
            If idioma = "English" Then
                MsgBox("Enter the Interval Test")
            Else
                MsgBox("Ingrese el Intervalo del Test")
            End If
        Else
            ' The second checkbox may only be on while CheckBox1 is on. Checking it alone is
            ' refused with a message.
            If CheckBox2.Checked = True And CheckBox1.Checked = False Then
                If idioma = "English" Then
                    MsgBox("To Enable Synchro Must Enable Autotest")
                Else
                    MsgBox("Para Habilitar Sincrónico debe habilitar Autotest")
                End If

            Else
                ' The schedule dialog is told which event it is configuring ("autotest" here,
                ' "inactividad" in Button9) before it is shown.
                frm_aplicar_horarios.cargar_evento("autotest")
                frm_aplicar_horarios.TopLevel = True
                frm_aplicar_horarios.ShowDialog()
            End If

        End If
    End Sub

    Private Sub Button9_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        ' Val reads the leading number of ComboBox5's text. For example, "7 días" gives 7 and
        ' opens the dialog, while an empty or non-numeric text gives 0 and shows the message.
        If Val(ComboBox5.Text) > 0 Then
            frm_aplicar_horarios.cargar_evento("inactividad")
            frm_aplicar_horarios.TopLevel = True
            frm_aplicar_horarios.ShowDialog()
        Else
            If idioma = "English" Then
                MsgBox("To Enable Inactivity Control you must Select the Number of Days")
            Else
                MsgBox("Para Habilitar el Control de Inactividad debe Seleccionar el Número de Días")
            End If
        End If
    End Sub

    Private Sub TextBox11_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox11.KeyPress
        If Char.IsDigit(e.KeyChar) Then
            e.Handled = False            'Indicates that the key is executed.
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False            'Allows the delete keys.
        Else
            e.Handled = True                'Otherwise it does not apply the typed key.
        End If
    End Sub

    ''' <summary>
    ''' Accepts the same characters as TextBox2 but turns lowercase letters into uppercase as they
    ''' are typed.
    ''' </summary>
    Private Sub TextBox10_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox10.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
            If Char.IsLower(e.KeyChar) Then
                ' Changing KeyChar replaces the character before it reaches the box. For example,
                ' typing "a" enters "A".
                e.KeyChar = UCase(e.KeyChar)
            End If
        Else
            If Char.IsControl(e.KeyChar) Then
                e.Handled = False
            ElseIf Char.IsSeparator(e.KeyChar) Then
                e.Handled = False
            ElseIf Char.IsPunctuation(e.KeyChar) Then
                ' Uses the same apostrophe and double-quote test as TextBox6: both are dropped and
                ' other punctuation passes.
                If e.Handled = Not (e.KeyChar = "'"c) Then
                    e.Handled = True
                ElseIf e.Handled = Not (e.KeyChar = """"c) Then
                    e.Handled = True
                Else
                    e.Handled = False
                End If
            Else
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub Button14_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button14.Click
        Try
            Frm_App_Ext_Tipo.cargar_app_ext(Label1.Text, TextBox1.Text)
            Frm_App_Ext_Tipo.TopLevel = True
            Frm_App_Ext_Tipo.ShowDialog()
        Catch ex As Exception
            ' Err.Clear runs before the message box shows ex.Message. The exception object still
            ' holds the message after Err.Clear.
            Err.Clear()
            MsgBox(ex.Message)
        End Try

    End Sub
End Class

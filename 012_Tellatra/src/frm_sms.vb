''' <summary>
''' Manages the SMS numbers linked to one account. Each number is a row in sms_msj_conf, with a port
''' value from 1 to 7 picked by the seven radio buttons and an optional reference. Each number can
''' also be linked to any names from the tipos table through rows in sms_msj_tipo. cargar_sms must
''' run first, because it stores the account in Label1, and every later query reads the account back
''' from that label. Selecting a number restores its radio button and rebuilds ListView2 with every
''' type, checking the linked ones. Checking or unchecking a type then writes or removes the link
''' row, and val_check keeps the checks made by code from reaching the database.
''' </summary>
Public Class frm_sms
    Dim lengua As New lenguaje
    ''' <summary>
    ''' Set to 1 just before code checks an item in ListView2, so the ItemCheck handler skips its
    ''' database write. The handler sets it back to 0 after every event it receives.
    ''' </summary>
    Dim val_check As Integer = 0
    ''' <summary>
    ''' These recordset fields are recreated before each query and only released when the form
    ''' closes.
    ''' </summary>
    Dim rst_sms As New ADODB.Recordset
    Dim rst_tipos As New ADODB.Recordset
    Dim rst_tipos_sms As New ADODB.Recordset


    ''' <summary>
    ''' Entry point used to open the form for an account. ListView2 stays empty until a number is
    ''' selected in ListView1.
    ''' </summary>
    Friend Sub cargar_sms(ByVal cuenta As String, ByVal nom_cuenta As String)
        Label1.Text = cuenta
        Label2.Text = nom_cuenta

        ListView1.Items.Clear()
        ListView2.Items.Clear()

        Call actualiza_lv1(cuenta)
    End Sub

    ''' <summary>
    ''' Doubles every single quote so a value can sit inside a quoted SQL literal, e.g. O'Brien
    ''' becomes O''Brien.
    ''' </summary>
    Private Function sql_txt(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Fills ListView1 with one row per number of the account. Item text holds the id, column 1
    ''' holds num_sms, and column 2 is added only when referencia is non-null and non-empty.
    ''' Button1's duplicate test and Button2's delete both depend on this column layout.
    ''' </summary>
    Private Sub actualiza_lv1(ByVal cuenta As String)
        rst_sms = New ADODB.Recordset
        Dim itmes As ListViewItem
        ListView1.Items.Clear()

        rst_sms.Open("select * from sms_msj_conf where cuenta = '" & sql_txt(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Do While rst_sms.EOF = False
            itmes = ListView1.Items.Add(rst_sms.Fields("id").Value.ToString)
            itmes.SubItems.Add(1).Text = rst_sms.Fields("num_sms").Value.ToString
            If Not IsDBNull(rst_sms.Fields("referencia").Value) Then
                If rst_sms.Fields("referencia").Value.ToString <> "" Then
                    itmes.SubItems.Add(2).Text = rst_sms.Fields("referencia").Value.ToString
                End If
            End If
            itmes = Nothing
            rst_sms.MoveNext()
        Loop
        rst_sms.Close()
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order: empty number, then no provider chosen, then duplicate number.
    ''' Only after all three pass is a row inserted and the list reloaded.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try

            If TextBox1.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter the Phone Number for Messaging", MsgBoxStyle.Critical, "Error")
                    Exit Sub
                Else
                    MsgBox("Ingrese el Número de Teléfono para Envío de Mensajes", MsgBoxStyle.Critical, "Error")
                    Exit Sub
                End If

            End If

            If RadioButton1.Checked = False And RadioButton2.Checked = False And RadioButton3.Checked = False And RadioButton4.Checked = False And RadioButton5.Checked = False And RadioButton6.Checked = False And RadioButton7.Checked = False Then
                If idioma = "English" Then
                    MsgBox("Choose Telephony Provider to be Used", MsgBoxStyle.Exclamation, "Error")
                    Exit Sub
                Else
                    MsgBox("Elija el Proveedor de Telefonía que va a usar", MsgBoxStyle.Exclamation, "Error")
                    Exit Sub
                End If
            End If

            ' Compares the exact text with column 1 of each row. The duplicate is still allowed
            ' when RadioButton5 or RadioButton6 is checked. For example, if 5551234 is stored with
            ' port 1, adding it again with RadioButton2 is refused, but with RadioButton6 a second
            ' row is inserted.
            If ListView1.Items.Count > 0 Then
                For i = 0 To ListView1.Items.Count - 1
                    If TextBox1.Text = ListView1.Items(i).SubItems(1).Text Then
                        If RadioButton6.Checked = False And RadioButton5.Checked = False Then
                            If idioma = "English" Then
                                MsgBox("Number already is Entered", MsgBoxStyle.Critical, "Error")
                                Exit Sub
                            Else
                                MsgBox("El Número Ya esta Ingresado", MsgBoxStyle.Critical, "Error")
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            End If

            ' The index of the checked radio button becomes puerto, stored as the quoted text '1'
            ' to '7'. The id is not supplied here, so the reload below reads the one the database
            ' assigned.
            If RadioButton1.Checked = True Then
                dbs.Execute("Insert into sms_msj_conf(cuenta,num_sms,puerto,referencia)values('" & sql_txt(Label1.Text) & "','" & sql_txt(TextBox1.Text) & "','1','" & sql_txt(TextBox2.Text) & "')")
            ElseIf RadioButton2.Checked = True Then
                dbs.Execute("Insert into sms_msj_conf(cuenta,num_sms,puerto,referencia)values('" & sql_txt(Label1.Text) & "','" & sql_txt(TextBox1.Text) & "','2','" & sql_txt(TextBox2.Text) & "')")
            ElseIf RadioButton3.Checked = True Then
                dbs.Execute("Insert into sms_msj_conf(cuenta,num_sms,puerto,referencia)values('" & sql_txt(Label1.Text) & "','" & sql_txt(TextBox1.Text) & "','3','" & sql_txt(TextBox2.Text) & "')")
            ElseIf RadioButton4.Checked = True Then
                dbs.Execute("Insert into sms_msj_conf(cuenta,num_sms,puerto,referencia)values('" & sql_txt(Label1.Text) & "','" & sql_txt(TextBox1.Text) & "','4','" & sql_txt(TextBox2.Text) & "')")
            ElseIf RadioButton5.Checked = True Then
                dbs.Execute("Insert into sms_msj_conf(cuenta,num_sms,puerto,referencia)values('" & sql_txt(Label1.Text) & "','" & sql_txt(TextBox1.Text) & "','5','" & sql_txt(TextBox2.Text) & "')")
            ElseIf RadioButton6.Checked = True Then
                dbs.Execute("Insert into sms_msj_conf(cuenta,num_sms,puerto,referencia)values('" & sql_txt(Label1.Text) & "','" & sql_txt(TextBox1.Text) & "','6','" & sql_txt(TextBox2.Text) & "')")
            ElseIf RadioButton7.Checked = True Then
                dbs.Execute("Insert into sms_msj_conf(cuenta,num_sms,puerto,referencia)values('" & sql_txt(Label1.Text) & "','" & sql_txt(TextBox1.Text) & "','7','" & sql_txt(TextBox2.Text) & "')")

            End If

            ' Inputs are cleared only after a successful insert; if Execute throws, the Catch
            ' leaves the typed values in place.
            TextBox1.Text = ""
            TextBox2.Text = ""
            RadioButton1.Checked = False
            RadioButton2.Checked = False
            RadioButton3.Checked = False
            RadioButton4.Checked = False
            RadioButton5.Checked = False
            RadioButton6.Checked = False
            RadioButton7.Checked = False
            Call actualiza_lv1(Label1.Text)

        Catch ex As Exception
            ' Any database error is shown as a message box and the form stays open.
            MsgBox(ex.Message)
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the focused number and then all of its type links. The number row is matched by id,
    ''' account and number together, while the link rows are matched by account and id_sms given as
    ''' text. ListView2 is cleared because the number whose types it showed no longer exists.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If ListView1.Items.Count > 0 Then
            If ListView1.SelectedItems.Count > 0 Then
                dbs.Execute("delete from sms_msj_conf where id = " & ListView1.FocusedItem.Text & " and cuenta = '" & sql_txt(Label1.Text) & "' and num_sms = '" & sql_txt(ListView1.FocusedItem.SubItems(1).Text) & "'")
                dbs.Execute("delete from sms_msj_tipo where cuenta = '" & sql_txt(Label1.Text) & "' and id_sms = '" & sql_txt(ListView1.FocusedItem.Text) & "'")
                Call actualiza_lv1(Label1.Text)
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
                MsgBox("There are no Numbers to Eliminate", MsgBoxStyle.Critical, "Error")
            Else
                MsgBox("No Existen Números para Eliminar", MsgBoxStyle.Critical, "Error")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Filters typed keys for the phone number. Digits, control keys such as backspace, and
    ''' separators pass, as does any punctuation except the single and double quote. Letters and
    ''' other keys are blocked.
    ''' </summary>
    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        If Char.IsDigit(e.KeyChar) Then
            ' El carácter pulsado es un número, se procesa normalmente.
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            ' El carácter pulsado es cualquier otra tecla (borrar, retroceso...),
            ' se procesa normalmente.
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            ' El carácter pulsado es un espacio en blanco,
            ' se procesa normalmente.
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            ' Permitimos signos de puntuación.
            If e.Handled = (e.KeyChar <> "'"c) Then
                ' Reached only for a single quote: e.Handled is still False on entry, so the test
                ' reads False = False.
                e.Handled = True
            ElseIf e.Handled = (e.KeyChar <> """"c) Then
                ' Same test for the double quote; any other punctuation, such as '-' or '(', falls
                ' through to the Else and is accepted.
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            ' El resto de teclas pulsadas se desactivan.
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Same filter as TextBox1_KeyPress, except that letters are also accepted for the reference.
    ''' </summary>
    Private Sub TextBox2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox2.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            ' El carácter pulsado es cualquier otra tecla (borrar, retroceso...),
            ' se procesa normalmente.
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            ' El carácter pulsado es un espacio en blanco,
            ' se procesa normalmente.
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            ' Permitimos signos de puntuación.
            If e.Handled = (e.KeyChar <> "'"c) Then
                e.Handled = True
            ElseIf e.Handled = (e.KeyChar <> """"c) Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            ' El resto de teclas pulsadas se desactivan.
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' ItemCheck fires before the state changes, so Checked still holds the old value. False means
    ''' the item is being checked and a link row is added; True means it is being unchecked and the
    ''' link row is deleted. Nothing is written unless val_check is 0 and a number is selected.
    ''' </summary>
    Private Sub ListView2_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles ListView2.ItemCheck
        Try
            If val_check = 0 Then
                If ListView1.Items.Count > 0 Then
                    If ListView1.SelectedItems.Count > 0 Then
                        If ListView2.Items.Count > 0 Then
                            If ListView2.Items.Item(e.Index).Checked = False Then

                                rst_tipos_sms = New ADODB.Recordset
                                ' The insert runs only when no identical link row exists, so
                                ' checking the same type twice leaves a single row.
                                rst_tipos_sms.Open("select * from sms_msj_tipo where id_sms = '" & sql_txt(ListView1.FocusedItem.Text) & "' and cuenta = '" & sql_txt(Label1.Text) & "' and tipo = '" & sql_txt(ListView2.Items.Item(e.Index).Text) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                                If rst_tipos_sms.EOF Then
                                    dbs.Execute("insert into sms_msj_tipo(cuenta,id_sms,tipo) values ('" & sql_txt(Label1.Text) & "','" & sql_txt(ListView1.FocusedItem.Text) & "','" & sql_txt(ListView2.Items.Item(e.Index).Text) & "')")
                                End If
                                rst_tipos_sms.Close()
                            ElseIf ListView2.Items.Item(e.Index).Checked = True Then
                                dbs.Execute("delete from sms_msj_tipo where id_sms = '" & sql_txt(ListView1.FocusedItem.Text) & "' and cuenta = '" & sql_txt(Label1.Text) & "' and tipo = '" & sql_txt(ListView2.Items.Item(e.Index).Text) & "'")
                            End If
                        End If
                    End If
                End If
            End If
            ' The flag is cleared after every event, so each assignment of 1 suppresses exactly
            ' one check.
            val_check = 0
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub ListView2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView2.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Loads puerto for the focused id and checks the matching radio button. A value outside 1 to 7
    ''' leaves the radio buttons as they were. The type list is then rebuilt for this number.
    ''' </summary>
    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged
        If ListView1.Items.Count > 0 Then
            If ListView1.SelectedItems.Count > 0 Then
                Dim rst_pto As New ADODB.Recordset
                rst_pto.Open("select * from sms_msj_conf where id = " & ListView1.FocusedItem.Text, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If rst_pto.EOF = False Then
                    ' The comparison is late-bound on the field value, so a stored text '3' and a
                    ' number 3 both select RadioButton3.
                    If rst_pto.Fields("puerto").Value = 1 Then
                        RadioButton1.Checked = True
                    ElseIf rst_pto.Fields("puerto").Value = 2 Then
                        RadioButton2.Checked = True
                    ElseIf rst_pto.Fields("puerto").Value = 3 Then
                        RadioButton3.Checked = True
                    ElseIf rst_pto.Fields("puerto").Value = 4 Then
                        RadioButton4.Checked = True
                    ElseIf rst_pto.Fields("puerto").Value = 5 Then
                        RadioButton5.Checked = True
                    ElseIf rst_pto.Fields("puerto").Value = 6 Then
                        RadioButton6.Checked = True
                    ElseIf rst_pto.Fields("puerto").Value = 7 Then
                        RadioButton7.Checked = True
                    End If
                End If
                rst_pto.Close()
                rst_pto = Nothing
                Call actualiza_lv2(Label1.Text, ListView1.FocusedItem.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lists every type by name in ascending order and checks those with a matching sms_msj_tipo
    ''' row. The link query is filtered by the focused item of ListView1 and by Label1. Each type
    ''' scans all link rows, so the work grows with types times links.
    ''' </summary>
    Private Sub actualiza_lv2(ByVal cuenta As String, ByVal id_sms As Long)
        Try
            rst_tipos_sms = New ADODB.Recordset


            rst_tipos_sms.Open("select * from sms_msj_tipo where id_sms = '" & sql_txt(ListView1.FocusedItem.Text) & "' and cuenta = '" & sql_txt(Label1.Text) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            ListView2.Items.Clear()

            rst_tipos = New ADODB.Recordset
            rst_tipos.Open("select * from tipos order by nombre asc", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Do While rst_tipos.EOF = False
                ListView2.Items.Add(rst_tipos.Fields("nombre").Value.ToString)
                ' Requery rewinds the link recordset to its first row. Without it, only the first
                ' type would be compared, because the inner loop leaves the cursor at EOF.
                rst_tipos_sms.Requery()
                Do While rst_tipos_sms.EOF = False
                    If rst_tipos_sms.Fields("tipo").Value.ToString = rst_tipos.Fields("nombre").Value.ToString Then
                        ' The flag must be set before Checked is assigned, because the assignment
                        ' raises ItemCheck at once and that handler would otherwise insert a row.
                        val_check = 1
                        ListView2.Items.Item(ListView2.Items.Count - 1).Checked = True

                    End If
                    rst_tipos_sms.MoveNext()
                Loop
                rst_tipos.MoveNext()
            Loop
            rst_tipos.Close()
            rst_tipos_sms.Close()
            ' Leaves the flag at 0 even if no check event consumed it, so the user's next check is
            ' written to the database.
            val_check = 0

        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try

    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Drops the recordset references held in the form fields.
    ''' </summary>
    Private Sub frm_sms_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        rst_sms = Nothing
        rst_tipos = Nothing
        rst_tipos_sms = Nothing
    End Sub

    Private Sub frm_sms_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    ''' <summary>
    ''' Applies the form texts through lengua, then clears all seven radio buttons so no provider is
    ''' preselected. Button1 therefore needs an explicit choice before it inserts.
    ''' </summary>
    Private Sub frm_sms_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Call lengua.lgj_frm_sms()

        RadioButton1.Checked = False
        RadioButton2.Checked = False
        RadioButton3.Checked = False
        RadioButton4.Checked = False
        RadioButton5.Checked = False
        RadioButton6.Checked = False
        RadioButton7.Checked = False
    End Sub

    ''' <summary>
    ''' Runs the whole text through valida_textbox, which also covers pasted text that the KeyPress
    ''' filter never sees.
    ''' </summary>
    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        TextBox1.Text = valida_textbox(TextBox1.Text)
    End Sub

    ''' <summary>
    ''' Same treatment for the reference text box.
    ''' </summary>
    Private Sub TextBox2_TextChanged(sender As Object, e As EventArgs) Handles TextBox2.TextChanged
        TextBox2.Text = valida_textbox(TextBox2.Text)
    End Sub
End Class

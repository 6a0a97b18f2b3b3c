''' <summary>
''' Manages the phone numbers configured for one group and, for each number, which message types it
''' receives, keeping both in whats_msj_group_conf and whats_msj_group_tipo through the shared dbs
''' connection. cargar_sms stores the group key in Label1, and every later query, insert and delete
''' filters by that label, so it must run before the buttons or lists are used. ListView1 lists the
''' numbers; selecting one restores its service radio buttons and fills ListView2 with every name
''' from tipos, checked where a matching tipo row exists. Checking or unchecking in ListView2 writes
''' straight to the database, while val_check keeps the programmatic fill from writing. Messages use
''' English or Spanish text depending on idioma.
''' </summary>
Public Class frm_whats_group
    Dim lengua As New lenguaje
    ''' <summary>
    ''' Set to 1 by actualiza_lv2 just before it checks an item, so ListView2_ItemCheck skips the
    ''' database write for that change; both methods reset it to 0 afterwards.
    ''' </summary>
    Dim val_check As Integer = 0
    ''' <summary>
    ''' Each of these recordsets is replaced with a new one before it is opened, and all three are
    ''' released in FormClosed.
    ''' </summary>
    Dim rst_sms As New ADODB.Recordset
    Dim rst_tipos As New ADODB.Recordset
    Dim rst_tipos_whats As New ADODB.Recordset
    ''' <summary>
    ''' Clears both lists so nothing from a previously loaded group remains before the new group's
    ''' numbers are read.
    ''' </summary>
    Friend Sub cargar_sms(ByVal grupo As String, ByVal nom_grupo As String)
        Me.Label1.Text = grupo
        Me.Label2.Text = nom_grupo
        Me.ListView1.Items.Clear()
        Me.ListView2.Items.Clear()
        Call actualiza_lv1(grupo)
    End Sub
    ''' <summary>
    ''' Doubles every single quote so the value stays inside one quoted SQL literal; for example,
    ''' O'Neil becomes O''Neil.
    ''' </summary>
    Private Function sql_texto(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function
    ''' <summary>
    ''' Reloads ListView1 from scratch: each row's id becomes the item text, num_sms goes in column
    ''' 1 and referencia in column 2.
    ''' </summary>
    Private Sub actualiza_lv1(ByVal grupo As String)
        rst_sms = New ADODB.Recordset
        Me.ListView1.Items.Clear()

        ' This recordset is only read.
        rst_sms.Open("select * from whats_msj_group_conf where grupo = '" & sql_texto(grupo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
        Do While Not rst_sms.EOF
            With Me.ListView1.Items.Add(rst_sms.Fields("id").Value.ToString)
                .SubItems.Add(1).Text = rst_sms.Fields("num_sms").Value.ToString
                ' A reference is added only when it is neither NULL nor empty, so such rows have
                ' no column 2.
                If Not IsDBNull(rst_sms.Fields("referencia").Value) Then
                    If rst_sms.Fields("referencia").Value.ToString <> "" Then
                        .SubItems.Add(2).Text = rst_sms.Fields("referencia").Value.ToString
                    End If

                End If
            End With

            rst_sms.MoveNext()
        Loop
        rst_sms.Close()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            ' Checks run in order: number first, then service; only when both pass does the
            ' duplicate check run.
            If TextBox1.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter the Phone Number for Messaging", MsgBoxStyle.Critical, "Error")
                Else
                    MsgBox("Ingrese el Número de Teléfono para Envío de Mensajes", MsgBoxStyle.Critical, "Error")
                End If
            ElseIf Me.RadioButton1.Checked = False And Me.RadioButton2.Checked = False Then
                If idioma = "English" Then
                    MsgBox("Select Service for Messaging", MsgBoxStyle.Critical, "Error")
                Else
                    MsgBox("Elija el Servicio para Envío de Mensajes", MsgBoxStyle.Critical, "Error")
                End If
            Else
                Dim j As Integer
                If Me.ListView1.Items.Count > 0 Then
                    ' Compares the typed text exactly with each listed num_sms, so "555 1234" and
                    ' "5551234" count as different numbers.
                    For j = 0 To Me.ListView1.Items.Count - 1
                        If TextBox1.Text = Me.ListView1.Items(j).SubItems(1).Text Then
                            If idioma = "English" Then
                                MsgBox("Number already is Entered", MsgBoxStyle.Critical, "Error")
                            Else
                                MsgBox("El Número Ya esta Ingresado", MsgBoxStyle.Critical, "Error")
                            End If
                            Exit Sub
                        End If

                    Next

                End If
                ' The two service choices are stored as the text "True" or "False" from
                ' Boolean.ToString, which ListView1_SelectedIndexChanged turns back into radio
                ' button states.
                dbs.Execute("Insert into whats_msj_group_conf(grupo,num_sms,referencia,send_telegram,send_whatsapp)values('" & sql_texto(Me.Label1.Text) & "','" & sql_texto(TextBox1.Text) & "','" & sql_texto(TextBox2.Text) & "','" & RadioButton1.Checked.ToString & "','" & RadioButton2.Checked.ToString & "')")

                TextBox1.Text = ""
                TextBox2.Text = ""
                RadioButton1.Checked = False
                RadioButton2.Checked = False

                ' Reloading picks up the new row together with the id the database gave it.
                Call actualiza_lv1(Me.Label1.Text)
            End If
        Catch ex As Exception
            ' The error is shown to the user and the form stays open with its inputs unchanged.
            MsgBox(ex.Message)
            Err.Clear()
        End Try

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If Me.ListView1.Items.Count > 0 Then
            If Me.ListView1.SelectedItems.Count > 0 Then
                ' The row is found through FocusedItem; id is compared as an unquoted number,
                ' while group and number are quoted text.
                dbs.Execute("delete from whats_msj_group_conf where id = " & Me.ListView1.FocusedItem.Text & " and grupo = '" & sql_texto(Me.Label1.Text) & "' and num_sms = '" & sql_texto(Me.ListView1.FocusedItem.SubItems(1).Text) & "'")
                ' Also removes the number's type assignments, which whats_msj_group_tipo keys by
                ' group and id_sms.
                dbs.Execute("delete from whats_msj_group_tipo where grupo = '" & sql_texto(Me.Label1.Text) & "' and id_sms = '" & sql_texto(Me.ListView1.FocusedItem.Text) & "'")
                Call actualiza_lv1(Me.Label1.Text)

                ' After the reload no number is selected, so the type list of the deleted number
                ' is cleared.
                Me.ListView2.Items.Clear()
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
    ''' Digits, control keys such as Backspace, and separators such as space are let through;
    ''' letters and any other non-punctuation key are blocked.
    ''' </summary>
    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        If Char.IsDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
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
    End Sub

    ''' <summary>
    ''' Same filter as TextBox1, except that letters are also allowed in the reference.
    ''' </summary>
    Private Sub TextBox2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox2.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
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
    End Sub

    ''' <summary>
    ''' ItemCheck is raised before the Checked value changes, so Checked still holds the old state:
    ''' False means the user is checking the type, True means unchecking it.
    ''' </summary>
    Private Sub ListView2_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles ListView2.ItemCheck
        Try
            If val_check = 0 Then
                If Me.ListView1.Items.Count > 0 Then
                    If Me.ListView1.SelectedItems.Count > 0 Then
                        If Me.ListView2.Items.Count > 0 Then
                            If Me.ListView2.Items(e.Index).Checked = False Then

                                rst_tipos_whats = New ADODB.Recordset
                                rst_tipos_whats.Open("select * from whats_msj_group_tipo where id_sms = '" & sql_texto(Me.ListView1.FocusedItem.Text) & "' and grupo = '" & sql_texto(Me.Label1.Text) & "' and tipo = '" & sql_texto(Me.ListView2.Items(e.Index).Text) & "'",
                                                     dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                ' Inserts only when no row exists yet for this group, number id
                                ' and type, so repeated checks add no duplicate rows.
                                If rst_tipos_whats.EOF Then
                                    dbs.Execute("insert into whats_msj_group_tipo(grupo,id_sms,tipo) values ('" & sql_texto(Me.Label1.Text) & "','" & sql_texto(Me.ListView1.FocusedItem.Text) & "','" & sql_texto(Me.ListView2.Items(e.Index).Text) & "')")
                                End If
                                rst_tipos_whats.Close()
                            ElseIf Me.ListView2.Items(e.Index).Checked = True Then
                                ' Unchecking removes every row for this group, number id and type.
                                dbs.Execute("delete from whats_msj_group_tipo where id_sms = '" & sql_texto(Me.ListView1.FocusedItem.Text) & "' and grupo = '" & sql_texto(Me.Label1.Text) & "' and tipo = '" & sql_texto(Me.ListView2.Items(e.Index).Text) & "'")

                            End If

                        End If
                    End If

                End If
            End If

            val_check = 0
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try

    End Sub

    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged
        Try
            Dim tb_sms As New ADODB.Recordset

            ' Reads the stored service flags of the focused number to restore the radio buttons.
            tb_sms.Open("select * from whats_msj_group_conf where id = '" & sql_texto(ListView1.FocusedItem.Text) & "' and grupo = '" & sql_texto(Me.Label1.Text) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If tb_sms.EOF = False Then
                If Not IsDBNull(tb_sms.Fields("send_telegram").Value) Then
                    If tb_sms.Fields("send_telegram").Value.ToString <> "" Then
                        ' The stored text "True" or "False" is converted to a Boolean when
                        ' assigned.
                        RadioButton1.Checked = tb_sms.Fields("send_telegram").Value.ToString
                    End If

                End If
                If Not IsDBNull(tb_sms.Fields("send_whatsapp").Value) Then
                    If tb_sms.Fields("send_whatsapp").Value.ToString <> "" Then
                        RadioButton2.Checked = tb_sms.Fields("send_whatsapp").Value.ToString
                    End If

                End If
            End If
            tb_sms.Close()
            tb_sms = Nothing
            If Me.ListView1.Items.Count > 0 Then
                If Me.ListView1.SelectedItems.Count > 0 Then
                    actualiza_lv2(Me.Label1.Text, Me.ListView1.FocusedItem.Text)
                End If
            End If
        Catch ex As Exception
            ' Any error here is cleared without a message, leaving the radio buttons and ListView2
            ' as they were.
            Err.Clear()
        End Try

    End Sub
    ''' <summary>
    ''' Builds ListView2 with one item per tipos row in name order, checking each name that has a
    ''' whats_msj_group_tipo row for the focused number and the group in Label1.
    ''' </summary>
    Private Sub actualiza_lv2(ByVal cuenta As String, ByVal id_sms As Long)
        Try
            rst_tipos_whats = New ADODB.Recordset
            rst_tipos_whats.Open("select * from whats_msj_group_tipo where id_sms = '" & sql_texto(Me.ListView1.FocusedItem.Text) & "' and grupo = '" & sql_texto(Me.Label1.Text) & "'",
                                 dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Me.ListView2.Items.Clear()
            rst_tipos = New ADODB.Recordset
            rst_tipos.Open("select * from tipos order by nombre asc", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While rst_tipos.EOF = False
                Me.ListView2.Items.Add(rst_tipos.Fields("nombre").Value.ToString)
                ' The inner loop leaves this recordset at EOF, so Requery brings it back to the
                ' first row before each type name is compared.
                rst_tipos_whats.Requery()
                Do While rst_tipos_whats.EOF = False
                    If rst_tipos_whats.Fields("tipo").Value.ToString = rst_tipos.Fields("nombre").Value.ToString Then
                        ' Raised before every programmatic check, because ItemCheck resets the
                        ' flag to 0 after each event.
                        val_check = 1
                        Me.ListView2.Items(Me.ListView2.Items.Count - 1).Checked = True
                    End If
                    rst_tipos_whats.MoveNext()
                Loop
                rst_tipos.MoveNext()
            Loop
            rst_tipos.Close()
            rst_tipos_whats.Close()
            ' Reset so that later user clicks in ListView2 are written to the database.
            val_check = 0
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try

    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Close()
    End Sub

    Private Sub frm_sms_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Drops the form's references to its recordsets when it closes.
        rst_sms = Nothing
        rst_tipos = Nothing
        rst_tipos_whats = Nothing
    End Sub

    Private Sub frm_sms_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    Private Sub frm_sms_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Runs lengua.lgj_frm_whats_group when the form loads.
        Call lengua.lgj_frm_whats_group
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        ' The value returned by valida_textbox replaces the box text on every change.
        TextBox1.Text = valida_textbox(TextBox1.Text)
    End Sub

    Private Sub TextBox2_TextChanged(sender As Object, e As EventArgs) Handles TextBox2.TextChanged
        TextBox2.Text = valida_textbox(TextBox2.Text)
    End Sub
End Class

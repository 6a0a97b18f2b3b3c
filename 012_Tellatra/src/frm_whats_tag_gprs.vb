''' <summary>
''' Maintains, for one GPRS tag, the phone numbers that receive messages and the types each number
''' is linked to, reading and writing them through parameterized ADO commands on the shared dbs
''' connection. cargar_sms must run first, because it stores the tag in Label1, which every later
''' query reads, and fills ListView1 through actualiza_lv1. Selecting a number loads its
''' send_telegram and send_whatsapp flags into the radio buttons and rebuilds ListView2 from every
''' row of tipos, checked where a link row exists. Checking or unchecking a type writes or removes
''' its link at once, while the two buttons add or delete numbers and reload ListView1.
''' </summary>
Public Class frm_whats_tag_gprs
    Dim lengua As New lenguaje
    ''' <summary>
    ''' Set to 1 by actualiza_lv2 just before it checks an item in code, so ListView2_ItemCheck
    ''' skips the database write for that check and then resets the flag to 0.
    ''' </summary>
    Dim val_check As Integer = 0

    Dim rst_sms As ADODB.Recordset = New ADODB.Recordset
    Dim rst_tipos As ADODB.Recordset = New ADODB.Recordset
    Dim rst_tipos_whats As ADODB.Recordset = New ADODB.Recordset
    ''' <summary>
    ''' Label2 only shows the name; the tag in Label1 is the key that the insert, delete and link
    ''' queries later read back.
    ''' </summary>
    Friend Sub cargar_sms(tag_gprs As String, nom_tag_gprs As String)
        Label1.Text = tag_gprs
        Label2.Text = nom_tag_gprs
        ListView1.Items.Clear()
        ListView2.Items.Clear()
        actualiza_lv1(tag_gprs)
    End Sub

    ''' <summary>
    ''' Binds each value, in order, to the next ? placeholder as a Unicode input parameter. The size
    ''' is at least 1, so an empty string gets size 1 and "5512345678" gets size 10. Callers either
    ''' Execute the command or open it into a recordset.
    ''' </summary>
    Private Function consulta(sql As String, ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(Len(valor), 1), valor))
        Next
        Return cmd
    End Function

    Private Sub actualiza_lv1(tag_gprs As String)

        Dim lst As ListViewItem
        rst_sms = New ADODB.Recordset
        ListView1.Items.Clear()
        ' Rows are only read here.
        rst_sms.Open(consulta("select * from whats_msj_tag_gprs_conf where  tag = ?", tag_gprs), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
        While Not rst_sms.EOF
            lst = ListView1.Items.Add(rst_sms.Fields("id").Value.ToString)
            ' The Add call creates subitem 1 and the next assignment overwrites its text with
            ' num_sms; referencia becomes subitem 2 only when it is neither null nor empty, so
            ' some rows have just two columns.
            lst.SubItems.Add(1).Text = rst_sms.Fields("num_sms").Value.ToString
            If Not IsDBNull(rst_sms.Fields("referencia").Value) Then
                If Not rst_sms.Fields("referencia").Value.ToString = "" Then
                    lst.SubItems.Add(2).Text = rst_sms.Fields("referencia").Value.ToString
                End If
            End If
            lst = Nothing
            rst_sms.MoveNext()
        End While
        rst_sms.Close()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            If TextBox1.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter the Phone Number for Messaging", MsgBoxStyle.Critical, "Error")
                Else
                    MsgBox("Ingrese el Número de Teléfono para Envío de Mensajes", MsgBoxStyle.Critical, "Error")
                End If
                Exit Sub
            End If
            If Not RadioButton1.Checked And Not RadioButton2.Checked Then
                If idioma = "English" Then
                    MsgBox("Select Service for Messaging", MsgBoxStyle.Critical, "Error")
                Else
                    MsgBox("Elija el Servicio para Envío de Mensajes", MsgBoxStyle.Critical, "Error")
                End If
                Exit Sub
            End If

            Dim i As Integer
            ' This is an exact string comparison against column 1 of each listed row, so "555
            ' 1234" and "5551234" count as different numbers.
            If ListView1.Items.Count > 0 Then
                For i = 0 To ListView1.Items.Count - 1 Step 1
                    If TextBox1.Text = ListView1.Items(i).SubItems(1).Text Then
                        If idioma = "English" Then
                            MsgBox("Number already is Entered", MsgBoxStyle.Critical, "Error")
                        Else
                            MsgBox("El Número Ya esta Ingresado", MsgBoxStyle.Critical, "Error")
                        End If
                        Exit Sub
                    End If
                Next i
            End If

            ' Label1.Text is passed twice because the tag fills both the tag column and the
            ' subquery that looks up cuenta from tag_gprs. The radio states are stored as the
            ' strings "True" and "False", which ListView1_SelectedIndexChanged turns back into
            ' Booleans with CBool.
            consulta("Insert into whats_msj_tag_gprs_conf(tag,cuenta,num_sms,referencia,send_telegram,send_whatsapp)values(?,(select cuenta_mst from tag_gprs where tag = ?),?,?,?,?)", Label1.Text, Label1.Text, TextBox1.Text, TextBox2.Text, RadioButton1.Checked.ToString, RadioButton2.Checked.ToString).Execute()
            TextBox1.Text = ""
            TextBox2.Text = ""
            RadioButton1.Checked = False
            RadioButton2.Checked = False
            ' Reloading ListView1 clears the selection, so ListView2 keeps the types of whatever
            ' number was selected before the add.
            actualiza_lv1(Label1.Text)
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If ListView1.Items.Count > 0 Then
            If ListView1.SelectedItems.Count > 0 Then
                ' Both deletes and the guard work from FocusedItem. The second delete removes the
                ' number's type links, and ListView2 is cleared afterwards because the checks it
                ' shows belonged to that number.
                consulta("delete from whats_msj_tag_gprs_conf where   id = ? and tag = ? and num_sms = ?", ListView1.FocusedItem.Text, Label1.Text, ListView1.FocusedItem.SubItems(1).Text).Execute()
                consulta("delete from whats_msj_tag_gprs_tipo where tag = ? and id_sms = ?", Label1.Text, ListView1.FocusedItem.Text).Execute()
                actualiza_lv1(Label1.Text)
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

    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        ' Digits, control keys such as Backspace, and separators such as space are accepted;
        ' letters and symbols fall through to the final Else and are blocked.
        If Char.IsDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            ' These lines compare rather than assign. Handled is still False on entry, so the
            ' first test is True only for the apostrophe (39) and the second only for the double
            ' quote (34). Those two keys are blocked, and every other punctuation key, such as
            ' '-', is accepted.
            If e.Handled = (Not e.KeyChar = ChrW(39)) Then
                e.Handled = True
            ElseIf e.Handled = (Not e.KeyChar = ChrW(34)) Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox2.KeyPress
        ' Works like TextBox1_KeyPress, except that letters are accepted as well as digits.
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            If e.Handled = (Not e.KeyChar = ChrW(39)) Then
                e.Handled = True
            ElseIf e.Handled = (Not e.KeyChar = ChrW(34)) Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' ItemCheck fires before the checkbox changes, so an item that is still unchecked is being
    ''' checked and gets a link row, and a checked item is being cleared and loses its row.
    ''' </summary>
    Private Sub ListView2_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles ListView2.ItemCheck
        Try
            If val_check = 0 Then
                If ListView1.Items.Count > 0 Then
                    If ListView1.SelectedItems.Count > 0 Then
                        If ListView2.Items.Count > 0 Then
                            If Not ListView2.Items(e.Index).Checked Then
                                rst_tipos_whats = New ADODB.Recordset
                                ' The lookup keeps a second link row from being inserted for the
                                ' same number, tag and type.
                                rst_tipos_whats.Open(consulta("select * from whats_msj_tag_gprs_tipo where id_sms = ? and tag = ? and tipo = ?", ListView1.FocusedItem.Text, Label1.Text, ListView2.Items(e.Index).Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                If rst_tipos_whats.EOF Then
                                    consulta("insert into whats_msj_tag_gprs_tipo(tag,id_sms,tipo) values (?,?,?)", Label1.Text, ListView1.FocusedItem.Text, ListView2.Items(e.Index).Text).Execute()
                                End If
                                rst_tipos_whats.Close()
                            Else
                                If ListView2.Items(e.Index).Checked Then
                                    consulta("delete from whats_msj_tag_gprs_tipo where id_sms = ? and tag = ? and tipo = ?", ListView1.FocusedItem.Text, Label1.Text, ListView2.Items(e.Index).Text).Execute()
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Resetting after every event means that a val_check of 1 suppresses exactly one
            ' programmatic check.
            val_check = 0
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged
        Try
            Dim con As New ADODB.Recordset
            ' The handler also runs when the selection is cleared. Any failure, including a
            ' non-numeric id in CLng, is swallowed here without a message.
            con.Open(consulta("select * from whats_msj_tag_gprs_conf where id = ? and tag = ?", ListView1.FocusedItem.Text, Label1.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not con.EOF Then
                ' A radio button is set only when its column holds a non-empty value; otherwise it
                ' keeps the state from the number shown before.
                If Not IsDBNull(con.Fields("send_telegram").Value) Then
                    If Not con.Fields("send_telegram").Value.ToString = "" Then
                        RadioButton1.Checked = CBool(con.Fields("send_telegram").Value.ToString)
                    End If
                End If
                If Not IsDBNull(con.Fields("send_whatsapp").Value) Then
                    If Not con.Fields("send_whatsapp").Value.ToString = "" Then
                        RadioButton2.Checked = CBool(con.Fields("send_whatsapp").Value.ToString)
                    End If
                End If
            End If
            con.Close()
            con = Nothing
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    actualiza_lv2(CLng(ListView1.FocusedItem.Text))
                End If
            End If

        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub actualiza_lv2(id_sms As Long)
        Try
            rst_tipos_whats = New ADODB.Recordset
            ' The link query is keyed on the focused row's text and Label1; it is opened once and
            ' rewound with Requery for each type.
            rst_tipos_whats.Open(consulta("select * from whats_msj_tag_gprs_tipo where id_sms = ? and tag = ?", ListView1.FocusedItem.Text, Label1.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ListView2.Items.Clear()
            rst_tipos = New ADODB.Recordset
            rst_tipos.Open("select * from tipos order by nombre asc", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While Not rst_tipos.EOF
                ' Each type name from tipos becomes one item, ordered by nombre; it is checked
                ' below when any link row has exactly the same tipo text.
                ListView2.Items.Add(rst_tipos.Fields("nombre").Value.ToString)

                ' Requery reruns the link query and returns to its first row, so every link is
                ' scanned again for each type. With 5 types and 3 links, that is 5 requeries and
                ' 15 comparisons.
                rst_tipos_whats.Requery()
                While Not rst_tipos_whats.EOF
                    If rst_tipos_whats.Fields("tipo").Value.ToString = rst_tipos.Fields("nombre").Value.ToString Then
                        ' Set just before the programmatic check so that the ItemCheck event it
                        ' raises does not write to the database.
                        val_check = 1
                        ListView2.Items(ListView2.Items.Count - 1).Checked = True
                    End If
                    rst_tipos_whats.MoveNext()
                End While

                rst_tipos.MoveNext()
            End While
            rst_tipos.Close()
            rst_tipos_whats.Close()
            ' Reset here as well, so a user click that comes after the rebuild is handled
            ' normally.
            val_check = 0
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub frm_sms_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        ' Only the references are dropped; each recordset is closed by the method that opened it.
        rst_sms = Nothing
        rst_tipos = Nothing
        rst_tipos_whats = Nothing
    End Sub

    Private Sub frm_sms_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    Private Sub frm_sms_Load(sender As Object, e As EventArgs) Handles Me.Load
        lengua.lgj_frm_whats_tag_gprs()
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        ' Any value returned by valida_textbox replaces the box's whole text on each change.
        Me.TextBox1.Text = valida_textbox(TextBox1.Text)
    End Sub

    Private Sub TextBox2_TextChanged(sender As Object, e As EventArgs) Handles TextBox2.TextChanged
        Me.TextBox2.Text = valida_textbox(TextBox2.Text)
    End Sub
End Class

' Manages, per account, a list of phone numbers that receive messages and, for each number, which
' entries of the tipos table apply to it. cargar_sms shows the account and loads its numbers from
' whats_msj_conf into ListView1. Selecting a number restores its Telegram or WhatsApp choice into
' the radio buttons and fills ListView2 with every tipos name, checked where whats_msj_tipo holds
' a row for that number. Checking or unchecking an item in ListView2 writes straight to
' whats_msj_tipo, and val_check stops the refill from writing back. Queries that take values go
' through comando_sql with positional parameters on the connection dbs, and Label1 holds the
' current account for each of them.
Imports ADODB
Public Class frm_whats

    ''' <summary>
    ''' Set to 1 by actualiza_lv2 while it checks items itself, so ListView2_ItemCheck skips
    ''' database writes; set back to 0 when the refill ends or fails.
    ''' </summary>
    Dim val_check As Integer = 0
    Dim lengua As New lenguaje
    ''' <summary>
    ''' These recordset fields are replaced with new objects on each refresh and released when the
    ''' form closes.
    ''' </summary>
    Dim rst_sms As New ADODB.Recordset
    Dim rst_tipos As New ADODB.Recordset
    Dim rst_tipos_whats As New ADODB.Recordset

    ''' <summary>
    ''' Label1 keeps the account code that later queries and inserts read, while Label2 only shows
    ''' its name. Both lists are emptied first, so no types from a previous account stay on screen
    ''' before the numbers are reloaded.
    ''' </summary>
    Friend Sub cargar_sms(cuenta As String, nom_cuenta As String)

        Label1.Text = cuenta
        Label2.Text = nom_cuenta

        ListView1.Items.Clear()
        ListView2.Items.Clear()

        actualiza_lv1(cuenta)

    End Sub

    ''' <summary>
    ''' Builds a command on dbs whose ? placeholders are filled in order by the values, each sent as
    ''' a Unicode string input of up to 255 characters. For example, values ("A1", "555") fill the
    ''' first ? with A1 and the second with 555. The command is returned without running, so callers
    ''' either Execute it or open a recordset on it.
    ''' </summary>
    Private Function comando_sql(sql As String, ParamArray valores() As String) As ADODB.Command

        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql

        For Each valor As String In valores
            ' Parameters have empty names, so they are bound by position only and must be given in
            ' the same order as the placeholders.
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, valor))
        Next

        Return cmd

    End Function

    Private Sub actualiza_lv1(cuenta As String)

        rst_sms = New ADODB.Recordset

        ListView1.Items.Clear()

        ' The command already carries the connection, so that argument is left empty.
        rst_sms.Open(comando_sql("select * from whats_msj_conf where cuenta = ?", cuenta), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
        Do Until rst_sms.EOF

            ' Column layout relied on elsewhere: the item text is the row id, subitem 1 is the
            ' number (used for duplicate checks and deletes), and subitem 2 is the reference.
            Dim lbl As ListViewItem = ListView1.Items.Add(rst_sms.Fields("id").Value.ToString)
            ' The argument passed to Add is replaced straight away by the Text assignment.
            lbl.SubItems.Add(1).Text = rst_sms.Fields("num_sms").Value.ToString

            ' A NULL or empty reference adds no third column for that row.
            If Not IsDBNull(rst_sms.Fields("referencia").Value) Then

                If rst_sms.Fields("referencia").Value.ToString <> "" Then
                    lbl.SubItems.Add(2).Text = rst_sms.Fields("referencia").Value.ToString
                End If

            End If

            lbl = Nothing

            rst_sms.MoveNext()
        Loop
        rst_sms.Close()

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        Try

            ' Checks run in order (number, then service, then duplicates), and only the first
            ' failing check is reported.
            If TextBox1.Text = "" Then

                If idioma = "English" Then
                    MsgBox("Enter the Phone Number for Messaging", MsgBoxStyle.Critical, "Error")
                Else
                    MsgBox("Ingrese el Número de Teléfono para Envío de Mensajes", MsgBoxStyle.Critical, "Error")
                End If

            ElseIf RadioButton1.Checked = False And RadioButton2.Checked = False Then
                If idioma = "English" Then
                    MsgBox("Select Service for Messaging", MsgBoxStyle.Critical, "Error")
                Else
                    MsgBox("Elija el Servicio para Envío de Mensajes", MsgBoxStyle.Critical, "Error")
                End If

            Else

                If ListView1.Items.Count > 0 Then

                    ' The duplicate check is an exact string match against the numbers already
                    ' loaded for this account, so "555 1234" and "5551234" count as different.
                    For i As Integer = 0 To ListView1.Items.Count - 1

                        If TextBox1.Text = ListView1.Items(i).SubItems(1).Text Then

                            If idioma = "English" Then
                                MsgBox("Number already is Entered", MsgBoxStyle.Critical, "Error")
                            Else
                                MsgBox("El Número Ya esta Ingresado", MsgBoxStyle.Critical, "Error")
                            End If
                            Exit Sub

                        End If

                    Next

                End If

                ' The service choices are stored as the strings "True" and "False" from
                ' Boolean.ToString, which ListView1_SelectedIndexChanged turns back with CBool.
                ' The inputs are reset and the list reloaded only after the insert succeeds; a
                ' failure goes to the Catch and keeps the typed values.
                comando_sql("Insert into whats_msj_conf(cuenta,num_sms,referencia,send_telegram,send_whatsapp)values(?,?,?,?,?)", Label1.Text, TextBox1.Text, TextBox2.Text, RadioButton1.Checked.ToString, RadioButton2.Checked.ToString).Execute()
                TextBox1.Text = ""
                TextBox2.Text = ""
                RadioButton1.Checked = False
                RadioButton2.Checked = False
                actualiza_lv1(Label1.Text)

            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        If ListView1.Items.Count > 0 Then

            If ListView1.SelectedItems.Count > 0 Then
                ' The number's row and all its type rows for this account are removed, keyed by
                ' the focused item's id. ListView2 is then cleared, since the number it showed no
                ' longer exists.
                comando_sql("delete from whats_msj_conf where id = ? and cuenta = ? and num_sms = ?", ListView1.FocusedItem.Text, Label1.Text, ListView1.FocusedItem.SubItems(1).Text).Execute()

                comando_sql("delete from whats_msj_tipo where cuenta = ? and id_sms = ?", Label1.Text, ListView1.FocusedItem.Text).Execute()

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

        ' Allows digits, control keys such as Backspace, and separator characters such as space;
        ' any other key that is not punctuation is swallowed.
        If Char.IsDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf (Char.IsControl(e.KeyChar)) Then
            e.Handled = False
        ElseIf (Char.IsSeparator(e.KeyChar)) Then
            e.Handled = False
        ElseIf (Char.IsPunctuation(e.KeyChar)) Then

            If (e.Handled = Not e.KeyChar = Chr(39)) Then 'chr39 =' 
                e.Handled = True
            ElseIf (e.Handled = Not e.KeyChar = Chr(34)) Then 'chr34 ="
                e.Handled = True
            Else
                e.Handled = False
            End If

        Else
            e.Handled = True
        End If


    End Sub

    Private Sub TextBox2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox2.KeyPress

        ' Uses the same filter as TextBox1, except that letters are also allowed for the reference
        ' text.
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf (Char.IsControl(e.KeyChar)) Then
            e.Handled = False
        ElseIf (Char.IsSeparator(e.KeyChar)) Then
            e.Handled = False

        ElseIf (Char.IsPunctuation(e.KeyChar)) Then

            If (e.Handled = Not e.KeyChar = Chr(39)) Then 'chr39 =' 
                e.Handled = True
            ElseIf (e.Handled = Not e.KeyChar = Chr(34)) Then 'chr34 ="
                e.Handled = True
            Else
                e.Handled = False
            End If

        Else
            e.Handled = True

        End If

    End Sub

    ''' <summary>
    ''' ItemCheck is raised before the check state changes, so Checked = False here means the user
    ''' is checking the item and True means unchecking it.
    ''' </summary>
    Private Sub ListView2_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles ListView2.ItemCheck

        Try

            ' Skipped while actualiza_lv2 is checking items from stored data.
            If val_check = 0 Then

                If ListView1.Items.Count > 0 Then
                    If ListView1.SelectedItems.Count > 0 Then
                        If ListView2.Items.Count > 0 Then

                            If ListView2.Items(e.Index).Checked = False Then

                                rst_tipos_whats = New ADODB.Recordset
                                rst_tipos_whats.Open(comando_sql("select * from whats_msj_tipo where id_sms = ? and cuenta = ? and tipo = ?", ListView1.FocusedItem.Text, Label1.Text, ListView2.Items(e.Index).Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                ' Inserts only when no row exists for this number, account and
                                ' type, so checking again creates no duplicate.
                                If rst_tipos_whats.EOF Then

                                    comando_sql("insert into whats_msj_tipo(cuenta,id_sms,tipo) values (?,?,?)", Label1.Text, ListView1.FocusedItem.Text, ListView2.Items(e.Index).Text).Execute()

                                End If
                                rst_tipos_whats.Close()

                            ElseIf ListView2.Items(e.Index).Checked Then

                                ' If no matching row exists, the delete affects nothing.
                                comando_sql("delete from whats_msj_tipo where id_sms = ? and cuenta = ? and tipo = ?", ListView1.FocusedItem.Text, Label1.Text, ListView2.Items(e.Index).Text).Execute()

                            End If

                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try


    End Sub

    Private Sub ListView2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView2.SelectedIndexChanged

    End Sub

    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged
        Try

            Dim rs As New ADODB.Recordset

            ' Restores the focused number's service choice. For example, send_telegram "True" and
            ' send_whatsapp "False" check RadioButton1 only. A NULL or empty field leaves its
            ' radio button as it was.
            rs.Open(comando_sql("select * from whats_msj_conf where id = ? and cuenta = ?", ListView1.FocusedItem.Text, Label1.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs.EOF Then

                If Not IsDBNull(rs.Fields("send_telegram").Value) Then

                    If rs.Fields("send_telegram").Value.ToString <> "" Then
                        RadioButton1.Checked = CBool(rs.Fields("send_telegram").Value.ToString)
                    End If

                End If

                If Not IsDBNull(rs.Fields("send_whatsapp").Value) Then

                    If rs.Fields("send_whatsapp").Value.ToString <> "" Then
                        RadioButton2.Checked = CBool(rs.Fields("send_whatsapp").Value.ToString)
                    End If

                End If

            End If
            rs.Close()
            rs = Nothing

            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    actualiza_lv2(Label1.Text, ListView1.FocusedItem.Text)
                End If
            End If

        Catch ex As Exception
            ' Errors here are cleared without any message.
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Fills ListView2 with every tipos name in name order and checks each name that has a
    ''' whats_msj_tipo row for the focused number and account. The stored types are re-read with
    ''' Requery once per type name, so for 5 names and 3 stored rows the inner loop reads 3 rows 5
    ''' times.
    ''' </summary>
    Private Sub actualiza_lv2(cuenta As String, id_sms As Long)

        Try

            rst_tipos_whats = New ADODB.Recordset
            rst_tipos_whats.Open(comando_sql("select * from whats_msj_tipo where id_sms = ? and cuenta = ?", ListView1.FocusedItem.Text, Label1.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ListView2.Items.Clear()

            rst_tipos = New ADODB.Recordset
            rst_tipos.Open("select * from tipos order by nombre asc", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do Until rst_tipos.EOF

                ListView2.Items.Add(rst_tipos.Fields("nombre").Value.ToString)

                rst_tipos_whats.Requery()
                Do Until rst_tipos_whats.EOF

                    If rst_tipos_whats.Fields("tipo").Value.ToString = rst_tipos.Fields("nombre").Value.ToString Then

                        ' Set before Checked changes, so the ItemCheck event this raises does not
                        ' insert the row again.
                        val_check = 1
                        ListView2.Items(ListView2.Items.Count - 1).Checked = True

                    End If

                    rst_tipos_whats.MoveNext()

                Loop

                rst_tipos.MoveNext()

            Loop

            rst_tipos.Close()
            rst_tipos_whats.Close()

            ' Reset on both the success and the error path, so later user clicks write to the
            ' database again.
            val_check = 0

        Catch ex As Exception
            val_check = 0
            MsgBox(ex.Message)
            Err.Clear()

        End Try

    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub frm_sms_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        ' Drops the recordset references held by the form once it has closed.
        rst_sms = Nothing
        rst_tipos = Nothing
        rst_tipos_whats = Nothing

    End Sub

    Private Sub frm_sms_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    Private Sub frm_sms_Load(sender As Object, e As EventArgs) Handles Me.Load
        lengua.lgj_frm_whats()
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        TextBox1.Text = valida_textbox(TextBox1.Text)
    End Sub

    Private Sub TextBox2_TextChanged(sender As Object, e As EventArgs) Handles TextBox2.TextChanged
        TextBox2.Text = valida_textbox(TextBox2.Text)
    End Sub

End Class

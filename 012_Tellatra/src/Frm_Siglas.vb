''' <summary>
''' Maintains "siglas" rows tied to client accounts, using two connections: client names come from
''' dbs and siglas rows are read and written through dbs_vigilancia. On load, the form fills the
''' client combo and lists every sigla. Double-clicking a list row loads it into the editors and
''' remembers its id in indi_emp. Button1 then inserts a new row when indi_emp is 0, or updates that
''' id otherwise, checking for a duplicate sigla first, and Button2 deletes the focused row.
''' Choosing a client filters the list by the last four characters of the combo text, and closing
''' the form refreshes Frm_Vig_Registros through cb_siglas.
''' </summary>
Public Class Frm_Siglas
    ''' <summary>
    ''' Id of the row being edited. A value of 0 makes Button1 insert instead of update.
    ''' ListView1_DoubleClick sets it, and a completed Button1 save resets it to 0.
    ''' </summary>
    Private indi_emp As Integer = 0
    ''' <summary>
    ''' Appends one input wide-string parameter per value, in order, so the values bind to the ?
    ''' placeholders by position. The size is the value's length but at least 1, so "AB" gets size 2
    ''' and "" gets size 1.
    ''' </summary>
    Private Function cmd_siglas(ByVal sql As String, ByVal ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs_vigilancia
        cmd.CommandText = sql
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
        Next
        Return cmd
    End Function
    Private Sub cb_cliente()
        Try
            ComboBox1.Items.Clear()
            ' Blank first entry lets limpia_ctr clear the selection by choosing index 0.
            ComboBox1.Items.Add("")
            Dim rs As New ADODB.Recordset
            rs.Open("select cuenta, nombre from cliente order by nombre asc", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While Not rs.EOF
                ' Entries read "nombre - cuenta". Other methods take the last four characters as
                ' the account, so "ACME - 1234" yields "1234".
                ComboBox1.Items.Add(rs.Fields("nombre").Value.ToString & " - " & rs.Fields("cuenta").Value.ToString)
                rs.MoveNext()
            End While
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub limpia_ctr()
        Try
            ' When this changes the index, SelectedIndexChanged fires and passes Right("", 4) = ""
            ' to actualiza_lv1, which lists all rows.
            ComboBox1.SelectedIndex = 0
            TextBox1.Text = ""
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TextBox1.KeyPress
        ' Letters and digits pass and are upper-cased, so typed siglas are stored in upper case.
        ' Control keys such as backspace and separators such as space also pass. Any other
        ' non-punctuation key is swallowed.
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
            If Char.IsLower(e.KeyChar) Then
                e.KeyChar = UCase(e.KeyChar)
            End If
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            If e.Handled = Not e.KeyChar = "'"c Then
                e.Handled = True
            ElseIf e.Handled = Not e.KeyChar = """"c Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            e.Handled = True
        End If
    End Sub
    Private Sub actualiza_lv1(ByVal cliente As String)
        Try
            ListView1.Items.Clear()
            Dim rs As New ADODB.Recordset
            If cliente <> "" Then
                ' No connection argument is given because the command already carries
                ' dbs_vigilancia.
                rs.Open(cmd_siglas("select * from siglas where cuenta_mst = ? order by cuenta_mst asc", cliente), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Else
                rs.Open("select * from siglas order by cuenta_mst asc", dbs_vigilancia, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            End If
            While Not rs.EOF
                ' Columns are sigla, client text and id. Button2 and the double-click handler read
                ' the id back through SubItems(2).
                With ListView1.Items.Add(rs.Fields("sigla").Value.ToString)
                    .SubItems.Add(1).Text = rs.Fields("cliente").Value.ToString
                    .SubItems.Add(2).Text = rs.Fields("id").Value.ToString
                End With
                rs.MoveNext()
            End While
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            ' Both a client and a sigla are required; otherwise the click does nothing.
            If ComboBox1.Text <> "" And TextBox1.Text <> "" Then
                Dim rs As New ADODB.Recordset
                If indi_emp = 0 Then
                    ' Duplicates are checked by sigla alone, across all clients.
                    rs.Open(cmd_siglas("select sigla from siglas where sigla = ?", TextBox1.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rs.EOF Then
                        If idioma = "English" Then
                            MsgBox("Already Exists Register")
                        Else
                            MsgBox("El Registro Ya Existe")
                        End If
                        rs.Close()
                        Exit Sub
                    End If
                    ' The account is the last four characters of the combo text, while the whole
                    ' combo text is stored as cliente and estacion is fixed at '0'.
                    Dim cta As String = Microsoft.VisualBasic.Right(ComboBox1.Text, 4)
                    cmd_siglas("insert into siglas(cuenta_mst,cliente,sigla,estacion) values (?,?,?,'0')", cta, ComboBox1.Text, TextBox1.Text).Execute()
                ElseIf indi_emp > 0 Then
                    ' Makes sure the edited row still exists before asking to change it.
                    rs.Open("select id from siglas where id = " & indi_emp, dbs_vigilancia, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rs.EOF Then
                        Dim answ As String = ""
                        If idioma = "English" Then
                            answ = MsgBox("Do You Whant Upgrade Register", MsgBoxStyle.YesNo)
                        Else
                            answ = MsgBox("Desea Cambiar el registro??", MsgBoxStyle.YesNo)
                        End If
                        If answ = vbYes Then
                            Dim rs_dup As New ADODB.Recordset
                            ' Excluding the row's own id lets an unchanged sigla be saved, while
                            ' still rejecting one used by another row.
                            rs_dup.Open(cmd_siglas("select id from siglas where sigla = ? and id <> " & indi_emp, TextBox1.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If Not rs_dup.EOF Then
                                If idioma = "English" Then
                                    MsgBox("Already Exists Register")
                                Else
                                    MsgBox("El Registro Ya Existe")
                                End If
                                rs_dup.Close()
                                rs.Close()
                                Exit Sub
                            End If
                            rs_dup.Close()
                            ' Only the sigla is updated, so a different client chosen in the combo
                            ' is not saved.
                            cmd_siglas("update siglas set sigla = ? where id = " & indi_emp, TextBox1.Text).Execute()
                        End If
                    End If
                End If
                ' Reached after an insert, an update or a declined prompt. It resets indi_emp so
                ' the next save inserts, then reloads the full list and clears the editors. The
                ' duplicate exits above skip this, which leaves the edit state in place.
                rs.Close()
                rs = Nothing
                indi_emp = 0
                Call actualiza_lv1("")
                Call limpia_ctr()
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            If ListView1.Items.Count > 0 And ListView1.SelectedItems.Count > 0 Then
                Dim answ As String = ""
                If idioma = "English" Then
                    answ = MsgBox("You want to delete the registry??", MsgBoxStyle.YesNo)
                Else
                    answ = MsgBox("Desea borrar el registro??", MsgBoxStyle.YesNo)
                End If
                If answ = vbYes Then
                    ' The id comes from the focused item's third column, and the list is then
                    ' reloaded unfiltered.
                    dbs_vigilancia.Execute("delete from siglas where id = '" & CInt(ListView1.FocusedItem.SubItems(2).Text) & "'")
                    Call actualiza_lv1("")
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Frm_Siglas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Call cb_cliente()
            Call actualiza_lv1("")
            Call limpia_ctr()
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub Frm_Siglas_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Refreshes the other form's siglas choices so they reflect changes made here.
        Frm_Vig_Registros.cb_siglas()
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        Try
            ' Filters the list by the account taken from the end of the selected entry; the blank
            ' entry gives "" and so shows everything.
            Call actualiza_lv1(Microsoft.VisualBasic.Right(ComboBox1.Text, 4))
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ListView1_DoubleClick(sender As Object, e As EventArgs) Handles ListView1.DoubleClick
        Try
            If ListView1.Items.Count > 0 And ListView1.SelectedItems.Count > 0 Then
                Dim rs As New ADODB.Recordset
                ' Loads the row by the id from the focused item's third column and copies it into
                ' the editors. The stored cliente text becomes the combo text, and the id puts
                ' Button1 into update mode.
                rs.Open("select * from siglas where id = " & CInt(ListView1.FocusedItem.SubItems(2).Text), dbs_vigilancia, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs.EOF Then
                    TextBox1.Text = rs.Fields("sigla").Value.ToString
                    ComboBox1.Text = rs.Fields("cliente").Value.ToString
                    indi_emp = rs.Fields("id").Value.ToString
                End If
                rs.Close()
                rs = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
End Class

Imports ADODB
Public Class frm_acceso_web
     Dim lengua As New lenguaje
    ''' <summary>
    ''' Flag shared with actualiza_lv2: it is set to 1 just before an item in ListView2 is checked
    ''' from code, so ListView2_ItemCheck skips its database writes for that change and then resets
    ''' the flag to 0.
    ''' </summary>
    Dim val_check As Integer = 0
    ''' <summary>
    ''' Reused by each call to actualiza_lv1, which replaces it with a new Recordset and closes it
    ''' once the list is filled.
    ''' </summary>
    Dim rst_web As New Recordset
    Dim rst_tipos As New Recordset
    ''' <summary>
    ''' Holds the web_tipo rows for the focused account; actualiza_lv2 and ListView2_ItemCheck both
    ''' reassign it.
    ''' </summary>
    Dim rst_tipos_sms As New Recordset
    ''' <summary>
    ''' Entry point that prepares the form for one user: Label1 keeps the id and Label2 the user
    ''' name, and later handlers read Label1 as the owner key. The id must be numeric text, because
    ''' carga_cb_grupo takes an Integer.
    ''' </summary>
    Friend Sub cargar_web(ByVal id As String, ByVal usuario As String)
        lengua.lgj_frm_accesso_web()
        Label1.Text = id
        Label2.Text = usuario
        carga_cb_grupo(id)
        ' ListView2 is emptied because no account is selected yet, so no type checklist applies.
        ListView1.Items.Clear()
        ListView2.Items.Clear()
        actualiza_lv1(id)
    End Sub
    ''' <summary>
    ''' Rebuilds ListView1 from the user's web_conf rows. Column 0 holds cuenta_mst, sub-item 1
    ''' holds the row id and sub-item 2 holds nom_cuenta. Button2_Click and
    ''' ListView1_SelectedIndexChanged read these positions.
    ''' </summary>
    Private Sub actualiza_lv1(ByVal id As String)
        rst_web = New Recordset
        ListView1.Items.Clear()
        ' Each single quote is doubled so the value stays inside the SQL string literal. For
        ' example, O'Neil becomes O''Neil.
        rst_web.Open("select * from web_conf where id_usr = '" & Replace(id, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Do While rst_web.EOF = False
            With ListView1.Items.Add(rst_web.Fields("cuenta_mst").Value.ToString)
                ' Add(1) creates sub-item 1, and its text is then overwritten with the row id.
                ' Sub-item 0 is the item's own text.
                .SubItems.Add(1).Text = rst_web.Fields("id").Value.ToString
                .SubItems.Add(2).Text = rst_web.Fields("nom_cuenta").Value.ToString
            End With
            rst_web.MoveNext()
        Loop
        rst_web.Close()
    End Sub
    ''' <summary>
    ''' Adds an account for this user. The field must be non-empty, the account must exist in
    ''' cliente, and it must not already be listed. Its cliente name is copied into nom_cuenta.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Try
            If TextBox1.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter the Account for Web Access", vbCritical, "Error")
                Else
                    MsgBox("Ingrese la Cuenta para Acceso Web", vbCritical, "Error")
                End If
                Exit Sub
            End If
            Dim rst As New Recordset
            rst.Open("select * from cliente where cuenta = '" & Replace(TextBox1.Text, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If rst.EOF = True Then
                If idioma = "English" Then
                    MsgBox("The Cccount does not Exist", vbCritical, "Error")
                Else
                    MsgBox("La cuenta no existe", vbCritical, "Error")
                End If
                rst.Close()
                Exit Sub
            Else
                ' The name is read before Close, because the fields of a closed recordset cannot
                ' be read.
                Dim nombre As String = rst.Fields("nombre").Value.ToString
                rst.Close()
                Dim i As Integer
                ' Duplicates are found through ListView1, which actualiza_lv1 rebuilds after every
                ' insert or delete. The comparison is exact and case-sensitive.
                If ListView1.Items.Count > 0 Then
                    For i = 0 To ListView1.Items.Count - 1
                        If TextBox1.Text = ListView1.Items.Item(i).Text Then
                            If idioma = "English" Then
                                MsgBox("Account Already this Entered", vbCritical, "Error")
                            Else
                                MsgBox("La Cuenta Ya esta Ingresada", vbCritical, "Error")
                            End If
                            Exit Sub
                        End If
                    Next
                End If
                dbs.Execute("Insert into web_conf(id_usr,cuenta_mst,nom_cuenta)values('" & Replace(Label1.Text, "'", "''") & "','" & Replace(TextBox1.Text, "'", "''") & "','" & Replace(nombre, "'", "''") & "')")
                TextBox1.Text = ""
                nombre = ""
                actualiza_lv1(Label1.Text)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Removes the focused account's web_conf row and then every web_tipo row for that user and
    ''' account, so no type assignments remain for an account that is gone.
    ''' </summary>
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        If ListView1.Items.Count > 0 Then
            If ListView1.SelectedItems.Count > 0 Then
                dbs.Execute("delete from web_conf where id = " & CLng(ListView1.FocusedItem.SubItems.Item(1).Text) & " and id_usr = '" & Replace(Label1.Text, "'", "''") & "' and cuenta_mst = '" & Replace(ListView1.FocusedItem.Text, "'", "''") & "'")
                dbs.Execute("delete from web_tipo where id_usr = '" & Replace(Label1.Text, "'", "''") & "' and cuenta_mst = '" & Replace(ListView1.FocusedItem.Text, "'", "''") & "'")
                actualiza_lv1(Label1.Text)
                ' ListView2 showed the types of the deleted account, so it is cleared.
                ListView2.Items.Clear()
            Else
                If idioma = "English" Then
                    MsgBox("You must Choose a Number for Delete", vbCritical, "Error")
                Else
                    MsgBox("Debe Elejir un Número para Eliminar", vbCritical, "Error")
                End If
            End If
        Else
            If idioma = "English" Then
                MsgBox("There are no numbers to Remove", vbCritical, "Error")
            Else
                MsgBox("No Existen Números para Eliminar", vbCritical, "Error")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Filters keystrokes for the account box. Letters, digits, control keys such as Backspace, and
    ''' separators such as space are accepted. Symbols like + or $ fall to the last branch and are
    ''' rejected.
    ''' </summary>
    Private Sub TextBox1_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            ' Handled is False on entry, so this test is true only when the key is Chr(39), the
            ' single quote. The next test is true only for Chr(34), the double quote. Both are
            ' rejected, and other punctuation passes.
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

    ''' <summary>
    ''' Maps a check-box change to a web_tipo insert or delete for the focused account. ItemCheck
    ''' fires before the state changes, so Checked still shows the old value.
    ''' </summary>
    Private Sub ListView2_ItemCheck(sender As Object, e As System.Windows.Forms.ItemCheckEventArgs) Handles ListView2.ItemCheck
        Try
            If val_check = 0 Then
                If ListView1.Items.Count > 0 Then
                    If ListView1.SelectedItems.Count > 0 Then
                        If ListView2.Items.Count > 0 Then
                            ' The item is still unchecked, which means the user is checking it. A
                            ' row is inserted only when the select finds none, which avoids
                            ' duplicate type rows.
                            If ListView2.Items.Item(e.Index).Checked = False Then
                                rst_tipos_sms = New Recordset
                                rst_tipos_sms.Open("select * from web_tipo where cuenta_mst = '" & Replace(ListView1.FocusedItem.Text, "'", "''") & "' and id_usr = '" & Replace(Label1.Text, "'", "''") & "' and tipo = '" & Replace(ListView2.Items.Item(e.Index).Text, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                                If rst_tipos_sms.EOF = True Then
                                    dbs.Execute("insert into web_tipo(id_usr,cuenta_mst,tipo) values ('" & Replace(Label1.Text, "'", "''") & "','" & Replace(ListView1.FocusedItem.Text, "'", "''") & "','" & Replace(ListView2.Items.Item(e.Index).Text, "'", "''") & "')")
                                End If
                                rst_tipos_sms.Close()

                            ElseIf ListView2.Items.Item(e.Index).Checked = True Then
                                ' The item was checked and is being unchecked, so the matching
                                ' type row is deleted.
                                rst_tipos_sms.Open("delete from web_tipo where cuenta_mst = '" & Replace(ListView1.FocusedItem.Text, "'", "''") & "' and id_usr = '" & Replace(Label1.Text, "'", "''") & "' and tipo = '" & Replace(ListView2.Items.Item(e.Index).Text, "'", "''") & "'")
                            End If
                        End If
                    End If
                End If
            End If
            ' Reached after both user changes and code-driven changes, so a flag set by
            ' actualiza_lv2 lasts for exactly one check event.
            val_check = 0
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try

    End Sub

    Private Sub ListView2_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListView2.SelectedIndexChanged
    End Sub

    Private Sub ListView1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        If ListView1.Items.Count > 0 Then
            If ListView1.SelectedItems.Count > 0 Then
                ' SelectedIndexChanged also fires when the selection is cleared, and the count
                ' guard skips that case.
                actualiza_lv2(Label1.Text, ListView1.FocusedItem.SubItems.Item(1).Text)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Lists every type from tipos in name order and checks those assigned in web_tipo. The account
    ''' and user are read directly from the focused ListView1 item and from Label1.
    ''' </summary>
    Private Sub actualiza_lv2(ByVal cuenta As String, ByVal id_sms As Long)
        Try
            rst_tipos_sms = New Recordset
            rst_tipos_sms.Open("select * from web_tipo where cuenta_mst = '" & Replace(ListView1.FocusedItem.Text, "'", "''") & "' and id_usr = '" & Replace(Label1.Text, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            ListView2.Items.Clear()
            rst_tipos = New Recordset
            rst_tipos.Open("select * from tipos  order by nombre asc", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Do While rst_tipos.EOF = False
                ListView2.Items.Add(rst_tipos.Fields("nombre").Value.ToString)
                ' Requery runs the assignment query again and rewinds it for each type. With 3
                ' types and 2 assigned rows, the inner loop runs 3 times over 2 rows each.
                rst_tipos_sms.Requery()
                Do While rst_tipos_sms.EOF = False
                    If rst_tipos_sms.Fields("tipo").Value.ToString = rst_tipos.Fields("nombre").Value.ToString Then
                        ' Set before Checked changes, because setting Checked raises ItemCheck.
                        ' Without the flag, the handler would write to the database during
                        ' loading.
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

    Private Sub SalirToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Saves the chosen group to accesso_php for this user id. If the blank entry is chosen, the
    ''' stored group is left unchanged. The recordset fields are then released.
    ''' </summary>
    Private Sub frm_correos_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            If ComboBox1.Text <> "" Then
                dbs.Execute("update accesso_php set grupo = '" & Replace(ComboBox1.Text, "'", "''") & "' where id = '" & Replace(Label1.Text, "'", "''") & "'")
            End If
            rst_web = Nothing
            rst_tipos = Nothing
            rst_tipos_sms = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Fills the group list and shows the group currently stored for the user. The id is an
    ''' Integer, so it is placed in the SQL without quote doubling.
    ''' </summary>
    Private Sub carga_cb_grupo(ByVal id As Integer)
        Try
            Dim rst_gp As New Recordset
            ComboBox1.Items.Clear()
            ' The leading empty entry lets the user show no group. FormClosed then skips the
            ' update.
            ComboBox1.Items.Add("")
            rst_gp.Open("Select * from grupos", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Do While rst_gp.EOF = False
                ComboBox1.Items.Add(rst_gp.Fields("nombre").Value.ToString)
                rst_gp.MoveNext()
            Loop
            rst_gp.Close()
            rst_gp = Nothing
            Dim rst_serv As New Recordset
            rst_serv.Open("Select grupo, id from accesso_php where id = '" & id & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            If rst_serv.EOF = False Then
                ' Both a NULL and an empty group leave the combo box blank.
                If IsDBNull(rst_serv.Fields("grupo").Value) = False Then
                    If rst_serv.Fields("grupo").Value.ToString <> "" Then
                        ComboBox1.Text = rst_serv.Fields("grupo").Value.ToString
                    End If
                End If
            End If
            rst_serv.Close()
            rst_serv = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
End Class

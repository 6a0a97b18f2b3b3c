Imports ADODB
''' <summary>
''' The e-mail addresses of one group (correos_group_conf, keyed by the group name held in
''' Label1) and the event types each is mailed about (correos_group_tipo), as frm_correos does for
''' one account.
''' </summary>
Public Class frm_correos_group
    Dim lengua As New lenguaje
    Dim val_check As Integer = 0

    Private Function comando_sql(ByVal sql As String, ByVal ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, valor))
        Next
        Return cmd
    End Function

    Friend Sub cargar_correo(ByVal grupo As String, ByVal nom_grupo As String)
        lengua.lgj_frm_correos_group()
        Label1.Text = grupo
        Label2.Text = nom_grupo
        ListView2.Items.Clear()
        actualiza_lv1()
    End Sub

    Private Sub actualiza_lv1()
        ListView1.Items.Clear()
        Dim rst As New ADODB.Recordset
        rst.Open(comando_sql("select * from correos_group_conf where grupo = ?", Label1.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
        Do While Not rst.EOF
            Dim item As ListViewItem = ListView1.Items.Add(rst.Fields("id").Value.ToString)
            item.SubItems.Add(rst.Fields("mail").Value.ToString)
            item.SubItems.Add(rst.Fields("referencia").Value.ToString)
            rst.MoveNext()
        Loop
        rst.Close()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            If TextBox1.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter the Mail for Messaging", MsgBoxStyle.Critical, "Error")
                Else
                    MsgBox("Ingrese el Correo para Envío de Mensajes", MsgBoxStyle.Critical, "Error")
                End If
                Exit Sub
            End If
            If InStr(TextBox1.Text, "@") = 0 OrElse InStr(InStr(TextBox1.Text, "@"), TextBox1.Text, ".") = 0 Then
                If idioma = "English" Then
                    MsgBox("The Email Address is not Valid!!! Exm usuario@correo.example", MsgBoxStyle.Critical, "Error")
                Else
                    MsgBox("La Dirección de Correo no es Válida!!! Ejm usuario@correo.example", MsgBoxStyle.Critical, "Error")
                End If
                Exit Sub
            End If
            For Each item As ListViewItem In ListView1.Items
                If item.SubItems(1).Text = TextBox1.Text Then
                    If idioma = "English" Then
                        MsgBox("Mail Address Already Exists", MsgBoxStyle.Critical, "Error")
                    Else
                        MsgBox("El Correo Ya esta Ingresado", MsgBoxStyle.Critical, "Error")
                    End If
                    Exit Sub
                End If
            Next
            comando_sql("insert into correos_group_conf (grupo, mail, referencia) values (?, ?, ?)", Label1.Text, TextBox1.Text, TextBox2.Text).Execute()
            TextBox1.Text = ""
            TextBox2.Text = ""
            actualiza_lv1()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If ListView1.SelectedItems.Count > 0 Then
            comando_sql("delete from correos_group_conf where id = ? and grupo = ?", ListView1.FocusedItem.Text, Label1.Text).Execute()
            comando_sql("delete from correos_group_tipo where id_mail = ? and grupo = ?", ListView1.FocusedItem.Text, Label1.Text).Execute()
            actualiza_lv1()
            ListView2.Items.Clear()
        Else
            If idioma = "English" Then
                MsgBox("You Must Choose a Mail for Delete", MsgBoxStyle.Critical, "Error")
            Else
                MsgBox("Debe Elejir un Correo para Eliminar", MsgBoxStyle.Critical, "Error")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lists every type of tipos, ticked where the focused address already gets it.
    ''' </summary>
    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged
        If ListView1.SelectedItems.Count = 0 Then Exit Sub
        Try
            Dim marcados As New List(Of String)
            Dim rst As New ADODB.Recordset
            rst.Open(comando_sql("select tipo from correos_group_tipo where id_mail = ? and grupo = ?", ListView1.FocusedItem.Text, Label1.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While Not rst.EOF
                marcados.Add(rst.Fields("tipo").Value.ToString)
                rst.MoveNext()
            Loop
            rst.Close()
            ListView2.Items.Clear()
            rst.Open("select nombre from tipos order by nombre asc", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While Not rst.EOF
                Dim item As ListViewItem = ListView2.Items.Add(rst.Fields("nombre").Value.ToString)
                If marcados.Contains(item.Text) Then
                    val_check = 1
                    item.Checked = True
                End If
                rst.MoveNext()
            Loop
            rst.Close()
            val_check = 0
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' ItemCheck fires before the box changes: Checked = False means the type is being ticked.
    ''' </summary>
    Private Sub ListView2_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles ListView2.ItemCheck
        Try
            If val_check = 0 AndAlso ListView1.SelectedItems.Count > 0 Then
                Dim tipo As String = ListView2.Items(e.Index).Text
                If ListView2.Items(e.Index).Checked = False Then
                    comando_sql("insert into correos_group_tipo (grupo, id_mail, tipo) select ?, ?, ? from dual where not exists (select * from correos_group_tipo where grupo = ? and id_mail = ? and tipo = ?)", Label1.Text, ListView1.FocusedItem.Text, tipo, Label1.Text, ListView1.FocusedItem.Text, tipo).Execute()
                Else
                    comando_sql("delete from correos_group_tipo where grupo = ? and id_mail = ? and tipo = ?", Label1.Text, ListView1.FocusedItem.Text, tipo).Execute()
                End If
            End If
            val_check = 0
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged, TextBox2.TextChanged
        CType(sender, TextBox).Text = valida_textbox(CType(sender, TextBox).Text)
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub
End Class

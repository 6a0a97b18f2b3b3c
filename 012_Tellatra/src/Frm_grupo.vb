Imports ADODB
''' <summary>
''' The groups of the account open in frm_client: grupos lists the groups, grupos1 the memberships
''' (id_grupo = grupos.id) that 001 follows to the group's notice contacts.
''' </summary>
Public Class Frm_grupo
    Dim lengua As New lenguaje

    Private Function comando_sql(sql As String, ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, valor))
        Next
        Return cmd
    End Function

    Private Sub Frm_grupo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_grupo()
        Label1.Text = frm_client.Label1.Text
        Label2.Text = frm_client.TextBox1.Text
        Label3.Text = ""
        Try
            ComboBox1.Items.Clear()
            Dim rst As New ADODB.Recordset
            rst.Open("select * from grupos order by nombre", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While Not rst.EOF
                ComboBox1.Items.Add(rst.Fields("nombre").Value.ToString)
                rst.MoveNext()
            Loop
            rst.Close()
            actualiza_lv1()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub actualiza_lv1()
        ListView1.Items.Clear()
        Dim rst As New ADODB.Recordset
        rst.Open(comando_sql("select grupos.nombre, grupos.descripcion, grupos1.id from grupos, grupos1 where grupos1.cuenta_mst = ? and grupos1.id_grupo = grupos.id order by grupos.nombre", Label1.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
        Do While Not rst.EOF
            Dim item As ListViewItem = ListView1.Items.Add(rst.Fields("nombre").Value.ToString)
            item.SubItems.Add(rst.Fields("descripcion").Value.ToString)
            item.SubItems.Add(rst.Fields("id").Value.ToString)
            rst.MoveNext()
        Loop
        rst.Close()
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        Dim rst As New ADODB.Recordset
        rst.Open(comando_sql("select descripcion from grupos where nombre = ?", ComboBox1.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
        If Not rst.EOF Then Label3.Text = rst.Fields("descripcion").Value.ToString
        rst.Close()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            If ComboBox1.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Choose a Group", MsgBoxStyle.Critical, "Error")
                Else
                    MsgBox("Elija un Grupo", MsgBoxStyle.Critical, "Error")
                End If
                Exit Sub
            End If
            For Each item As ListViewItem In ListView1.Items
                If item.Text = ComboBox1.Text Then
                    If idioma = "English" Then
                        MsgBox("The Account is Already in the Group", MsgBoxStyle.Critical, "Error")
                    Else
                        MsgBox("La Cuenta ya Pertenece al Grupo", MsgBoxStyle.Critical, "Error")
                    End If
                    Exit Sub
                End If
            Next
            comando_sql("insert into grupos1 (id_grupo, cuenta_mst) select id, ? from grupos where nombre = ?", Label1.Text, ComboBox1.Text).Execute()
            If idioma = "English" Then
                hist_aud(Label1.Text, "001", "CONFIGURATION CHANGE", "ADD GROUP " & ComboBox1.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            Else
                hist_aud(Label1.Text, "001", "CAMBIO CONFIGURACION", "AGREGA GRUPO " & ComboBox1.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            End If
            actualiza_lv1()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            If ListView1.SelectedItems.Count = 0 Then
                If idioma = "English" Then
                    MsgBox("Choose a Group to Remove", MsgBoxStyle.Critical, "Error")
                Else
                    MsgBox("Elija un Grupo para Quitar", MsgBoxStyle.Critical, "Error")
                End If
                Exit Sub
            End If
            comando_sql("delete from grupos1 where id = ? and cuenta_mst = ?", ListView1.FocusedItem.SubItems(2).Text, Label1.Text).Execute()
            If idioma = "English" Then
                hist_aud(Label1.Text, "001", "CONFIGURATION CHANGE", "REMOVE GROUP " & ListView1.FocusedItem.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            Else
                hist_aud(Label1.Text, "001", "CAMBIO CONFIGURACION", "QUITA GRUPO " & ListView1.FocusedItem.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            End If
            actualiza_lv1()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub
End Class

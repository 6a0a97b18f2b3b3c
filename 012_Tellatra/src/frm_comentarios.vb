''' <summary>
''' The stock comments (comentarios rows of estacion '0', text in comentario1) that frm_coment
''' offers the operator while attending an alarm.
''' </summary>
Public Class frm_comentarios
    Dim lengua As New lenguaje

    Private Function comando_sql(ByVal sql As String, ByVal ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, valor))
        Next
        Return cmd
    End Function

    Private Sub frm_comentarios_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_comentario()
        TextBox1.Text = ""
        actualiza_lv1()
    End Sub

    Private Sub actualiza_lv1()
        Try
            ListView1.Items.Clear()
            Dim rst As New ADODB.Recordset
            rst.Open("select * from comentarios where estacion = '0' order by comentario1", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do Until rst.EOF
                If rst.Fields("comentario1").Value.ToString <> "" Then
                    ListView1.Items.Add(rst.Fields("comentario1").Value.ToString).Tag = rst.Fields("id").Value.ToString
                End If
                rst.MoveNext()
            Loop
            rst.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            If TextBox1.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter the Comment", MsgBoxStyle.Critical, "Error")
                Else
                    MsgBox("Ingrese el Comentario", MsgBoxStyle.Critical, "Error")
                End If
                Exit Sub
            End If
            comando_sql("insert into comentarios (comentario1, estacion) values (?, '0')", TextBox1.Text).Execute()
            TextBox1.Text = ""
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
                    MsgBox("Choose a Comment to Delete", MsgBoxStyle.Critical, "Error")
                Else
                    MsgBox("Elija un Comentario para Eliminar", MsgBoxStyle.Critical, "Error")
                End If
                Exit Sub
            End If
            comando_sql("delete from comentarios where id = ?", ListView1.FocusedItem.Tag).Execute()
            actualiza_lv1()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        TextBox1.Text = valida_textbox(TextBox1.Text)
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub
End Class

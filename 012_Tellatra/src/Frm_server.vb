''' <summary>
''' Settings of the MySQL server (serv_com in the local settings store): server, user, password, port
''' and language. frmpass opens it when serv_com has no complete row, and from its right-click menu.
''' The row is written through server_rst, whose current row every connection reads.
''' </summary>
Public Class Frm_server
    Dim lengua As New lenguaje

    Private Sub Frm_server_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        lengua.lgj_frm_server()
        Try
            TextBox1.Text = ""
            TextBox2.Text = ""
            TextBox3.Text = ""
            TextBox4.Text = ""
            ComboBox1.Text = idioma
            If server_rst.State = ADODB.ObjectStateEnum.adStateClosed Then
                server_rst.Open("select * from serv_com", serv_cn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            End If
            If server_rst.EOF = False Then
                TextBox1.Text = server_rst.Fields("campo_srv").Value.ToString
                TextBox2.Text = server_rst.Fields("campo_usr").Value.ToString
                TextBox3.Text = server_rst.Fields("campo_psw").Value.ToString
                TextBox4.Text = server_rst.Fields("campo_port").Value.ToString
                If server_rst.Fields("lenguaje").Value.ToString <> "" Then
                    ComboBox1.Text = server_rst.Fields("lenguaje").Value.ToString
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Try
            ' An empty store gets its first row; otherwise the current row is changed.
            If server_rst.EOF Then
                server_rst.AddNew()
            End If
            server_rst.Fields("campo_srv").Value = TextBox1.Text
            server_rst.Fields("campo_usr").Value = TextBox2.Text
            server_rst.Fields("campo_psw").Value = TextBox3.Text
            server_rst.Fields("campo_port").Value = TextBox4.Text
            server_rst.Fields("lenguaje").Value = ComboBox1.Text
            server_rst.Update()
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub
End Class

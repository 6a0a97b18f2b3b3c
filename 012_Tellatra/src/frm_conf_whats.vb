''' <summary>
''' The Telegram/WhatsApp service's settings, the single whats_cfg row it reads when it starts:
''' empresa heads the messages, password is the Telegram bot token, url_cam the cameras' address,
''' url_svr..url_svr7 the WhatsApp relay servers, url_svr_api, token_whats and nm_template_api the
''' WhatsApp Cloud API.
''' </summary>
Public Class frm_conf_whats
    ReadOnly columnas() As String = {"empresa", "password", "url_cam", "url_svr", "url_svr1", "url_svr2", "url_svr3", "url_svr4", "url_svr5", "url_svr6", "url_svr7", "url_svr_api", "token_whats", "nm_template_api"}

    Private Function caja(ByVal i As Integer) As TextBox
        Return Me.Controls("TextBox" & (i + 1))
    End Function

    Private Sub frm_conf_whats_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Dim rst As New ADODB.Recordset
            rst.Open("select * from whats_cfg", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            For i As Integer = 0 To columnas.Length - 1
                caja(i).Text = If(rst.EOF, "", rst.Fields(columnas(i)).Value.ToString)
            Next
            rst.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            Dim rst As New ADODB.Recordset
            rst.Open("select * from whats_cfg", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Dim vacia As Boolean = rst.EOF
            rst.Close()
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = dbs
            If vacia Then
                cmd.CommandText = "insert into whats_cfg (empresa,password,url_cam,url_svr,url_svr1,url_svr2,url_svr3,url_svr4,url_svr5,url_svr6,url_svr7,url_svr_api,token_whats,nm_template_api) values (?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            Else
                cmd.CommandText = "update whats_cfg set empresa = ?, password = ?, url_cam = ?, url_svr = ?, url_svr1 = ?, url_svr2 = ?, url_svr3 = ?, url_svr4 = ?, url_svr5 = ?, url_svr6 = ?, url_svr7 = ?, url_svr_api = ?, token_whats = ?, nm_template_api = ?"
            End If
            For i As Integer = 0 To columnas.Length - 1
                cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(caja(i).Text)), caja(i).Text))
            Next
            cmd.Execute()
            If idioma = "English" Then
                hist_aud("0000", "001", "CONFIGURATION CHANGE", "MODIFY WHATSAPP TELEGRAM", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            Else
                hist_aud("0000", "001", "CAMBIO CONFIGURACION", "MODIFICA WHATSAPP TELEGRAM", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            End If
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub frm_conf_whats_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub
End Class

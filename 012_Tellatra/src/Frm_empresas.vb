''' <summary>
''' The monitoring companies (empresas): name and contacts, the account range cta_ini..cta_fin whose
''' events the event service forwards to forwarding, the WhatsApp number and Telegram token the
''' Telegram service sends with, and the mail server the mail service sends the company's mail
''' through (tls_mail_emp "True"/"False"). Picking a company in the list loads it; Nuevo starts a new one.
''' </summary>
Public Class Frm_empresas
    ReadOnly columnas() As String = {"nombre", "correo", "telefono", "cta_ini", "cta_fin", "forwarding", "whats_emp", "tk_telegram_emp", "mail_add_emp", "mail_port_emp", "user_mail_emp", "pass_mail_emp", "account_mail_emp", "nm_emp_mail_emp", "msj_txt_mail_emp"}
    Dim id_empresa As String = ""

    Private Function caja(ByVal i As Integer) As TextBox
        Return Me.Controls("TextBox" & (i + 1))
    End Function

    Private Sub Frm_empresas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Button2_Click(Button2, EventArgs.Empty)
        actualiza_lv1()
    End Sub

    Private Sub actualiza_lv1()
        Try
            ListView1.Items.Clear()
            Dim rec As New ADODB.Recordset
            rec.Open("select id, nombre from empresas order by nombre", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While rec.EOF = False
                ListView1.Items.Add(rec.Fields("id").Value.ToString).SubItems.Add(rec.Fields("nombre").Value.ToString)
                rec.MoveNext()
            Loop
            rec.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub ListView1_Click(sender As Object, e As EventArgs) Handles ListView1.Click
        Try
            If ListView1.FocusedItem Is Nothing Then Exit Sub
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = dbs
            cmd.CommandText = "select * from empresas where id = ?"
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 4, CInt(ListView1.FocusedItem.Text)))
            Dim rec As New ADODB.Recordset
            rec.Open(cmd, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rec.EOF Then
                id_empresa = rec.Fields("id").Value.ToString
                For i As Integer = 0 To columnas.Length - 1
                    caja(i).Text = rec.Fields(columnas(i)).Value.ToString
                Next
                CheckBox1.Checked = (rec.Fields("tls_mail_emp").Value.ToString = "True")
            End If
            rec.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            If TextBox1.Text = "" Then Exit Sub
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = dbs
            If id_empresa = "" Then
                cmd.CommandText = "insert into empresas (nombre,correo,telefono,cta_ini,cta_fin,forwarding,whats_emp,tk_telegram_emp,mail_add_emp,mail_port_emp,user_mail_emp,pass_mail_emp,account_mail_emp,nm_emp_mail_emp,msj_txt_mail_emp,tls_mail_emp) values (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            Else
                cmd.CommandText = "update empresas set nombre = ?, correo = ?, telefono = ?, cta_ini = ?, cta_fin = ?, forwarding = ?, whats_emp = ?, tk_telegram_emp = ?, mail_add_emp = ?, mail_port_emp = ?, user_mail_emp = ?, pass_mail_emp = ?, account_mail_emp = ?, nm_emp_mail_emp = ?, msj_txt_mail_emp = ?, tls_mail_emp = ? where id = ?"
            End If
            For i As Integer = 0 To columnas.Length - 1
                cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(caja(i).Text)), caja(i).Text))
            Next
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 10, CStr(CheckBox1.Checked)))
            If id_empresa <> "" Then cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 4, CInt(id_empresa)))
            cmd.Execute()
            If idioma = "English" Then
                hist_aud("0000", "001", "CONFIGURATION CHANGE", "MODIFY COMPANY " & TextBox1.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            Else
                hist_aud("0000", "001", "CAMBIO CONFIGURACION", "MODIFICA EMPRESA " & TextBox1.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            End If
            Button2_Click(Button2, EventArgs.Empty)
            actualiza_lv1()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        id_empresa = ""
        For i As Integer = 0 To columnas.Length - 1
            caja(i).Text = ""
        Next
        CheckBox1.Checked = False
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub Frm_empresas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub
End Class

''' <summary>
''' The signed-in operator (Frmmon.Label4 holds operador.indice) changes the own password. Passwords
''' are upper case, as the login types them.
''' </summary>
Public Class frm_chpass
    Dim lengua As New lenguaje

    Private Sub frm_chpass_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_chpass()
        TextBox1.Text = ""
        TextBox2.Text = ""
        TextBox3.Text = ""
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = dbs
            cmd.CommandText = "select * from operador where indice = ?"
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 4, CInt(Val(Frmmon.Label4.Text))))
            Dim rst As New ADODB.Recordset
            rst.Open(cmd, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Dim anterior As Boolean = Not rst.EOF AndAlso rst.Fields("pasword").Value.ToString = TextBox1.Text
            rst.Close()
            If Not anterior Then
                MsgBox(If(idioma = "English", "Wrong password", "Contraseña incorrecta"), vbExclamation, "TellaTra")
                Exit Sub
            End If
            If TextBox2.Text = "" Or TextBox2.Text <> TextBox3.Text Then
                MsgBox(If(idioma = "English", "The new password and its confirmation differ", "La contraseña nueva y su confirmación no coinciden"), vbExclamation, "TellaTra")
                Exit Sub
            End If
            cmd = New ADODB.Command
            cmd.ActiveConnection = dbs
            cmd.CommandText = "update operador set pasword = ? where indice = ?"
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, TextBox2.Text))
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 4, CInt(Val(Frmmon.Label4.Text))))
            cmd.Execute()
            If idioma = "English" Then
                hist_aud("0000", "001", "CONFIGURATION CHANGE", "CHANGE OF PASSWORD", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            Else
                hist_aud("0000", "001", "CAMBIO CONFIGURACION", "CAMBIO DE CONTRASEÑA", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            End If
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class

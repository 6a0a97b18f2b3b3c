''' <summary>
''' The administration contacts (the single row of administracion) that frm_opclient and frm_desh
''' notify when an account is created, deleted or disabled. Saved on leaving the screen.
''' </summary>
Public Class frm_admin
    Dim lengua As New lenguaje

    Private Sub frm_admin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_admin()
        Try
            TextBox1.Text = ""
            TextBox2.Text = ""
            TextBox3.Text = ""
            Dim rst As New ADODB.Recordset
            rst.Open("select * from administracion", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rst.EOF Then
                TextBox1.Text = rst.Fields("correo").Value.ToString
                TextBox2.Text = rst.Fields("sms").Value.ToString
                TextBox3.Text = rst.Fields("telegram").Value.ToString
            End If
            rst.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub frm_admin_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = dbs
            cmd.CommandText = "insert into administracion (correo, sms, telegram) values (?, ?, ?)"
            For Each caja As TextBox In {TextBox1, TextBox2, TextBox3}
                cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, caja.Text))
            Next
            dbs.Execute("delete from administracion")
            cmd.Execute()
            If idioma = "English" Then
                hist_aud("0000", "001", "CONFIGURATION CHANGE", "MODIFY ADMINISTRATION", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            Else
                hist_aud("0000", "001", "CAMBIO CONFIGURACION", "MODIFICA ADMINISTRACION", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged, TextBox2.TextChanged, TextBox3.TextChanged
        CType(sender, TextBox).Text = valida_textbox(CType(sender, TextBox).Text)
    End Sub
End Class

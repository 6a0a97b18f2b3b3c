''' <summary>
''' The internet receiver's port (puerto_t of the first puerto_internet row). Salir saves it and closes.
''' </summary>
Public Class frm_conf_internet
    Dim lengua As New lenguaje

    Private Sub frm_conf_internet_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_conf_internet()
        Try
            Dim rst As New ADODB.Recordset
            rst.Open("select * from puerto_internet", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            TextBox1.Text = If(rst.EOF, "", rst.Fields("puerto_t").Value.ToString)
            rst.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Try
            Dim rst As New ADODB.Recordset
            rst.Open("select * from puerto_internet", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Dim vacia As Boolean = rst.EOF
            rst.Close()
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = dbs
            cmd.CommandText = If(vacia, "insert into puerto_internet (puerto_t) values (?)", "update puerto_internet set puerto_t = ?")
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 10, TextBox1.Text))
            cmd.Execute()
            If idioma = "English" Then
                hist_aud("0000", "001", "CONFIGURATION CHANGE", "MODIFY INTERNET RECEIVER", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            Else
                hist_aud("0000", "001", "CAMBIO CONFIGURACION", "MODIFICA RECEIBER INTERNET", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
        Me.Close()
    End Sub

    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        e.Handled = Not (Char.IsDigit(e.KeyChar) Or Char.IsControl(e.KeyChar))
    End Sub

    Private Sub frm_conf_internet_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub
End Class

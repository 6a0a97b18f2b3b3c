''' <summary>
''' The two IP receivers of the first puerto_ip row, as the receiver service reads them: IP 1 is ip1..ip4 with
''' puerto, IP 2 is ip5..ip8 with puerto1 (one box per octet). Salir saves the row and closes.
''' </summary>
Public Class frm_conf_rec_ip
    Dim lengua As New lenguaje
    ReadOnly columnas() As String = {"ip1", "ip2", "ip3", "ip4", "puerto", "ip5", "ip6", "ip7", "ip8", "puerto1"}

    Private Sub frm_conf_rec_ip_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_conf_rec_ip()
        Try
            Dim rst As New ADODB.Recordset
            rst.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            For i As Integer = 0 To 9
                Me.Controls("TextBox" & (i + 1)).Text = If(rst.EOF, "", rst.Fields(columnas(i)).Value.ToString)
            Next
            rst.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Try
            Dim rst As New ADODB.Recordset
            rst.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rst.EOF Then dbs.Execute("insert into puerto_ip (puerto) values (null)")
            rst.Close()
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = dbs
            cmd.CommandText = "update puerto_ip set ip1 = ?, ip2 = ?, ip3 = ?, ip4 = ?, puerto = ?, ip5 = ?, ip6 = ?, ip7 = ?, ip8 = ?, puerto1 = ?"
            For i As Integer = 0 To 9
                Dim valor As String = Me.Controls("TextBox" & (i + 1)).Text
                cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
            Next
            cmd.Execute()
            If idioma = "English" Then
                hist_aud("0000", "001", "CONFIGURATION CHANGE", "MODIFY IP RECEIVER", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            Else
                hist_aud("0000", "001", "CAMBIO CONFIGURACION", "MODIFICA RECEIBER IP", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
        Me.Close()
    End Sub

    ' Octets and ports are digits only.
    Private Sub TextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress, TextBox2.KeyPress, TextBox3.KeyPress, TextBox4.KeyPress, TextBox5.KeyPress, TextBox6.KeyPress, TextBox7.KeyPress, TextBox8.KeyPress, TextBox9.KeyPress, TextBox10.KeyPress
        e.Handled = Not (Char.IsDigit(e.KeyChar) Or Char.IsControl(e.KeyChar))
    End Sub

    Private Sub frm_conf_rec_ip_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub
End Class

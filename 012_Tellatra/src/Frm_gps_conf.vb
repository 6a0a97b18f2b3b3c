''' <summary>
''' The GPS receiver's listening ports: puerto_ebs and puerto_sky of the first puerto_ip_gps row, which
''' the Receiber IP GPS service listens on (an empty port is not listened on).
''' </summary>
Public Class Frm_gps_conf

    Private Sub Frm_gps_conf_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            TextBox1.Text = ""
            TextBox2.Text = ""
            Dim rst As New ADODB.Recordset
            rst.Open("select * from puerto_ip_gps", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rst.EOF Then
                TextBox1.Text = rst.Fields("puerto_ebs").Value.ToString
                TextBox2.Text = rst.Fields("puerto_sky").Value.ToString
            End If
            rst.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            Dim rst As New ADODB.Recordset
            rst.Open("select * from puerto_ip_gps", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Dim vacia As Boolean = rst.EOF
            rst.Close()
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = dbs
            cmd.CommandText = If(vacia, "insert into puerto_ip_gps (puerto_ebs, puerto_sky) values (?, ?)", "update puerto_ip_gps set puerto_ebs = ?, puerto_sky = ?")
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 20, TextBox1.Text))
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 20, TextBox2.Text))
            cmd.Execute()
            If idioma = "English" Then
                hist_aud("0000", "001", "CONFIGURATION CHANGE", "MODIFY GPS RECEIVER", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            Else
                hist_aud("0000", "001", "CAMBIO CONFIGURACION", "MODIFICA RECEIBER GPS", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            End If
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ' Ports are digits only.
    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress, TextBox2.KeyPress
        e.Handled = Not (Char.IsDigit(e.KeyChar) Or Char.IsControl(e.KeyChar))
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub Frm_gps_conf_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub
End Class

''' <summary>
''' The IP addresses the control service pings: one polling row per account (cuenta, ip1..ip4 and
''' activo "True"/"False"). Picking a row in the list loads it for editing.
''' </summary>
Public Class frm_polling
    Dim lengua As New lenguaje

    Private Sub frm_polling_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_polling()
        actualiza_lv1()
    End Sub

    Private Function crea_comando(ByVal sql As String, ByVal ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter(, ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
        Next
        Return cmd
    End Function

    Private Sub actualiza_lv1()
        Try
            ListView1.Items.Clear()
            Dim rec As New ADODB.Recordset
            rec.Open("select * from polling order by cuenta", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While rec.EOF = False
                Dim agregar As ListViewItem = ListView1.Items.Add(rec.Fields("cuenta").Value.ToString)
                agregar.SubItems.Add(rec.Fields("ip1").Value.ToString & "." & rec.Fields("ip2").Value.ToString & "." & rec.Fields("ip3").Value.ToString & "." & rec.Fields("ip4").Value.ToString)
                agregar.SubItems.Add(rec.Fields("activo").Value.ToString)
                rec.MoveNext()
            Loop
            rec.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            If TextBox1.Text = "" Or TextBox2.Text = "" Or TextBox3.Text = "" Or TextBox4.Text = "" Or TextBox5.Text = "" Then Exit Sub
            Dim rec As New ADODB.Recordset
            rec.Open(crea_comando("select * from polling where cuenta = ?", TextBox1.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Dim existe As Boolean = Not rec.EOF
            rec.Close()
            If existe Then
                crea_comando("update polling set ip1 = ?, ip2 = ?, ip3 = ?, ip4 = ?, activo = ? where cuenta = ?", TextBox2.Text, TextBox3.Text, TextBox4.Text, TextBox5.Text, CStr(CheckBox1.Checked), TextBox1.Text).Execute()
            Else
                crea_comando("insert into polling (ip1, ip2, ip3, ip4, activo, cuenta) values (?, ?, ?, ?, ?, ?)", TextBox2.Text, TextBox3.Text, TextBox4.Text, TextBox5.Text, CStr(CheckBox1.Checked), TextBox1.Text).Execute()
            End If
            If idioma = "English" Then
                hist_aud(TextBox1.Text, "001", "CONFIGURATION CHANGE", "MODIFY IP POLLING", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            Else
                hist_aud(TextBox1.Text, "001", "CAMBIO CONFIGURACION", "MODIFICA POLLING IP", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            End If
            actualiza_lv1()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        TextBox1.Text = ""
        TextBox2.Text = ""
        TextBox3.Text = ""
        TextBox4.Text = ""
        TextBox5.Text = ""
        CheckBox1.Checked = True
    End Sub

    Private Sub ListView1_Click(sender As Object, e As EventArgs) Handles ListView1.Click
        If ListView1.FocusedItem Is Nothing Then Exit Sub
        TextBox1.Text = ListView1.FocusedItem.Text
        Dim ip() As String = ListView1.FocusedItem.SubItems(1).Text.Split("."c)
        TextBox2.Text = ip(0)
        TextBox3.Text = ip(1)
        TextBox4.Text = ip(2)
        TextBox5.Text = ip(3)
        CheckBox1.Checked = (ListView1.FocusedItem.SubItems(2).Text = "True")
    End Sub

    ' The address parts are digits only.
    Private Sub TextBox2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox2.KeyPress, TextBox3.KeyPress, TextBox4.KeyPress, TextBox5.KeyPress
        e.Handled = Not (Char.IsDigit(e.KeyChar) Or Char.IsControl(e.KeyChar))
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub frm_polling_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub
End Class

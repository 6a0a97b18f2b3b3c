''' <summary>
''' The GPRS receiver's frame layout, in the first puerto_gprs row: port, start and end characters, where the
''' account (4 characters), event, partition and user/zone stand in the frame and how long each is, and how the
''' receiver answers (resp_total / resp_ack). Salir saves the row and closes.
''' </summary>
Public Class frm_conf_rec_gprs
    Dim lengua As New lenguaje
    ReadOnly columnas() As String = {"puerto_t", "ini_t", "cta_t", "evt_t", "evt_t_can", "part_t", "part_t_can", "uz_t", "uz_t_can", "evt_tu", "evt_tu_can", "fin_t"}

    Private Sub frm_conf_rec_gprs_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_conf_rec_gprs()
        Try
            Dim rst As New ADODB.Recordset
            rst.Open("select * from puerto_gprs", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            For i As Integer = 0 To columnas.Length - 1
                Me.Controls.Find("TextBox" & (i + 1), True)(0).Text = If(rst.EOF, "", rst.Fields(columnas(i)).Value.ToString)
            Next
            RadioButton1.Checked = Not rst.EOF AndAlso rst.Fields("resp_total").Value.ToString = "True"
            RadioButton2.Checked = Not rst.EOF AndAlso rst.Fields("resp_ack").Value.ToString = "True"
            rst.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Try
            Dim rst As New ADODB.Recordset
            rst.Open("select * from puerto_gprs", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rst.EOF Then dbs.Execute("insert into puerto_gprs (puerto_t) values (null)")
            rst.Close()
            Dim valores As New List(Of String)
            For i As Integer = 0 To columnas.Length - 1
                valores.Add(Me.Controls.Find("TextBox" & (i + 1), True)(0).Text)
            Next
            valores.Add(CStr(RadioButton1.Checked))
            valores.Add(CStr(RadioButton2.Checked))
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = dbs
            cmd.CommandText = "update puerto_gprs set " & String.Join(" = ?, ", columnas) & " = ?, resp_total = ?, resp_ack = ?"
            For Each valor As String In valores
                cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
            Next
            cmd.Execute()
            If idioma = "English" Then
                hist_aud("0000", "001", "CONFIGURATION CHANGE", "MODIFY GPRS RECEIVER", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            Else
                hist_aud("0000", "001", "CAMBIO CONFIGURACION", "MODIFICA RECEIBER GPRS", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
        Me.Close()
    End Sub

    Private Sub frm_conf_rec_gprs_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub
End Class

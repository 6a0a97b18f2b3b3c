''' <summary>
''' Finds the alarm delegates (usuarios) whose name contains the criterion or whose code (clave) is
''' the criterion, and shows one at a time with its account and partition; Siguiente shows the next.
''' </summary>
Public Class frm_bscUsr
    Dim lengua As New lenguaje
    Dim rst_usr As ADODB.Recordset

    Private Sub frm_bscUsr_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_bscusr()
        TextBox1.Text = ""
        muestra()
    End Sub

    Private Sub muestra()
        Dim datos() As String = {"", "", "", "", "", "", ""}
        If rst_usr IsNot Nothing AndAlso rst_usr.State > 0 AndAlso Not rst_usr.EOF Then
            datos = {rst_usr.Fields("clave").Value.ToString, rst_usr.Fields("cuenta_mst").Value.ToString, rst_usr.Fields("nom_cuenta").Value.ToString, rst_usr.Fields("num_part").Value.ToString, rst_usr.Fields("particion").Value.ToString, rst_usr.Fields("usr").Value.ToString, rst_usr.Fields("nombre").Value.ToString}
        End If
        For i As Integer = 0 To 6
            Me.Controls("TextBox" & (i + 2)).Text = datos(i)
        Next
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            If rst_usr IsNot Nothing AndAlso rst_usr.State > 0 Then rst_usr.Close()
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = dbs
            cmd.CommandText = "select * from usuarios where nombre like ? or clave = ? order by cuenta_mst, num_part, usr"
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Len(TextBox1.Text) + 2, "%" & TextBox1.Text & "%"))
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(TextBox1.Text)), TextBox1.Text))
            rst_usr = New ADODB.Recordset
            rst_usr.Open(cmd, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
            muestra()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If rst_usr Is Nothing OrElse rst_usr.State = ADODB.ObjectStateEnum.adStateClosed OrElse rst_usr.EOF Then Exit Sub
        rst_usr.MoveNext()
        muestra()
    End Sub

    Private Sub frm_bscUsr_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If rst_usr IsNot Nothing AndAlso rst_usr.State > 0 Then rst_usr.Close()
        rst_usr = Nothing
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub frm_bscUsr_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub
End Class

''' <summary>
''' Shows the procedure of the event being attended (temporales.procedimiento, handed on by frm_events).
''' </summary>
Public Class Frm_procedimiento_evt
    Dim lengua As New lenguaje

    Public Sub carga_procedimeinto(procedimiento As String)
        TextBox1.Text = procedimiento
    End Sub

    Private Sub Frm_procedimiento_evt_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_procedimiento()
        TextBox1.SelectionLength = 0
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub
End Class

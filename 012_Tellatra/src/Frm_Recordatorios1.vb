''' <summary>
''' The reminders of the account that are due, as Frmmon.carga_recordatorio leaves them in TextBox1; frm_events
''' shows it when Frmmon.frm_rec = 1.
''' </summary>
Public Class Frm_Recordatorios1
    Dim lengua As New lenguaje

    Private Sub Frm_Recordatorios1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_recordatprios1()
        TextBox1.SelectionLength = 0
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub
End Class

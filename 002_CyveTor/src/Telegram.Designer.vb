' The service's designer part (entry point and InitializeComponent); the service name is the
' installer's (ProjectInstaller.Designer.vb).
Partial Class Telegram

    ' Punto de entrada principal del proceso
    <MTAThread()>
    Public Shared Sub Main()
        System.ServiceProcess.ServiceBase.Run(New System.ServiceProcess.ServiceBase() {New Telegram})
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.ServiceName = "CyveTor"
    End Sub

End Class

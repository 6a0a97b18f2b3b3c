Namespace My
    ' Start of the GPS map: the application framework (MyType WindowsForms) runs frm_gpsMap as main form;
    ' 012 starts the program as Rastreador_GPS_Gmap_Tellatra.exe "6" (the argument is not read).
    Partial Friend Class MyApplication
        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = False
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Rastreador_GPS_Gmap_Tellatra.frm_gpsMap
        End Sub
    End Class
End Namespace

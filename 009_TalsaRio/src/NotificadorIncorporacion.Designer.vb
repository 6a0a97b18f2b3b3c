<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NotificadorIncorporacion
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents MSWinsockControl As AxMSWinsockLib.AxMSWinsock
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NotificadorIncorporacion))
        Me.MSWinsockControl = New AxMSWinsockLib.AxMSWinsock()
        CType(Me.MSWinsockControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MSWinsockControl
        '
        Me.MSWinsockControl.Enabled = True
        Me.MSWinsockControl.Location = New System.Drawing.Point(40, 39)
        Me.MSWinsockControl.Name = "MSWinsockControl"
        Me.MSWinsockControl.OcxState = CType(resources.GetObject("MSWinsockControl.OcxState"), System.Windows.Forms.AxHost.State)
        Me.MSWinsockControl.Size = New System.Drawing.Size(96, 32)
        Me.MSWinsockControl.TabIndex = 0
        '
        'NotificadorIncorporacion
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(176, 110)
        Me.Controls.Add(Me.MSWinsockControl)
        Me.Name = "NotificadorIncorporacion"
        Me.Text = "Notificador Incorporación"
        CType(Me.MSWinsockControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class

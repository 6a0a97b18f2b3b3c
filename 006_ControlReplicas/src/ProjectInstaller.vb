Imports System.ComponentModel
Imports System.Configuration.Install

''' <summary>
''' RunInstaller(True) lets installer tools discover this class and register the service.
''' </summary>
<RunInstaller(True)> Public Class ProjectInstaller
    Inherits System.Configuration.Install.Installer

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs in Finally so the base installer is disposed even if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Friend WithEvents ServiceProcessInstaller1 As System.ServiceProcess.ServiceProcessInstaller
    Friend WithEvents ServiceInstaller1 As System.ServiceProcess.ServiceInstaller

    ''' <summary>
    ''' The service is registered under LocalSystem with start type Disabled, so it cannot start
    ''' until that start type is changed.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ServiceProcessInstaller1 = New System.ServiceProcess.ServiceProcessInstaller()
        Me.ServiceInstaller1 = New System.ServiceProcess.ServiceInstaller()
        '
        'ServiceProcessInstaller1
        '
        Me.ServiceProcessInstaller1.Account = System.ServiceProcess.ServiceAccount.LocalSystem
        Me.ServiceProcessInstaller1.Password = Nothing
        Me.ServiceProcessInstaller1.Username = Nothing
        '
        'ServiceInstaller1
        '
        Me.ServiceInstaller1.Description = "Control Replicador Tellatra"
        Me.ServiceInstaller1.DisplayName = "Tellatra Controlator Replica Tellatra"
        Me.ServiceInstaller1.ServiceName = "TellatraCtrReplicTellatra"
        Me.ServiceInstaller1.StartType = System.ServiceProcess.ServiceStartMode.Disabled
        '
        'ProjectInstaller
        '
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.ServiceProcessInstaller1, Me.ServiceInstaller1})

    End Sub

End Class

Imports System.ServiceProcess
Imports System.Threading
Imports System.Globalization

''' <summary>
''' Windows service "Tellatra Eventos": once MySQL answers it opens the tellatra database, keeps
''' fecha_mon and hora_mon current and starts the loop that takes the receivers' frames from
''' receiber_serial (Receiber.lee_receiber_serial).
''' </summary>
Public Class Tellatra_Eventos
    Inherits System.ServiceProcess.ServiceBase
    Dim tiempo_th As Thread
    Dim receiber_th As Thread

    Public Sub New()
        Me.ServiceName = "Tellatra Eventos"
        If Not System.Diagnostics.EventLog.SourceExists(Module1.EventLogSource) Then
            System.Diagnostics.EventLog.CreateEventSource(Module1.EventLogSource, Module1.EventLogName)
        End If
        Module1.eventlog_control.Source = Module1.EventLogSource
    End Sub

    ''' <summary>
    ''' Retries every 10 s until valida_service is true and server_rst is closed, then loads the
    ''' settings, opens tellatra and starts the workers once.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args As String())
        CultureInfo.DefaultThreadCurrentCulture = New CultureInfo("es-ES")
        CultureInfo.DefaultThreadCurrentUICulture = New CultureInfo("es-ES")
        Try
            eventlog_control.WriteEntry("In OnStart")
            While True
                If valida_service() = True AndAlso server_rst.State = ADODB.ObjectStateEnum.adStateClosed Then
                    base_dat()
                    base_datver()
                    dbs = New ADODB.Connection
                    If carga_db(dbs, "tellatra") = False Then
                        Exit While
                    End If
                    fecha_mon = Format(Now, "dd/MM/yyyy")
                    hora_mon = Format(Now, "HH:mm:ss")
                    tiempo_th = New Thread(AddressOf tiempo)
                    tiempo_th.IsBackground = True
                    tiempo_th.Start()
                    receiber_th = New Thread(AddressOf lee_receiber_serial)
                    receiber_th.IsBackground = True
                    receiber_th.Start()
                    eventlog_control.WriteEntry("Base Datos Tellatra Cargada")
                    Exit While
                Else
                    Thread.Sleep(10000)
                End If
            End While
        Catch ex As Exception
            Module1.errors_log(ex.Message, "Servicio Eventos - Tellatra_Eventos - OnStart")
            Err.Clear()
            eventlog_control.WriteEntry("Fallo de Inicio - " & ubicacion & ex.Message)
        End Try
    End Sub

    Protected Overrides Sub OnStop()
        Try
            eventlog_control.WriteEntry("In OnStop")
            If dbs IsNot Nothing AndAlso dbs.State > 0 Then dbs.Close()
            If base_ver IsNot Nothing AndAlso base_ver.State > 0 Then base_ver.Close()
            If server_rst IsNot Nothing AndAlso server_rst.State > 0 Then server_rst.Close()
            If serv_cn IsNot Nothing AndAlso serv_cn.State > 0 Then serv_cn.Close()
        Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry("Error Detener Servicio")
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes fecha_mon (dd/MM/yyyy) and hora_mon (HH:mm:ss) once per second.
    ''' </summary>
    Private Sub tiempo()
        While True
            fecha_mon = Format(Now, "dd/MM/yyyy")
            hora_mon = Format(Now, "HH:mm:ss")
            Thread.Sleep(1000)
        End While
    End Sub

    <MTAThread()>
    Public Shared Sub Main()
        System.ServiceProcess.ServiceBase.Run(New System.ServiceProcess.ServiceBase() {New Tellatra_Eventos})
    End Sub
End Class

' Runs a Windows service that waits for valida_service to pass, then loads settings from a local
' Jet file and the main database. It starts the EBS and SKY listeners and two worker threads.
' carga_ip requeries the first row of puerto_ip_gps every second and raises a failure event,
' restarting the listener, when a port's counter passes 30. contador_db inserts a heartbeat row
' every 10 seconds. The threads share dbs, rst_rec_ip_ebs, the counters, idioma and replica, and
' rst_rec_ip_ebs must be open before carga_ip starts.
Imports System.ServiceProcess
Imports System.ComponentModel
Imports System.Threading
Imports System.Configuration.Install
Imports System.Globalization


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class Service1
    Inherits System.ServiceProcess.ServiceBase




    ''' <summary>
    ''' Registers the event log source on first run, before assigning it as the component's Source,
    ''' so later WriteEntry calls have a registered source. Any failure, for example lacking rights
    ''' to create the source, is only written through errors_log and construction still completes.
    ''' </summary>
    Public Sub New()

    Try
        InitializeComponent()
        If Not EventLog.SourceExists(EventLogSource) Then
            EventLog.CreateEventSource(EventLogSource, EventLogName)
        End If
        eventlog_Ip_Gps.Source = EventLogSource

    Catch ex As Exception
        errors_log(ex.Message, "Error Servicios Receiber IP GPS - New ")
        Err.Clear()
    End Try
End Sub


    ''' <summary>
    ''' Source and log names used for the custom event log, both when creating it and when writing
    ''' to it.
    ''' </summary>
    Public Const EventLogSource As String = "ReceIpGps_Tellatra_Source"
    Public Const EventLogName As String = "ReceIpGps_Tellatra_Log"

    ''' <summary>
    ''' References to the worker threads. OnStop sets them to Nothing without joining, so the
    ''' threads keep running until the process is killed.
    ''' </summary>
    Private thread_carga_ip As System.Threading.Thread
    Private thread_contador As System.Threading.Thread

    ''' <summary>
    ''' Sets es-ES as the default culture so threads started afterwards, including both workers,
    ''' parse and format under it.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        System.Globalization.CultureInfo.DefaultThreadCurrentCulture = New System.Globalization.CultureInfo("es-ES")
        System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = New System.Globalization.CultureInfo("es-ES")
        Try

            ' OnStart does not return until valida_service returns True, checking every 10
            ' seconds. Once it passes, the loop exits even if base_dat or carga_db fails, leaving
            ' the service running with no workers.
            While 1 = 1
                If valida_service() = True Then

                    If base_dat() = True Then
                        If carga_db(dbs, "tellatra") = True Then
                            ' Only the first app_ext_web row is read. app_ext_bol becomes True
                            ' only when address is non-empty and enable converts to True, and it
                            ' is never set to False here. An enable value CBool cannot convert
                            ' throws to the outer catch, aborting the rest of startup.
                            Dim rst_app_web As New ADODB.Recordset
                            rst_app_web.Open("select * from app_ext_web", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rst_app_web.EOF = False Then
                                If IsDBNull(rst_app_web.Fields("address").Value) = False AndAlso IsDBNull(rst_app_web.Fields("enable").Value) = False Then
                                    If rst_app_web.Fields("address").Value.ToString <> "" AndAlso CBool(rst_app_web.Fields("enable").Value.ToString) = True Then
                                        app_ext_bol = True
                                    End If
                                End If
                            End If
                            rst_app_web.Close()
                            rst_app_web = Nothing
                            ' This recordset stays open for the life of the service; carga_ip
                            ' requeries it each pass and OnStop closes it.
                            rst_rec_ip_ebs = New ADODB.Recordset
                            rst_rec_ip_ebs.Open("select * from puerto_ip_gps", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                            ' Listeners start before the watchdog thread so its counters refer to
                            ' running connections.
                            inicia_comm()
                            thread_carga_ip = New System.Threading.Thread(AddressOf carga_ip)
                            thread_carga_ip.Start()
                            thread_contador = New System.Threading.Thread(AddressOf contador_db)
                            thread_contador.Start()
                            eventlog_Ip_Gps.WriteEntry("Servicios Receiber IP GPS  OnStart ")
                        End If
                    End If
                    Exit While
                End If

                Thread.Sleep(10000)
            End While

        Catch ex As Exception
            eventlog_Ip_Gps.WriteEntry("Servicios Receiber IP GPS  OnStart - " & ex.Message)
            errors_log(ex.Message, "Servicios Receiber IP GPS  OnStart")
            Err.Clear()
        End Try
    End Sub


    ''' <summary>
    ''' Heartbeat loop that inserts a row with trama '@' and the replica flag as text every 10
    ''' seconds. With replica True the row carries 'True', otherwise 'False'. Any exception ends the
    ''' loop silently, and nothing restarts it.
    ''' </summary>
    Private Sub contador_db()
        Try

            While 1 = 1
                Dim replica2 As String = "False"
                If replica = True Then
                    replica2 = "True"
                End If
                dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('@','1','EBS','" & replica2 & "')")
                Thread.Sleep(10000)
            End While
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Both listeners share one Try, so an exception from the EBS listener means the SKY listener
    ''' is never started.
    ''' </summary>
    Private Sub inicia_comm()
        Try
            receiber_ebs.escuchar()
            receiber_sky.escuchar()

        Catch ex As Exception
            eventlog_Ip_Gps.WriteEntry("Servicios Receiber IP GPS  inicia_comm - " & ex.Message)
            errors_log(ex.Message, "Servicios Receiber IP GPS  inicia_comm")
        End Try
    End Sub

    ''' <summary>
    ''' Watchdog loop. Each port is checked in its own Try so a fault on one does not skip the
    ''' other. After about a second it flags carga_ip_gps in control_servicios. Exceptions escaping
    ''' the loop replace this thread with a new one through inicia_thread_carga_ip.
    ''' </summary>
    Private Sub carga_ip()


        Try

            While 1 = 1

                ' Requery picks up port changes made while running; only the first row is ever
                ' examined.
                rst_rec_ip_ebs.Requery()
                If rst_rec_ip_ebs.EOF = False Then

                    Try

                        ' A null or empty puerto_ebs leaves contador_gps untouched, so an
                        ' unconfigured receiver never raises alarms.
                        If IsDBNull(rst_rec_ip_ebs.Fields("puerto_ebs").Value) = False Then
                            If rst_rec_ip_ebs.Fields("puerto_ebs").Value.ToString <> "" Then

                                ' Each pass sleeps about 1 s, so the alarm fires after at least 31
                                ' passes without data; the count then starts again.
                                If contador_gps > 30 Then
                                    ' Traced from 0, passes 1 to 31 raise the counter to 31 and
                                    ' the 32nd pass fires the alarm. The counter is reset before
                                    ' logging and restarting.
                                    contador_gps = 0
                                    registra_falla_grps("GPS EBS")
                                    receiber_ebs.reiniciar_conexion_rcb_ebs()
                                Else
                                    contador_gps = contador_gps + 1
                                End If

                            End If
                        End If
                    Catch ex As Exception
                        eventlog_Ip_Gps.WriteEntry("Servicios Receiber IP GPS  carga_ip - puerto ebs - " & ex.Message)
                        errors_log(ex.Message, "Servicios Receiber IP GPS  carga_ip - puerto ebs")
                        Err.Clear()
                    End Try

                    Try
                        If IsDBNull(rst_rec_ip_ebs.Fields("puerto_sky").Value) = False Then
                            If rst_rec_ip_ebs.Fields("puerto_sky").Value.ToString <> "" Then
                                ' Same rule as the EBS port, using its own counter and the SKY
                                ' restart call.
                                If contador_sky > 30 Then
                                    contador_sky = 0
                                    registra_falla_grps("GPS SKY")
                                    receiber_sky.reiniciar_conexion_rcb_sky()
                                Else
                                    contador_sky = contador_sky + 1
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        eventlog_Ip_Gps.WriteEntry("Servicios Receiber IP GPS  carga_ip - puerto Sky - " & ex.Message)
                        errors_log(ex.Message, "Servicios Receiber IP GPS  carga_ip - puerto Sky")
                        Err.Clear()
                    End Try


                End If
                Thread.Sleep(1000)
                Dim rst_control As New ADODB.Recordset
                ' If control_servicios has any row, every row gets carga_ip_gps='True'; otherwise
                ' one row is inserted. Errors here are swallowed so the loop continues.
                Try
                    rst_control.Open("select carga_ip_gps from control_servicios", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rst_control.EOF = False Then
                        dbs.Execute("update control_servicios set carga_ip_gps ='True'")
                    Else
                        dbs.Execute("insert into control_servicios(carga_ip_gps) value ('True')")
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If rst_control Is Nothing = False Then
                        If rst_control.State > 0 Then rst_control.Close()
                        rst_control = Nothing
                    End If
                End Try

            End While

        Catch ex As Exception

            Err.Clear()
            ' The failed thread ends after starting its replacement. The counters are shared
            ' fields, so their values carry over.
            inicia_thread_carga_ip()

        End Try

    End Sub


    ''' <summary>
    ''' Starts a fresh carga_ip thread and retries once if starting fails. An error on the retry
    ''' propagates to the caller.
    ''' </summary>
    Private Sub inicia_thread_carga_ip()

        Try
            thread_carga_ip = New System.Threading.Thread(AddressOf carga_ip)
            thread_carga_ip.Start()

        Catch ex As Exception
            Err.Clear()
            thread_carga_ip = New System.Threading.Thread(AddressOf carga_ip)
            thread_carga_ip.Start()
        End Try
    End Sub

    ''' <summary>
    ''' Only the EBS listener is stopped explicitly and rst_rec_ip_ebs closed. After a 500 ms pause
    ''' the process is killed, which ends the worker threads and anything else still running.
    ''' </summary>
    Protected Overrides Sub OnStop()

        Try
            System.Windows.Forms.Application.ExitThread()
            thread_carga_ip = Nothing
            thread_contador = Nothing

            If receiber_ebs.Server_ebs Is Nothing = False Then
                receiber_ebs.Server_ebs.stopListen(True)
                receiber_ebs.ServerOn_ebs = False
                receiber_ebs.Server_ebs = Nothing
                receiber_ebs.Server_ebs = Nothing
                receiber_ebs.InUse_ebs = Nothing
            End If
            If rst_rec_ip_ebs Is Nothing = False Then
                If rst_rec_ip_ebs.State > 0 Then rst_rec_ip_ebs.Close()

                rst_rec_ip_ebs = Nothing
            End If
            System.Windows.Forms.Application.ExitThread()

            Threading.Thread.Sleep(500)
            System.Diagnostics.Process.GetCurrentProcess().Kill()
        Catch ex As Exception
            eventlog_Ip_Gps.WriteEntry("Servicios Receiber IP GPS  OnStop - " & ex.Message)
            errors_log(ex.Message, "Servicios Receiber IP GPS  OnStop")
            Err.Clear()

        End Try

    End Sub


    ''' <summary>
    ''' Opens the local Jet file under CommonApplicationData\tellatra and reads the first serv_com
    ''' row. serv_cn and server_rst are left open. Returns True even when the table is empty; only
    ''' an open failure returns False.
    ''' </summary>
    Private Function base_dat() As Boolean
        Try


            Dim temp As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\tellatra\server.dll"

            serv_cn = New ADODB.Connection
            serv_cn.Open("Provider = Microsoft.Jet.OLEDB.4.0; data source=" & temp & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD")
            server_rst.Open("select * from serv_com", serv_cn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If server_rst.EOF = False Then
                If IsDBNull(server_rst.Fields("lenguaje").Value) = False Then
                    If server_rst.Fields("lenguaje").Value.ToString <> "" Then
                        ' idioma keeps its prior value when lenguaje is null or empty.
                        idioma = server_rst.Fields("lenguaje").Value.ToString
                    End If
                End If
            End If
            ' Own Try so a missing replica column or empty table does not fail the load. replica
            ' is only ever set on an exact "True" and never cleared here.
            Try
                If IsDBNull(server_rst.Fields("replica").Value) = False Then
                    If server_rst.Fields("replica").Value.ToString <> "" Then
                        If server_rst.Fields("replica").Value.ToString = "True" Then replica = "True"
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
            End Try

            base_dat = True
        Catch ex As Exception
            eventlog_Ip_Gps.WriteEntry("Servicios Receiber IP GPS  base_dat - " & ex.Message)
            errors_log(ex.Message, "Servicios Receiber IP GPS  base_dat")
            Err.Clear()
            base_dat = False
        End Try
    End Function

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a SQL string literal; "it's" becomes
    ''' "it''s".
    ''' </summary>
    Private Function texto_sql(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Inserts a priority-1 FPRI failure event into temporales for account '0000', with date as
    ''' dd/MM/yyyy and time as HH:mm:ss in local time. If partition 001 of that account exists, its
    ''' name and partition fill the row; otherwise fixed system text does. idioma = "English"
    ''' selects English text, and any other value selects Spanish.
    ''' </summary>
    Public Sub registra_falla_grps(ByVal tipo_port As String)
        Dim rst_titu As New ADODB.Recordset
        Try
            ' ahora grabo por particiones
            rst_titu.Open("select * from particiones where cuenta_mst = '0000' and num_part = '001'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rst_titu.EOF = False Then
                ' de igual forma debo revisar que tenga particiones
                If idioma = "English" Then

                    ' With tipo_port "GPS EBS" the description reads "FAILURE GPS EBS RECEPTION
                    ' PORT".
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" _
                                      & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") _
                                      & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") _
                                     & "','0000','" _
                                   & texto_sql(rst_titu.Fields("nom_cuenta").Value.ToString) _
                                  & "','" & texto_sql(rst_titu.Fields("particion").Value.ToString) _
                                 & "','FAILURE RECEPTION PORT','1','FPRI','FAILURE " & texto_sql(tipo_port) & " RECEPTION PORT','" _
                                 & texto_sql(rst_titu.Fields("num_part").Value.ToString) _
                                & "','0','','','01','000')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)

                Else

                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" _
                                                             & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") _
                                                             & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") _
                                                            & "','0000','" _
                                                          & texto_sql(rst_titu.Fields("nom_cuenta").Value.ToString) _
                                                         & "','" & texto_sql(rst_titu.Fields("particion").Value.ToString) _
                                                        & "','FALLA DE PUERTO DE RECEPCION','1','FPRI','FALLA DE PUERTO DE RECEPCION " & texto_sql(tipo_port) & "','" _
                                                        & texto_sql(rst_titu.Fields("num_part").Value.ToString) _
                                                       & "','0','','','01','000')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)

                End If

            Else

                ' Fallback when no partition row exists. The English description here has two
                ' spaces before RECEPTION, e.g. "FAILURE GPS SKY  RECEPTION PORT", and num_part is
                ' fixed at '001'.
                If idioma = "English" Then
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" _
                     & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") _
                     & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") _
                    & "','0000','" _
                  & "MONITORING SYSTEM" _
                 & "','" & "RECEIVER" _
                & "','" & "FAILURE RECEPTION PORT" _
               & "','" & "1" _
              & "','" & "FPRI" _
             & "','" & "FAILURE " & texto_sql(tipo_port) & "  RECEPTION PORT" _
             & "','" & "001" _
            & "','" & "0" _
           & "','" & "" _
           & "','" & "" _
          & "','" & "01" _
         & "','" & "000" & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                Else
                    dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" _
                     & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") _
                     & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") _
                    & "','0000','" _
                  & "SISTEMA DE MONITOREO" _
                 & "','" & "RECEPTOR" _
                & "','" & "FALLA DE PUERTO DE RECEPCION" _
               & "','" & "1" _
              & "','" & "FPRI" _
             & "','" & "FALLA DE PUERTO DE RECEPCION " & texto_sql(tipo_port) _
             & "','" & "001" _
            & "','" & "0" _
           & "','" & "" _
           & "','" & "" _
          & "','" & "01" _
         & "','" & "000" & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                End If


            End If

            ' Reached only when the insert succeeds; on error the catch drops the reference
            ' without closing it.
            rst_titu.Close()
            rst_titu = Nothing
        Catch ex As Exception
            rst_titu = Nothing
            eventlog_Ip_Gps.WriteEntry("Error " & valida_textbox(ex.Message) & " - Registra Evento Falla Receiber GPS")
            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - registra_falla_GPS")
            Err.Clear()
        End Try
    End Sub

    'Servicio reemplaza al método Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Designer components are disposed only on an explicit dispose, never from
            ' finalization.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' Punto de entrada principal del proceso
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Shared Sub Main()
        ' Registers one Service1 instance; ServiceBase.Run blocks until the service control
        ' manager stops it.
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Service1}
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    ' Requerido por el Diseñador de componentes
    Private components As System.ComponentModel.IContainer

    ' NOTA: el Diseñador de componentes requiere el siguiente procedimiento
    ' Se puede modificar usando el Diseñador de componentes.  
    ' No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.ServiceName = "Service1"
    End Sub

End Class

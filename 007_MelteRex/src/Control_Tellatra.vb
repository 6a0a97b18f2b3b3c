' Runs a Windows service that waits until its prerequisites are met, opens the tellatra database
' and then starts a set of background worker threads. The workers share module-level state such as
' dbs, rst_registro, valida_registro, fecha_mon and hora_mon. The polling worker reads device
' addresses from the polling table and pings each one on its own thread. Each result goes to a
' further thread, which writes fault or restore frames into receiber_serial and uses polling.falla
' so that each recovery is reported once. The registro worker recomputes valida_registro every
' minute; that flag gates backup_db, and the same worker also escalates unattended open events
' through revisa_apertura. Each endless loop in this class recovers from an exception either by
' starting a fresh thread or by calling itself again.
Imports System.ServiceProcess
Imports System.Configuration.Install
Imports System.Net.NetworkInformation
Imports System.Threading
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.Globalization
Imports System.Management
Imports System.Net
Imports System.Windows.Forms
Imports Microsoft.Win32

''' <summary>
''' The class is both the service object and the host of every worker it starts. Many of the members
''' the workers use (dbs, dbs_vigilancia, rst_registro, valida_registro, the thread_* references)
''' are not declared in this class and are reached as shared module members.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class Control_Tellatra
    Inherits System.ServiceProcess.ServiceBase
    ''' <summary>
    ''' The restart helpers reassign polling_tread and backup_thread each time they replace a failed
    ''' loop, so these fields point at the newest instance.
    ''' </summary>
    Dim polling_tread As Thread
    ''' <summary>
    ''' polling overwrites this field for every eligible row, so it refers only to the most recently
    ''' started ping thread. Earlier ping threads keep running without a reference.
    ''' </summary>
    Dim thread_ping As Thread
    Dim revision As Thread
    Dim registro_th As Thread
    Dim backup_thread As Thread
    Dim thread_temporales As Thread
    ''' <summary>
    ''' Concurrent ping threads all assign this field, so at any moment it holds whichever result
    ''' thread was started last.
    ''' </summary>
    Dim thread_evt_ping As Thread
    Dim contador_evt As Integer = 0
    Dim tiempo_th As Thread

    ''' <summary>
    ''' The constructor registers this source under EventLogName. Entries written through
    ''' eventlog_control therefore land in that custom log.
    ''' </summary>
    Public Const EventLogSource As String = "CTRL_Tellatra_Source"
    Public Const EventLogName As String = "CTRL_Tellatra_Log"

    Public Sub New()
        InitializeComponent()
        ' CreateEventSource throws if the source is already registered, so it is called only when
        ' the check finds no source.
        If Not System.Diagnostics.EventLog.SourceExists(Control_Tellatra.EventLogSource) Then
            System.Diagnostics.EventLog.CreateEventSource(Control_Tellatra.EventLogSource, Control_Tellatra.EventLogName)
        End If
        ' Setting the source here, before OnStart runs, lets every later WriteEntry call on the
        ' shared log object work without naming a source.
        Module1.eventlog_control.Source = Control_Tellatra.EventLogSource
    End Sub
    ''' <summary>
    ''' Endless producer loop for the polling feature. Each pass walks every row of the polling
    ''' table, starts one ping_thread per eligible row, sleeps 120 s and then writes the heartbeat.
    ''' When the network is reported unavailable, the row pass and the 120 s sleep are both skipped.
    ''' Only the heartbeat and the 1 s sleep then run, so the loop rechecks the network about once a
    ''' second until it returns.
    ''' </summary>
    Private Sub polling()
        Try
            While True
                If My.Computer.Network.IsAvailable = True Then
                    Dim trama_env As String
                    trama_env = ""

                    Dim rs_polling As New ADODB.Recordset
                    ' The table is reread on every pass, so rows that are added, edited or
                    ' deactivated take effect on the next pass, roughly two minutes later.
                    rs_polling.Open("select * from polling", Module1.dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    While rs_polling.EOF = False
                        ' cuenta_deshabilita is consulted first, with fixed arguments. When it
                        ' returns True, the row is skipped whatever its other columns hold.
                        If Module1.cuenta_deshabilita(rs_polling.Fields("cuenta").Value.ToString, "001", "RPFC", "0", "0", "0", "0") = False Then
                            ' The nested checks require activo to be exactly "True", and require
                            ' cuenta and all four octet columns to be non-null and non-empty. A
                            ' row that fails any check starts no thread. The octets are not
                            ' range-checked here, so a bad value only surfaces when
                            ' IPAddress.Parse fails inside ping_thread.
                            If IsDBNull(rs_polling.Fields("activo").Value) = False Then
                                If rs_polling.Fields("activo").Value.ToString <> "" Then
                                    If rs_polling.Fields("activo").Value = "True" Then
                                        If IsDBNull(rs_polling.Fields("cuenta").Value) = False Then
                                            If rs_polling.Fields("cuenta").Value.ToString <> "" Then
                                                If IsDBNull(rs_polling.Fields("ip1").Value) = False Then
                                                    If rs_polling.Fields("ip1").Value.ToString <> "" Then
                                                        If IsDBNull(rs_polling.Fields("ip2").Value) = False Then
                                                            If rs_polling.Fields("ip2").Value.ToString <> "" Then
                                                                If IsDBNull(rs_polling.Fields("ip3").Value) = False Then
                                                                    If rs_polling.Fields("ip3").Value.ToString <> "" Then
                                                                        If IsDBNull(rs_polling.Fields("ip4").Value) = False Then
                                                                            If rs_polling.Fields("ip4").Value.ToString <> "" Then
                                                                                trama_env = rs_polling.Fields("ip1").Value.ToString & "." & rs_polling.Fields("ip2").Value.ToString & "." & rs_polling.Fields("ip3").Value.ToString & "." & rs_polling.Fields("ip4").Value.ToString
                                                                                Dim cuenta_pol As String = rs_polling.Fields("cuenta").Value.ToString

                                                                                Dim msgfal As String = ""
                                                                                Dim inter As Integer = 0

                                                                                If IsDBNull(rs_polling.Fields("falla").Value) = False Then
                                                                                    msgfal = rs_polling.Fields("falla").Value.ToString
                                                                                Else
                                                                                    msgfal = ""
                                                                                End If

                                                                                ' When intervalo is null, inter keeps its initial 0.
                                                                                ' Val reads only the leading numeric part of the
                                                                                ' text, so "15x" gives 15.
                                                                                If IsDBNull(rs_polling.Fields("intervalo").Value) = False Then
                                                                                    inter = Val(rs_polling.Fields("intervalo").Value.ToString)
                                                                                Else
                                                                                    msgfal = ""
                                                                                End If

                                                                                ' Slot layout read by ping_thread: 0 is the address,
                                                                                ' 1 the falla text, 2 the interval as text and 3 the
                                                                                ' account. The array has five slots because VB
                                                                                ' bounds are inclusive, and slot 4 stays Nothing.
                                                                                Dim datos_thr(4) As String
                                                                                datos_thr(0) = trama_env
                                                                                datos_thr(1) = msgfal
                                                                                datos_thr(2) = inter
                                                                                datos_thr(3) = rs_polling.Fields("cuenta").Value.ToString
                                                                                ' Each eligible row gets its own thread, so an
                                                                                ' unreachable host does not delay the scan of the
                                                                                ' rows after it. Background threads do not keep the
                                                                                ' process alive.
                                                                                thread_ping = New Thread(AddressOf ping_thread)
                                                                                thread_ping.IsBackground = True
                                                                                thread_ping.Start(datos_thr)
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' The 200 ms gap spaces out thread starts. A table of 50 eligible rows
                        ' takes about 10 s to dispatch before the 120 s wait begins.
                        Thread.Sleep(200)
                        rs_polling.MoveNext()
                    End While
                    rs_polling.Close()
                    rs_polling = Nothing

                    ' The pass-to-pass period is therefore about 120 s plus 200 ms per row read.
                    Thread.Sleep(120000)
                End If

                ' Heartbeat: each pass sets the polling column of control_servicios to 'True'. It
                ' updates the existing row when the table has one, otherwise it inserts one.
                ' Errors in this block are swallowed, so a heartbeat failure does not end the
                ' loop.
                Dim rs_control_ser As New ADODB.Recordset
                Try
                    rs_control_ser.Open("select polling from control_servicios", Module1.dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rs_control_ser.EOF = False Then
                        Module1.dbs.Execute("update control_servicios set polling ='True'")
                    Else
                        Module1.dbs.Execute("insert into control_servicios(polling) value ('True')")
                    End If
                    rs_control_ser.Close()
                Catch ex As Exception
                    Err.Clear()
                    If rs_control_ser Is Nothing = False Then
                        If rs_control_ser.State > 0 Then rs_control_ser.Close()
                        rs_control_ser = Nothing
                    End If
                End Try
                Try
                    Thread.Sleep(1000)
                Catch ex As Exception
                    Err.Clear()
                End Try
            End While
        Catch ex As Exception
            ' On any other error the loop is abandoned. After logging and a 6 s pause, a fresh
            ' polling thread is started and this thread returns.
            Module1.errors_log(ex.Message, "Eventos Control - frm_load - polling")
            Err.Clear()
            Thread.Sleep(6000)
            inicia_thread_poll()
        End Try
    End Sub
    ''' <summary>
    ''' Runs once per polled row on its own thread. One ping is sent; if it fails, up to five more
    ''' are tried, each after about 10 s, and the first success counts as reachable. The outcome
    ''' goes to registra_evt_ping on another thread. Slot 3 is "True" when the host is unreachable
    ''' and "False" when it answered, which is the inverse of the local estado_ping flag.
    ''' </summary>
    Private Sub ping_thread(ByVal tram_dat As Object())
        Try
            Dim cuenta_polling As String = tram_dat(3)
            Dim message_falla As String = tram_dat(1)
            Dim ip_polling As String = tram_dat(0)
            Dim time_out_interval As String = tram_dat(2)

            Dim estado_ping As Boolean = False
            Dim ip_envio As String
            ip_envio = ip_polling
            If ip_envio <> "" Then

                Dim Hacer_Ping As New Ping
                Dim address As IPAddress = IPAddress.Parse(ip_polling)

                ' Send(IPAddress) uses the Ping default timeout of 5 s. A timeout comes back as a
                ' reply with a non-success status rather than as an exception.
                Dim resping As PingReply = Hacer_Ping.Send(address)
                Hacer_Ping.Dispose()

                If resping.Status = Net.NetworkInformation.IPStatus.Success Then
                    estado_ping = True
                Else

                    estado_ping = False

                    ' In the worst case the host is declared down after one initial ping plus five
                    ' rounds of a 10 s wait and a 5 s timeout. That is roughly 5 + 5 × 15 = 80 s.
                    For i As Integer = 1 To 5
                        Dim fraccion_seg As Double = 1.1574074074074073E-05
                        Dim espera_seg As Double = 10
                        Dim espera_hasta As Date
                        ' The window starts a tiny fraction after Now and ends 10 s later. The
                        ' loop busy-waits on Application.DoEvents until the clock passes the end,
                        ' rather than sleeping.
                        Dim espera_desde As Date = Now
                        espera_desde = espera_desde.AddSeconds(fraccion_seg)
                        espera_hasta = espera_desde.AddSeconds(espera_seg)
                        While Date.Compare(Now, espera_hasta) <= 0
                            Application.DoEvents()
                        End While
                        Try
                            Dim resping_acum As New Ping

                            Dim resping_acum2 As PingReply = resping_acum.Send(address)
                            resping_acum.Dispose()

                            If resping_acum2.Status = Net.NetworkInformation.IPStatus.Success Then
                                estado_ping = True
                                Exit For
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            Module1.errors_log(ex.Message, "polling - ping thread nuevo ping")
                        End Try
                    Next

                    ' The down report is sent only after all retries have failed. Slot 2, "False",
                    ' later becomes the replica column in receiber_serial.
                    If estado_ping = False Then
                        Dim datos_thr_ping(4) As String
                        datos_thr_ping(0) = ip_polling
                        datos_thr_ping(1) = cuenta_polling
                        datos_thr_ping(2) = "False"
                        datos_thr_ping(3) = "True"
                        thread_evt_ping = New Thread(AddressOf registra_evt_ping)
                        thread_evt_ping.Start(datos_thr_ping)
                    End If
                End If

                ' Reachable, either on the first ping or after a retry. The up report is sent on
                ' every success, and registra_evt_ping decides whether anything needs writing.
                If estado_ping = True Then
                    Dim datos_thr_ping(4) As String
                    datos_thr_ping(0) = ip_polling
                    datos_thr_ping(1) = cuenta_polling
                    datos_thr_ping(2) = "False"
                    datos_thr_ping(3) = "False"
                    thread_evt_ping = New Thread(AddressOf registra_evt_ping)
                    thread_evt_ping.Start(datos_thr_ping)
                End If
            End If

        Catch ex As Exception
            Err.Clear()
            Module1.errors_log(ex.Message, "polling - ping thread")
        End Try
    End Sub
    ''' <summary>
    ''' Turns one ping result into at most one frame in receiber_serial plus an update of
    ''' polling.falla. A down result is written only when temporales holds no YC polling event for
    ''' that account and address. An up result is written only when the account's falla is 'True',
    ''' so each recovery is reported once per failure.
    ''' </summary>
    Private Sub registra_evt_ping(ByVal datos_ping_thr As Object())
        Dim rs_trama As ADODB.Recordset
        Try
            Dim ip_ping As Object = datos_ping_thr(0)
            Dim cuenta_mst As Object = datos_ping_thr(1)
            Dim instrucciones_esp As Object = datos_ping_thr(2)
            Dim estado_ping As Object = datos_ping_thr(3)

            Dim trama_env As String
            Dim sql_echribida As Object

            ' estado_ping here is slot 3 from ping_thread, so "True" means the host did not
            ' answer.
            If estado_ping = "True" Then
                rs_trama = New ADODB.Recordset
                rs_trama.Open("select cuenta_mst,codigo from temporales where cuenta_mst = '" & sql_txt(cuenta_mst) & "' and codigo = 'YC*" & sql_txt(ip_ping) & "* - (POLLING)'", Module1.dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If rs_trama.EOF = True Then
                    trama_env = "S100[#" & cuenta_mst & "|NYC*" & ip_ping & "*]" & Chr(20)

                    Module1.dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & sql_txt(trama_env) & "','" & 1 & "','POLLING','" & sql_txt(instrucciones_esp) & "')")

                    ' sql_txt(estado_ping) writes 'True' into falla, which is exactly what the up
                    ' branch later queries for; intervalo is reset to '0'.
                    Dim sql_act As String = "update polling set falla = '" & sql_txt(estado_ping) & "', intervalo = '0' where cuenta = '" & sql_txt(cuenta_mst) & "'"
                    Module1.dbs.Execute(sql_act)
                End If
            ElseIf estado_ping = "False" Then
                rs_trama = New ADODB.Recordset
                ' Only accounts currently marked failed pass this query, so a routine successful
                ' ping writes nothing.
                rs_trama.Open("select cuenta,falla from polling where falla = 'True' and cuenta = '" & sql_txt(cuenta_mst) & "'", Module1.dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_trama.EOF = False Then
                    trama_env = "S100[#" & cuenta_mst & "|NYK*" & ip_ping & "*]" & Chr(20)

                    Module1.dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & sql_txt(trama_env) & "','1','POLLING','" & sql_txt(instrucciones_esp) & "')")

                    ' Clearing falla re-arms the account, so the next outage will again produce a
                    ' restore frame once the host answers.
                    Dim sql_act As String = "update polling set falla = 'False', intervalo = '0' where cuenta = '" & sql_txt(cuenta_mst) & "'"
                    Module1.dbs.Execute(sql_act)
                End If
            End If

            ' rs_trama stays Nothing when slot 3 is neither "True" nor "False", which is why it is
            ' checked before closing.
            If rs_trama Is Nothing = False Then
                If rs_trama.State > 0 Then rs_trama.Close()
                rs_trama = Nothing
            End If
        Catch ex As Exception
            Err.Clear()

            If rs_trama Is Nothing = False Then
                If rs_trama.State > 0 Then rs_trama.Close()
                rs_trama = Nothing
            End If

            Module1.errors_log(ex.Message, "polling - ping thread_evt")
        End Try
    End Sub

    ''' <summary>
    ''' Escapes a value for a single-quoted SQL literal by doubling apostrophes; for example,
    ''' O'Brien becomes O''Brien. Convert.ToString turns Nothing and DBNull into "", so a missing
    ''' value becomes an empty literal.
    ''' </summary>
    Private Function sql_txt(ByVal valor As Object) As String
        Return Replace(Convert.ToString(valor), "'", "''")
    End Function

    ''' <summary>
    ''' Called from the catch block in polling to replace the failed loop. If Start throws, one more
    ''' fresh thread is tried. An exception from that second attempt is not caught here and
    ''' propagates to the caller.
    ''' </summary>
    Private Sub inicia_thread_poll()
        Try
            polling_tread = New Thread(AddressOf polling)
            polling_tread.IsBackground = True
            polling_tread.Start()
        Catch ex As Exception
            Err.Clear()
            polling_tread = New Thread(AddressOf polling)
            polling_tread.IsBackground = True
            polling_tread.Start()
        End Try
    End Sub

    ''' <summary>
    ''' Retries every 10 s until valida_service is true and server_rst is closed, then opens the
    ''' tellatra database and starts the workers once. The wait runs on a separate thread, so
    ''' OnStart returns at once.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args As String())

        ' DefaultThreadCurrentCulture applies to threads created afterwards that have no culture
        ' of their own, which includes every worker started below. Culture-dependent calls such as
        ' FormatDateTime in registro therefore use es-ES formats, where the short date is
        ' dd/MM/yyyy.
        CultureInfo.DefaultThreadCurrentCulture = New CultureInfo("es-ES")
        CultureInfo.DefaultThreadCurrentUICulture = New CultureInfo("es-ES")

        ' Exceptions in this body are caught inside the thread and never reach the service
        ' controller. If startup fails, the service still reports itself running, with only the
        ' workers started before the failure.
        Dim inicio_th As New Thread(Sub()
        Try
            eventlog_control.WriteEntry("In OnStart")
            While True
                ' The loop sleeps 10 s each time either condition is unmet, and there is no limit
                ' on the number of attempts.
                If valida_service() = True AndAlso server_rst.State = ADODB.ObjectStateEnum.adStateClosed Then

                    base_dat()
                    base_datver()

                    eventlog_control.WriteEntry("Base Datos Previa Cargada")

                    dbs_vigilancia = New ADODB.Connection

                    dbs = New ADODB.Connection
                    ' If tellatra cannot be loaded, the loop ends without starting any worker, and
                    ' OnStart still returns normally.
                    If carga_db(dbs, "tellatra") = False Then
                        Exit While
                    End If

                    ' This recordset must be open before registro starts, because that worker only
                    ' requeries it and never opens it.
                    rst_registro = New ADODB.Recordset
                    rst_registro.Open("select * from registro", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    ' Mid(…, 1, 2) keeps the drive letter and colon of the common application data
                    ' path, for example "C:" from "C:\ProgramData\tellatra". The serial is
                    ' therefore that of the drive holding the data folder; registro compares it
                    ' with registro.serie.
                    seriediscolocal = NumeroSerieDisco(Mid(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\tellatra", 1, 2))
                    eventlog_control.WriteEntry("Serie Local Cargada")
                    ' Seeded here so fecha_mon and hora_mon hold values before tiempo's first tick
                    ' and before any worker reads them.
                    fecha_mon = Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")
                    hora_mon = Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss")

                    tiempo_th = New Thread(AddressOf tiempo)
                    tiempo_th.IsBackground = True
                    tiempo_th.Start()

                    ' registro sets valida_registro at the top of its first pass, before its first
                    ' 60 s sleep. backup_thread_pro calls backup_db only while that flag is True.
                    registro_th = New Thread(AddressOf registro)
                    registro_th.IsBackground = True
                    registro_th.Start()

                    eventlog_control.WriteEntry("Inicia Thread autotest")
                    thread_autotest = New Thread(AddressOf autotest)
                    thread_autotest.IsBackground = True
                    thread_autotest.Start()

                    eventlog_control.WriteEntry("Inicia Thread crt_aper_cie")
                    thread_aper_cie = New Thread(AddressOf crt_aper_cie)
                    thread_aper_cie.IsBackground = True
                    thread_aper_cie.Start()

                    eventlog_control.WriteEntry("Inicia Thread busca_falla_retardo_cierres")
                    thread_busca_falla = New Thread(AddressOf busca_falla_retardo_cierres)
                    thread_busca_falla.IsBackground = True
                    thread_busca_falla.Start()

                    eventlog_control.WriteEntry("Inicia Thread inactividad")
                    thread_inactividad = New Thread(AddressOf inactividad)
                    thread_inactividad.IsBackground = True
                    thread_inactividad.Start()

                    eventlog_control.WriteEntry("Inicia Thread elimina_ape_cie")
                    thread_elim_ap_cie = New Thread(AddressOf elimina_ape_cie)
                    thread_elim_ap_cie.IsBackground = True
                    thread_elim_ap_cie.Start()

                    eventlog_control.WriteEntry("Inicia Thread Backup")
                    backup_thread = New Thread(AddressOf backup_thread_pro)
                    backup_thread.IsBackground = True
                    backup_thread.Start()

                    eventlog_control.WriteEntry("Inicia Thread retorno_tmp")
                    thread_temporales = New Thread(AddressOf retorno_tmp)
                    thread_temporales.IsBackground = True
                    thread_temporales.Start()

                    eventlog_control.WriteEntry("Inicia Thread Polling")

                    polling_tread = New Thread(AddressOf polling)
                    polling_tread.IsBackground = True
                    polling_tread.Start()

                    eventlog_control.WriteEntry("Inicia Thread limpiar_recordatorios")

                    thread_limp_recordatorio = New Thread(AddressOf limpiar_recordatorios)
                    thread_limp_recordatorio.IsBackground = True
                    thread_limp_recordatorio.Start()

                    eventlog_control.WriteEntry("Inicia Thread vigilancia")

                    ' The two vigilancia workers start only if this second database loads. If it
                    ' fails, the tellatra workers started above keep running.
                    If carga_db(dbs_vigilancia, "vigilancia") = True Then
                        thread_vigi_crt = New Thread(AddressOf vig_ctr_ing)
                        thread_vigi_crt.IsBackground = True
                        thread_vigi_crt.Start()

                        thread_vig_reports = New Thread(AddressOf vig_report)
                        thread_vig_reports.IsBackground = True
                        thread_vig_reports.Start()
                    End If

                    eventlog_control.WriteEntry("Treads Iniciados")

                    ' The status row is updated only if tellatra_service already has one; an empty
                    ' table is left empty.
                    Dim rs_ser_msg As New ADODB.RecordsetClass
                    rs_ser_msg.Open("select * from tellatra_service", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rs_ser_msg.EOF = False Then dbs.Execute("update tellatra_service set estado = 'True', mensaje = 'Servicios Iniciados'")
                    rs_ser_msg.Close()

                    eventlog_control.WriteEntry("Base Datos Tellatra Cargada")

                    Exit While
                Else
                    Thread.Sleep(10000)
                End If
            End While
        Catch ex As Exception
            ' An exception aborts startup at that point. Workers started earlier keep running,
            ' later ones never start, and the loop is not retried.
            eventlog_control.WriteEntry("Base Datos Previa Cargada" & ex.Message)
            Module1.errors_log(ex.Message, "Servicio Control - Control_tellatra - OnStart")
            Err.Clear()
            eventlog_control.WriteEntry("Fallo de Inicio - " & ubicacion & ex.Message)
        End Try
                                    End Sub)
        inicio_th.IsBackground = True
        inicio_th.Start()
    End Sub

    Protected Overrides Sub OnStop()
        Try
            eventlog_control.WriteEntry("In OnStop")

            Try
                eventlog_control.WriteEntry("Detener Threads")

                ' The workers were started as background threads, so clearing these references
                ' does not end them; they end when the process exits.
                thread_ping = Nothing
                thread_aper_cie = Nothing
                thread_autotest = Nothing
                thread_busca_falla = Nothing
                thread_elim_ap_cie = Nothing
                thread_inactividad = Nothing
                thread_limp_recordatorio = Nothing
                thread_temporales = Nothing
                thread_vigi_crt = Nothing
                thread_vig_reports = Nothing
                tiempo_th = Nothing
            Catch ex As Exception
                Err.Clear()
                eventlog_control.WriteEntry("Error Detener Threads")
            End Try

            Try
                ' This must run while dbs is still open, before the connections are closed below.
                ' A failure, for example when startup never opened dbs, is ignored.
                dbs.Execute("update tellatra_service set estado = 'False', mensaje = 'Servicios Detenidos'")
            Catch ex As Exception
                Err.Clear()
            End Try

            If rst_registro Is Nothing = False Then
                If rst_registro.State > 0 Then rst_registro.Close()
                rst_registro = Nothing
            End If

            ' base_ver is set to Nothing only when it was open; a closed instance stays
            ' referenced.
            If base_ver Is Nothing = False Then
                If base_ver.State > 0 Then
                    base_ver.Close()
                    base_ver = Nothing
                End If
            End If

            If dbs Is Nothing = False Then
                If dbs.State > 0 Then dbs.Close()
                dbs = Nothing
            End If

            ' server_rst and serv_cn are the objects that OnStart waited on and that registro
            ' reads through. They are closed after dbs.
            If server_rst Is Nothing = False Then
                If server_rst.State > 0 Then server_rst.Close()
                server_rst = Nothing
            End If
            If serv_cn Is Nothing = False Then
                If serv_cn.State > 0 Then serv_cn.Close()
                serv_cn = Nothing
            End If
            If dbs_vigilancia Is Nothing = False Then
                If dbs_vigilancia.State > 0 Then dbs_vigilancia.Close()
                dbs_vigilancia = Nothing
            End If

            Try
                Application.ExitThread()
                Application.Exit()

                eventlog_control.WriteEntry("Cerrar app")
            Catch ex As Exception
                Err.Clear()
            End Try

        Catch ex As Exception
            eventlog_control.WriteEntry("Error Detener Servicio")
            Module1.errors_log(ex.Message, "Servicio Control - Control_tellatra - OnStop")
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Checks valida_registro every 500 ms. On an exception it logs and calls itself from the catch
    ''' block, so each recovery adds a stack frame to the same thread.
    ''' </summary>
    Private Sub revision_thread()
        Try
            While True
                If valida_registro = True Then
                End If
                Thread.Sleep(500)
            End While
        Catch ex As Exception
            eventlog_control.WriteEntry("Revision_Thread" & ex.Message)
            Err.Clear()
            Thread.Sleep(500)
            revision_thread()
        End Try
    End Sub

    ''' <summary>
    ''' Once a second, calls backup_db while valida_registro is True, then writes the
    ''' backup_thread_pro heartbeat to control_servicios. The heartbeat uses the same
    ''' update-or-insert pattern as polling, and its errors are swallowed.
    ''' </summary>
    Private Sub backup_thread_pro()
        Try
            While True
                If valida_registro = True Then
                    backup_db()
                End If
                Thread.Sleep(1000)

                Dim rs_control_ser As New ADODB.Recordset
                Try
                    rs_control_ser.Open("select backup_thread_pro from control_servicios", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rs_control_ser.EOF = False Then
                        dbs.Execute("update control_servicios set backup_thread_pro ='True'")
                    Else
                        dbs.Execute("insert into control_servicios(backup_thread_pro) value ('True')")
                    End If
                    rs_control_ser.Close()
                Catch ex As Exception
                    Err.Clear()
                    If rs_control_ser Is Nothing = False Then
                        If rs_control_ser.State > 0 Then rs_control_ser.Close()
                        rs_control_ser = Nothing
                    End If
                End Try
            End While
        Catch ex As Exception
            ' An error outside the heartbeat block, such as one from backup_db, ends this thread
            ' after a replacement has been started through inicia_backup_therad.
            eventlog_control.WriteEntry("backup_thread_pro " & ex.Message)
            Err.Clear()
            inicia_backup_therad()
        End Try
    End Sub

    ''' <summary>
    ''' Same two-attempt start pattern as inicia_thread_poll. A second failure is not caught here.
    ''' </summary>
    Private Sub inicia_backup_therad()
        Try
            eventlog_control.WriteEntry("Inicia Thread Backup")
            backup_thread = New Thread(AddressOf backup_thread_pro)
            backup_thread.IsBackground = True
            backup_thread.Start()
        Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry("Inicia Thread Backup" & ex.Message)
            backup_thread = New Thread(AddressOf backup_thread_pro)
            backup_thread.IsBackground = True
            backup_thread.Start()
        End Try
    End Sub


    ''' <summary>
    ''' Recomputes the registration state once per pass and publishes it in valida_registro and
    ''' nm_empresa. If there is no registro row, a trial row is created. If serie is null, a trial
    ''' countdown runs. If serie equals the local drive serial, the state is valid. If serie differs
    ''' but esclavo is 'True', the state is valid only when serie matches serv_com.serie_esclavo.
    ''' Any other case is invalid.
    ''' </summary>
    Private Sub registro()
        Try
            While True
                ' nm_empresa is cleared at the start of each pass, so it is non-empty only when
                ' the current pass matched a serial.
                nm_empresa = ""
                ' Requery refreshes the long-lived recordset opened in OnStart, so changes other
                ' code makes to registro are seen on each pass.
                rst_registro.Requery()
                If rst_registro.EOF = True Then
                    ' First run: a trial row is inserted with tiempo '60' and intervalo '0'. The
                    ' date is formatted by the es-ES culture set in OnStart.
                    dbs.Execute("INSERT INTO registro (fecha,tiempo,intervalo,estado) VALUES ('" & FormatDateTime(Now.ToUniversalTime().ToLocalTime(), DateFormat.ShortDate) & "','60','0','True')")
                    valida_registro = True
                Else
                    Dim minutos As Integer
                    Dim minutos_int As Integer
                    ' Only the first row of registro is considered.
                    rst_registro.MoveFirst()
                    If IsDBNull(rst_registro.Fields("serie").Value) = True Then
                        minutos = Val(rst_registro.Fields("tiempo").Value.ToString)
                        ' Expiry: once tiempo reads 0, every later pass sets estado to 'False' and
                        ' valida_registro to False. For example, tiempo 1 with intervalo 1440
                        ' writes tiempo 0 while still valid, and the next pass disables.
                        If minutos = 0 Then
                            dbs.Execute("update registro set estado = 'False'")
                            valida_registro = False
                        Else
                            ' intervalo counts passes. Each pass adds 1 until it reads 1440; that
                            ' pass resets it to 0 and takes 1 from tiempo. Example: tiempo 60 with
                            ' intervalo 1440 writes tiempo 59 and intervalo 0. Starting from 0,
                            ' one unit of tiempo lasts 1441 passes. Each pass takes at least 60 s,
                            ' so a unit lasts at least about a day.
                            If Val(rst_registro.Fields("intervalo").Value.ToString) = 1440 Then
                                minutos = minutos - 1
                                dbs.Execute("update registro set intervalo = '0', tiempo = '" & minutos & "', estado = 'True'")
                                valida_registro = True
                                If Val(rst_registro.Fields("tiempo").Value.ToString) = 0 Then
                                    dbs.Execute("update registro set estado = 'False'")
                                    valida_registro = False
                                End If
                            Else

                                minutos_int = Val(rst_registro.Fields("intervalo").Value.ToString) + 1
                                dbs.Execute("update registro set intervalo = '" & minutos_int & "', estado = 'True'")
                                valida_registro = True
                            End If
                        End If
                    ElseIf rst_registro.Fields("serie").Value.ToString = Procesos.seriediscolocal Then
                        nm_empresa = rst_registro.Fields("empresa").Value.ToString
                        dbs.Execute("update registro set estado = 'True'")
                        valida_registro = True
                    ElseIf rst_registro.Fields("serie").Value.ToString <> Procesos.seriediscolocal And rst_registro.Fields("esclavo").Value.ToString = "True" Then
                        Dim rs_serv_com = New ADODB.Recordset
                        rs_serv_com.Open("select serie_esclavo from serv_com", serv_cn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs_serv_com.EOF = False Then
                            If rst_registro.Fields("serie").Value.ToString = rs_serv_com.Fields("serie_esclavo").Value.ToString Then
                                nm_empresa = rst_registro.Fields("empresa").Value.ToString
                                dbs.Execute("update registro set estado = 'True'")
                                valida_registro = True
                            End If
                        End If
                        rs_serv_com.Close()
                        rs_serv_com = Nothing
                    Else
                        ' Any other combination, such as a different serial with esclavo not
                        ' 'True', disables the registration.
                        dbs.Execute("update registro set estado = 'False'")
                        valida_registro = False
                    End If
                End If

                ' The sleep comes after the state is published, so valida_registro is set
                ' immediately at startup.
                Thread.Sleep(60000)

                ' revisa_apertura runs on this loop's cadence, so its counter thresholds are
                ' measured in passes of this loop, roughly one per minute.
                If revisa_apertura() = False Then
                End If
            End While
        Catch ex As Exception
            ' On error, registro waits 60 s, logs, and calls itself again from inside the catch
            ' block. Each recovery deepens this thread's stack, and valida_registro keeps its last
            ' value during the wait.
            Thread.Sleep(60000)
            Module1.errors_log(ex.Message, "Servicio Control - Control_tellatra - Registro")
            eventlog_control.WriteEntry("Servicio Control - Control_tellatra - Registro " & ex.Message)

            Err.Clear()
            registro()
        End Try
    End Sub

    ''' <summary>
    ''' About every 120 s, copies rows from temporales_bkp and then temporales_web back into
    ''' temporales. A source row is handled only when its reg_estacion is 'False'. It is inserted
    ''' into temporales under the same indice unless a row with that indice already exists. In both
    ''' cases the source row is then deleted, so duplicates are dropped rather than merged.
    ''' </summary>
    Private Sub retorno_tmp()
        Try
            Dim rs_tm_ck As ADODB.Recordset
            While True
                Dim rs_bkp = New ADODB.Recordset
                rs_bkp.Open("select * from temporales_bkp", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                While rs_bkp.EOF = False
                    ' Val parses indice into a Double. The value is inserted as quoted text and
                    ' used unquoted in the where clauses, so 57 becomes '57' and indice = 57.
                    Dim indice_bkp As Double = Val(rs_bkp.Fields("indice").Value.ToString)
                    ' .ToString on a DBNull field yields "", so null columns copy as empty text.
                    ' comentario and com have explicit null checks with the same result.
                    Dim fecha_bkp As String = rs_bkp.Fields("fecha").Value.ToString
                    Dim hora_bkp As String = rs_bkp.Fields("hora").Value.ToString
                    Dim cuenta_mst_bkp As String = rs_bkp.Fields("cuenta_mst").Value.ToString
                    Dim nom_cuenta_bkp As String = rs_bkp.Fields("nom_cuenta").Value.ToString
                    Dim part_bkp As String = rs_bkp.Fields("particion").Value.ToString
                    Dim num_par_bkp As String = rs_bkp.Fields("num_part").Value.ToString
                    Dim codigo_bkp As String = rs_bkp.Fields("codigo").Value.ToString
                    Dim priori_bkp As String = rs_bkp.Fields("prioridad").Value.ToString
                    Dim tip_bkp As String = rs_bkp.Fields("tipo").Value.ToString
                    Dim descrip_bkp As String = rs_bkp.Fields("descripcion").Value.ToString
                    Dim comentario_bkp As String = ""
                    If IsDBNull(rs_bkp.Fields("comentario").Value) = False Then
                        comentario_bkp = rs_bkp.Fields("comentario").Value.ToString
                    End If
                    Dim com_bkp As String = ""
                    If IsDBNull(rs_bkp.Fields("com").Value) = False Then
                        com_bkp = rs_bkp.Fields("com").Value.ToString
                    End If
                    Dim color_bkp As String = rs_bkp.Fields("color").Value.ToString
                    Dim procedi_bkp As String = rs_bkp.Fields("procedimiento").Value.ToString
                    Dim receptor_bkp As String = rs_bkp.Fields("receptor").Value.ToString
                    Dim linea_bkp As String = rs_bkp.Fields("linea").Value.ToString
                    Dim estado_bkp As String = rs_bkp.Fields("estado").Value.ToString

                    If IsDBNull(rs_bkp.Fields("reg_estacion").Value) = False Then
                        If rs_bkp.Fields("reg_estacion").Value.ToString <> "" Then
                            If rs_bkp.Fields("reg_estacion").Value.ToString = "False" Then
                                rs_tm_ck = New ADODB.Recordset
                                ' The existence check uses the destination table, so a source row
                                ' whose indice is already in temporales is deleted without being
                                ' copied.
                                rs_tm_ck.Open("select indice from temporales where indice = " & indice_bkp, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                If rs_tm_ck.EOF = True Then
                                    dbs.Execute("insert into temporales (indice, fecha,hora,cuenta_mst,nom_cuenta,particion,num_part,codigo,prioridad,tipo,descripcion,comentario,com,color,procedimiento,receptor,linea,estado) VALUES ('" & indice_bkp & "','" & sql_txt(fecha_bkp) & "','" & sql_txt(hora_bkp) & "','" & sql_txt(cuenta_mst_bkp) & "','" & sql_txt(nom_cuenta_bkp) & "','" & sql_txt(part_bkp) & "','" & sql_txt(num_par_bkp) & "','" & sql_txt(codigo_bkp) & "','" & sql_txt(priori_bkp) & "','" & sql_txt(tip_bkp) & "','" & sql_txt(descrip_bkp) & "','" & sql_txt(comentario_bkp) & "','" & sql_txt(com_bkp) & "','" & sql_txt(color_bkp) & "','" & sql_txt(procedi_bkp) & "','" & sql_txt(receptor_bkp) & "','" & sql_txt(linea_bkp) & "','" & sql_txt(estado_bkp) & "')")
                                    dbs.Execute("delete from temporales_bkp where indice = " & indice_bkp)
                                Else
                                    dbs.Execute("delete from temporales_bkp where indice = " & indice_bkp)
                                End If
                                rs_tm_ck.Close()
                                rs_tm_ck = Nothing
                            End If
                        End If
                    End If
                    rs_bkp.MoveNext()
                End While
                rs_bkp.Close()
                rs_bkp = Nothing

                Dim rs_tmp_web = New ADODB.Recordset
                rs_tmp_web.Open("select * from temporales_web", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                While rs_tmp_web.EOF = False
                    ' The web table goes through the same per-row routine as the backup table
                    ' above.
                    Dim indice_bkp As Double = Val(rs_tmp_web.Fields("indice").Value.ToString)
                    Dim fecha_bkp As String = rs_tmp_web.Fields("fecha").Value.ToString
                    Dim hora_bkp As String = rs_tmp_web.Fields("hora").Value.ToString
                    Dim cuenta_mst_bkp As String = rs_tmp_web.Fields("cuenta_mst").Value.ToString
                    Dim nom_cuenta_bkp As String = rs_tmp_web.Fields("nom_cuenta").Value.ToString
                    Dim part_bkp As String = rs_tmp_web.Fields("particion").Value.ToString
                    Dim num_par_bkp As String = rs_tmp_web.Fields("num_part").Value.ToString
                    Dim codigo_bkp As String = rs_tmp_web.Fields("codigo").Value.ToString
                    Dim priori_bkp As String = rs_tmp_web.Fields("prioridad").Value.ToString
                    Dim tip_bkp As String = rs_tmp_web.Fields("tipo").Value.ToString
                    Dim descrip_bkp As String = rs_tmp_web.Fields("descripcion").Value.ToString
                    Dim comentario_bkp As String = ""
                    If IsDBNull(rs_tmp_web.Fields("comentario").Value) = False Then
                        comentario_bkp = rs_tmp_web.Fields("comentario").Value.ToString
                    End If
                    Dim com_bkp As String = ""
                    If IsDBNull(rs_tmp_web.Fields("com").Value) = False Then
                        com_bkp = rs_tmp_web.Fields("com").Value.ToString
                    End If
                    Dim color_bkp As String = rs_tmp_web.Fields("color").Value.ToString
                    Dim procedi_bkp As String = rs_tmp_web.Fields("procedimiento").Value.ToString
                    Dim receptor_bkp As String = rs_tmp_web.Fields("receptor").Value.ToString
                    Dim linea_bkp As String = rs_tmp_web.Fields("linea").Value.ToString
                    Dim estado_bkp As String = rs_tmp_web.Fields("estado").Value.ToString

                    If IsDBNull(rs_tmp_web.Fields("reg_estacion").Value) = False Then
                        If rs_tmp_web.Fields("reg_estacion").Value.ToString <> "" Then
                            If rs_tmp_web.Fields("reg_estacion").Value.ToString = "False" Then
                                rs_tm_ck = New ADODB.Recordset
                                rs_tm_ck.Open("select indice from temporales where indice = " & indice_bkp, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                If rs_tm_ck.EOF = True Then
                                    dbs.Execute("insert into temporales (indice,fecha,hora,cuenta_mst,nom_cuenta,particion,num_part,codigo,prioridad,tipo,descripcion,comentario,com,color,procedimiento,receptor,linea,estado) VALUES ('" & indice_bkp & "','" & sql_txt(fecha_bkp) & "','" & sql_txt(hora_bkp) & "','" & sql_txt(cuenta_mst_bkp) & "','" & sql_txt(nom_cuenta_bkp) & "','" & sql_txt(part_bkp) & "','" & sql_txt(num_par_bkp) & "','" & sql_txt(codigo_bkp) & "','" & sql_txt(priori_bkp) & "','" & sql_txt(tip_bkp) & "','" & sql_txt(descrip_bkp) & "','" & sql_txt(comentario_bkp) & "','" & sql_txt(com_bkp) & "','" & sql_txt(color_bkp) & "','" & sql_txt(procedi_bkp) & "','" & sql_txt(receptor_bkp) & "','" & sql_txt(linea_bkp) & "','" & sql_txt(estado_bkp) & "')")
                                    dbs.Execute("delete from temporales_web where indice = " & indice_bkp)
                                Else
                                    dbs.Execute("delete from temporales_web where indice = " & indice_bkp)
                                End If
                                rs_tm_ck.Close()
                                rs_tm_ck = Nothing
                            End If
                        End If
                    End If
                    rs_tmp_web.MoveNext()
                End While
                rs_tmp_web.Close()
                rs_tmp_web = Nothing

                ' After both scans, every remaining source row is set to 'False'. A row that had
                ' reg_estacion 'True' or null during this pass is therefore moved on the next
                ' pass, about 120 s later.
                dbs.Execute("update temporales_bkp set reg_estacion = 'False'")
                dbs.Execute("update temporales_web set reg_estacion = 'False'")

                Thread.Sleep(120000)

                ' Heartbeat for retorno_tmp, using the same update-or-insert pattern as polling;
                ' its errors are swallowed.
                Dim rs_control_ser As New ADODB.Recordset
                Try
                    rs_control_ser.Open("select retorno_tmp from control_servicios", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rs_control_ser.EOF = False Then
                        dbs.Execute("update control_servicios set retorno_tmp ='True'")
                    Else
                        dbs.Execute("insert into control_servicios(retorno_tmp) value ('True')")
                    End If
                    rs_control_ser.Close()
                Catch ex As Exception
                    Err.Clear()
                    If rs_control_ser Is Nothing = False Then
                        If rs_control_ser.State > 0 Then rs_control_ser.Close()
                        rs_control_ser = Nothing
                    End If
                End Try
            End While
        Catch ex As Exception
            ' Any other error logs and starts a replacement through inicia_thread_tmp, and this
            ' thread returns.
            Module1.errors_log(ex.Message, "frm_load - retorno_tmp Temporales Web Backup")
            eventlog_control.WriteEntry("frm_load - retorno_tmp Temporales Web Backup " & ex.Message)
            Err.Clear()
            inicia_thread_tmp()
        End Try
    End Sub

    ''' <summary>
    ''' Same two-attempt start pattern as inicia_thread_poll. A second failure is not caught here.
    ''' </summary>
    Private Sub inicia_thread_tmp()
        Try
            thread_temporales = New Thread(AddressOf retorno_tmp)
            thread_temporales.IsBackground = True
            thread_temporales.Start()
        Catch ex As Exception
            Err.Clear()
            thread_temporales = New Thread(AddressOf retorno_tmp)
            thread_temporales.IsBackground = True
            thread_temporales.Start()
        End Try
    End Sub

    ''' <summary>
    ''' Escalates unattended open events. It scans temporales rows with estado 'O' whose partition
    ''' has ctr_apertura 'True' and whose prioridad is "9". contador_ap counts calls; once it
    ''' exceeds 2, the row is replaced by a priority "2" copy with a timeout note appended to its
    ''' comentario.
    ''' </summary>
    Private Function revisa_apertura() As Boolean
        Try
            Dim rs_tm_ape As New ADODB.Recordset
            rs_tm_ape.Open("select * from temporales where estado = 'O'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While rs_tm_ape.EOF = False
                Dim rs_par = New ADODB.Recordset
                ' The partition is matched on both cuenta_mst and num_part of the event. Events in
                ' partitions without ctr_apertura 'True' are left untouched.
                rs_par.Open("select cuenta_mst,num_part, ctr_apertura from particiones where cuenta_mst = '" & sql_txt(rs_tm_ape.Fields("cuenta_mst").Value.ToString) & "' and num_part = '" & sql_txt(rs_tm_ape.Fields("num_part").Value.ToString) & "' and ctr_apertura = 'True'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_par.EOF = False Then
                    If rs_tm_ape.Fields("prioridad").Value.ToString = "9" Then
                        ' Counter progression, one call per registro pass: null goes to 1 and ""
                        ' goes to 1 via Val("") + 1; then 1 goes to 2 and 2 goes to 3. On the call
                        ' that reads 3 the event is escalated, which is the fourth call counting
                        ' the one that first set it.
                        If IsDBNull(rs_tm_ape.Fields("contador_ap").Value) = False Then
                            If rs_tm_ape.Fields("contador_ap").Value.ToString <> "" Then
                                If Val(rs_tm_ape.Fields("contador_ap").Value.ToString) > 2 Then
                                    Dim msh_txt As String
                                    ' idioma chooses only the appended sentence. The original
                                    ' comentario stays in front, separated by vbNewLine.
                                    If idioma = "English" Then
                                        msh_txt = rs_tm_ape.Fields("comentario").Value.ToString & vbNewLine & "Timeout Exceeded Opening Care" & vbNewLine
                                    Else
                                        msh_txt = rs_tm_ape.Fields("comentario").Value.ToString & vbNewLine & "Tiempo de Espera de Atención de Apertura Excedida" & vbNewLine
                                    End If

                                    Dim ap_fecha As String = ""
                                    Dim ap_hora As String = ""
                                    Dim ap_cuenta_mst As String = ""
                                    Dim ap_cuenta_nom As String = ""
                                    Dim ap_particion As String = ""
                                    Dim ap_numpar As String = ""
                                    Dim ap_codigoint As String = ""
                                    Dim ap_prioridad As String = ""
                                    Dim ap_tipo As String = ""
                                    Dim ap_descripcion As String = ""
                                    Dim ap_estado As String = ""

                                    Dim ap_comentario As String = ""
                                    Dim ap_color As String = ""
                                    Dim ap_procedimiento As String = ""
                                    Dim ap_receptor As String = ""
                                    Dim ap_linea As String = ""

                                    If IsDBNull(rs_tm_ape.Fields("fecha").Value) = False Then
                                        ap_fecha = rs_tm_ape.Fields("fecha").Value.ToString
                                    Else
                                        ap_fecha = ""
                                    End If

                                    If IsDBNull(rs_tm_ape.Fields("hora").Value) = False Then
                                        ap_hora = rs_tm_ape.Fields("hora").Value.ToString
                                    Else
                                        ap_hora = ""
                                    End If

                                    If IsDBNull(rs_tm_ape.Fields("cuenta_mst").Value) = False Then
                                        ap_cuenta_mst = rs_tm_ape.Fields("cuenta_mst").Value.ToString
                                    Else
                                        ap_cuenta_mst = ""
                                    End If

                                    If IsDBNull(rs_tm_ape.Fields("nom_cuenta").Value) = False Then
                                        ap_cuenta_nom = rs_tm_ape.Fields("nom_cuenta").Value.ToString
                                    Else
                                        ap_cuenta_nom = ""
                                    End If

                                    If IsDBNull(rs_tm_ape.Fields("particion").Value) = False Then
                                        ap_particion = rs_tm_ape.Fields("particion").Value.ToString
                                    Else
                                        ap_particion = ""
                                    End If

                                    If IsDBNull(rs_tm_ape.Fields("num_part").Value) = False Then
                                        ap_numpar = rs_tm_ape.Fields("num_part").Value.ToString
                                    Else
                                        ap_numpar = ""
                                    End If

                                    If IsDBNull(rs_tm_ape.Fields("codigo").Value) = False Then
                                        ap_codigoint = rs_tm_ape.Fields("codigo").Value.ToString
                                    Else
                                        ap_codigoint = ""
                                    End If

                                    ' prioridad is read for completeness only; the replacement row
                                    ' is written with "2" in its place.
                                    If IsDBNull(rs_tm_ape.Fields("prioridad").Value) = False Then
                                        ap_prioridad = rs_tm_ape.Fields("prioridad").Value.ToString
                                    End If

                                    If IsDBNull(rs_tm_ape.Fields("tipo").Value) = False Then
                                        ap_tipo = rs_tm_ape.Fields("tipo").Value.ToString
                                    Else
                                        ap_tipo = ""
                                    End If

                                    If IsDBNull(rs_tm_ape.Fields("descripcion").Value) = False Then
                                        ap_descripcion = rs_tm_ape.Fields("descripcion").Value.ToString
                                    Else
                                        ap_descripcion = ""
                                    End If

                                    If IsDBNull(rs_tm_ape.Fields("estado").Value) = False Then
                                        ap_estado = rs_tm_ape.Fields("estado").Value.ToString
                                    Else
                                        ap_estado = ""
                                    End If

                                    ' ap_comentario holds the com column. The comentario column of
                                    ' the new row receives msh_txt instead.
                                    If IsDBNull(rs_tm_ape.Fields("com").Value) = False Then
                                        ap_comentario = rs_tm_ape.Fields("com").Value.ToString
                                    Else
                                        ap_comentario = ""
                                    End If

                                    If IsDBNull(rs_tm_ape.Fields("color").Value) = False Then
                                        ap_color = rs_tm_ape.Fields("color").Value.ToString
                                    Else
                                        ap_color = ""
                                    End If

                                    If IsDBNull(rs_tm_ape.Fields("procedimiento").Value) = False Then
                                        ap_procedimiento = rs_tm_ape.Fields("procedimiento").Value.ToString
                                    Else
                                        ap_procedimiento = ""
                                    End If

                                    If IsDBNull(rs_tm_ape.Fields("receptor").Value) = False Then
                                        ap_receptor = rs_tm_ape.Fields("receptor").Value.ToString
                                    Else
                                        ap_receptor = ""
                                    End If

                                    If IsDBNull(rs_tm_ape.Fields("linea").Value) = False Then
                                        ap_linea = rs_tm_ape.Fields("linea").Value.ToString
                                    Else
                                        ap_linea = ""
                                    End If

                                    ' The row is replaced by a delete and an insert. The insert
                                    ' omits indice and contador_ap, so the new row takes the
                                    ' table's values for those columns. Because its prioridad is
                                    ' "2" rather than "9", this function never counts it again.
                                    dbs.Execute("delete from temporales where indice = " & rs_tm_ape.Fields("indice").Value)
                                    Thread.Sleep(3000)
                                    dbs.Execute("insert into temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,num_part,codigo,prioridad,tipo,descripcion,comentario,com,color,procedimiento,receptor,linea,estado) VALUES ('" & sql_txt(ap_fecha) & "','" & sql_txt(ap_hora) & "','" & sql_txt(ap_cuenta_mst) & "','" & sql_txt(ap_cuenta_nom) & "','" & sql_txt(ap_particion) & "','" & sql_txt(ap_numpar) & "','" & sql_txt(ap_codigoint) & "','" & "2" & "','" & sql_txt(ap_tipo) & "','" & sql_txt(ap_descripcion) & "','" & sql_txt(msh_txt) & "','" & sql_txt(ap_comentario) & "','" & sql_txt(ap_color) & "','" & sql_txt(ap_procedimiento) & "','" & sql_txt(ap_receptor) & "','" & sql_txt(ap_linea) & "','" & sql_txt(ap_estado) & "')")
                                Else
                                    dbs.Execute("update temporales set contador_ap = '" & CInt(Val(rs_tm_ape.Fields("contador_ap").Value.ToString) + 1) & "' where indice = " & rs_tm_ape.Fields("indice").Value)
                                End If
                            Else
                                dbs.Execute("update temporales set contador_ap = '" & CInt(Val(rs_tm_ape.Fields("contador_ap").Value.ToString) + 1) & "' where indice = " & rs_tm_ape.Fields("indice").Value)
                            End If
                        Else
                            dbs.Execute("update temporales set contador_ap = '" & 1 & "' where indice = " & rs_tm_ape.Fields("indice").Value)
                        End If
                    End If
                End If
                rs_par.Close()
                rs_par = Nothing
                rs_tm_ape.MoveNext()
            End While
            rs_tm_ape.Close()
            rs_tm_ape = Nothing
        Catch ex As Exception
            ' An exception stops processing of the remaining rows for this call. The next registro
            ' pass starts again from a fresh query.
            Err.Clear()
            eventlog_control.WriteEntry("frm_load - Temporales Apertura " & ex.Message)
            Module1.errors_log(ex.Message, "frm_load - Temporales Apertura")
        End Try
    End Function


    ''' <summary>
    ''' Refreshes the shared text values fecha_mon (dd/MM/yyyy) and hora_mon (24-hour HH:mm:ss) once
    ''' a second for other workers to read.
    ''' </summary>
    Private Sub tiempo()
        Try
            While True
                ' ToUniversalTime followed by ToLocalTime returns to local time, so both values
                ' are local.
                fecha_mon = Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")
                hora_mon = Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss")
                Thread.Sleep(1000)
            End While
        Catch ex As Exception
            eventlog_control.WriteEntry("Servicio Control - Control_tellatra - tiempo " & ex.Message)
            Module1.errors_log(ex.Message, "Servicio Control - Control_tellatra - tiempo")
            Err.Clear()
            ' After an error, tiempo pauses 1 s and calls itself from the catch block, so each
            ' recovery adds a stack frame to this thread.
            Thread.Sleep(1000)
            tiempo()
        End Try
    End Sub

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Because it sits in Finally, the base Dispose runs even if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Shared Sub Main()
        ' ServiceBase.Run hosts the single Control_Tellatra instance and blocks until the service
        ' stops. The constructor, which registers the event source, runs before Run is called.
        System.ServiceProcess.ServiceBase.Run(New System.ServiceProcess.ServiceBase() {New Control_Tellatra})
    End Sub

    'Requerido por el Visual Basic Windows Forms Designer
    Private components As System.ComponentModel.IContainer

    ' NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    ' Se puede modificar usando el Diseñador de Windows Forms.  
    ' No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ServiceName = "MelteRex"
    End Sub

End Class

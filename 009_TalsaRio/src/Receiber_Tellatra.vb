' Runs as a Windows service that, once shared database state is ready, loads configuration, starts
' the communication layer and hands IP loading to a background thread, and on stop tears down
' sockets, serial ports and a helper process. OnStart sets the es-ES culture for later threads,
' then polls valida_service every 10 seconds until it passes with server_rst closed. It then runs
' base_dat, base_datver and carga_db in that order before reading app_ext_web, calling
' iniciar_comunicaciones and launching carga_ip. The connection dbs, passed to carga_db and used
' for every recordset here, is also what receiber_ip1 and receiber_ip2 query for the puerto_ip row
' that decides whether Receiber.exe is started. OnStop disconnects each socket type, closes
' rst_registro and the eight serial ports of receiber_serial, and finally kills the Receiber
' process those two functions launch.
Imports System.ServiceProcess
Imports ADODB
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Net.NetworkInformation
Imports System.Threading
Imports System.Net.Sockets
Imports System.Globalization

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Receiber_Tellatra : Inherits ServiceBase

    ''' <summary>
    ''' Holds the thread started at the end of OnStart's setup; it runs carga_ip and is marked as a
    ''' background thread, so it does not keep the process alive on its own.
    ''' </summary>
    Private thread_conexiones As System.Threading.Thread
    Private thread_carga_ip As System.Threading.Thread
    Private eco As System.Net.NetworkInformation.Ping
    Private thread_verifica_conexiones As System.Threading.Thread
    Private contador As Integer = 0
    Private thread_registro As System.Threading.Thread

    Public Const EventLogSource As String = "RECEIV_Tellatra_Source" 'Eventlog Source is a string constant
    ''' <summary>
    ''' Name of the event log the source is created in when the constructor finds the source
    ''' unregistered; a source that already exists stays attached to the log it was first registered
    ''' with.
    ''' </summary>
    Public Const EventLogName As String = "RECEIV_Tellatra_Log"

    Dim puerto_dsc_listen As Integer = 0
    Dim puerto_netio As Integer = 0
    Dim puerto_risco As Integer = 0
    Dim puerto_sia As Integer = 0
    Dim puerto_ajax As Integer = 0
    Dim puerto_pm As Integer = 0
    Dim puerto_ademco_listen As Integer = 0

    Private components As System.ComponentModel.IContainer

    Public Sub New() 'Den Konstruktor der Klasse erweitern (Constructor of the class expand)
        Me.InitializeComponent() 'Ihr Code nach diesem Kommentar (Your code after this Comment)
        ' Diagnostics.EventLog ist die Systemklasse, bietet Ihnen schreiben zugriff
        ' auf die Windows Ereignisanzeige
        ' (Diagnostics.EventLog is the System class, give you write access to the Windows Event Viewer)
        If Not System.Diagnostics.EventLog.SourceExists(EventLogSource) Then
            ' The SourceExists check matters because CreateEventSource throws when the source is
            ' already registered; both calls need administrative rights, so registration only
            ' succeeds when the service account has them.
            System.Diagnostics.EventLog.CreateEventSource(EventLogSource, EventLogName)  'Create the Eventlog Source if it not exist
        End If
        ' Every WriteEntry in OnStart, OnStop and the two receiber_ip functions depends on this
        ' Source being set; without it they would throw instead of logging.
        eventlog_receiber.Source = EventLogSource 'Set the Eventlog Source
    End Sub

    ''' <summary>
    ''' Blocks inside a retry loop until setup either completes or carga_db fails, so OnStart does
    ''' not return while valida_service keeps returning False or server_rst stays open. Any
    ''' exception raised during setup is logged and swallowed, so it never reaches the service host.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)

        ' DefaultThreadCurrentCulture applies to threads started after this point that set no
        ' culture of their own, including the carga_ip thread below, so number and date text there
        ' follows Spanish rules; for example 1.5 formats as "1,5".
        System.Globalization.CultureInfo.DefaultThreadCurrentCulture = New CultureInfo("es-ES")
        System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = New CultureInfo("es-ES")

        Try

            eventlog_receiber.WriteEntry("In OnStart") 'Einen neuen Eintrag in die Windows Ereignisanzeige schreiben (Eigene Änderungen)
            Dim valsisseg2 As Boolean
            ' Each pass re-checks valida_service; setup runs only when it returns True and
            ' server_rst is closed. If valida_service passes but server_rst is still open, the
            ' pass falls through to the 10 second sleep just like a failed check, so setup waits
            ' until the recordset is closed.
            While (True)
                valsisseg2 = valida_service()
                If valsisseg2 = True Then
                    If server_rst.State = ADODB.ObjectStateEnum.adStateClosed Then

                        base_dat()
                        eventlog_receiber.WriteEntry("Base Datos Previa Cargada")

                        base_datver()
                        eventlog_receiber.WriteEntry("Carga Base Dat Ver")

                        ' If carga_db returns False the loop is left without opening app_ext_web,
                        ' starting communications or creating the carga_ip thread, and OnStart
                        ' simply returns with no further retry.
                        If carga_db(dbs, "tellatra") = False Then
                            Exit While
                        End If

                        Dim rst_app_ext_web As New ADODB.Recordset
                        ' Only the first row is read. app_ext_bol becomes True when address is
                        ' non-empty and enable converts to True through CBool on its text, for
                        ' example "1" or "True". Otherwise the flag keeps its earlier value, and
                        ' text CBool cannot convert throws into the Catch below, which ends setup.
                        rst_app_ext_web.Open("select * from app_ext_web", dbs, ADODB.CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                        If rst_app_ext_web.EOF = False Then
                            If IsDBNull(rst_app_ext_web.Fields("address").Value) = False AndAlso IsDBNull(rst_app_ext_web.Fields("enable").Value) = False AndAlso rst_app_ext_web.Fields("address").Value.ToString <> "" AndAlso CBool(rst_app_ext_web.Fields("enable").Value.ToString) = True Then
                                app_ext_bol = True
                            End If
                        End If
                        ' The recordset is closed and released here, since only the app_ext_bol
                        ' flag is needed afterwards.
                        rst_app_ext_web.Close()
                        rst_app_ext_web = Nothing

                        eventlog_receiber.WriteEntry("Base IP1 Iniciado")

                        ' iniciar_comunicaciones runs before the carga_ip thread is created, so
                        ' whatever it prepares is in place when that thread starts.
                        iniciar_comunicaciones()

                        eventlog_receiber.WriteEntry("Comunicaciones Cargadas")

                        thread_conexiones = New System.Threading.Thread(AddressOf carga_ip) With {.IsBackground = True}
                        thread_conexiones.Start()

                        eventlog_receiber.WriteEntry("Thread Comunicaciones Cargado")
                        eventlog_receiber.WriteEntry("Treads Polling Iniciado")
                        eventlog_receiber.WriteEntry("Base Datos Tellatra Cargada")

                        ' Leaving the loop here is what ends OnStart after a successful setup; the
                        ' sleep is reached only on passes where setup was not attempted.
                        Exit While
                    End If

                End If
                Thread.Sleep(10000)
            End While


        Catch ex As Exception

            ' Err.Description is filled from the caught exception, so the event log and errors_log
            ' receive the same message; the GoTo only jumps to the end of the method.
            eventlog_receiber.WriteEntry("Error al Incio " & Err.Description)
            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - OnStart")
            Err.Clear() : GoTo siguiente_linea2

        End Try
siguiente_linea2:

    End Sub

    ''' <summary>
    ''' Walks every running process and kills one whose ProcessName equals proceso; ProcessName
    ''' carries no .exe extension, so a call with "Receiber" matches Receiber.exe. A failed Kill
    ''' jumps straight to the end, so no further match is tried, and every exception is swallowed.
    ''' The function declares no return type and returns Nothing.
    ''' </summary>
    Private Function cerrar_app(ByVal proceso As String)

        Try

            Dim oneprocess As Process
            Dim processlist As Process()
            processlist = Process.GetProcesses

            For Each oneprocess In processlist
                If Not oneprocess Is Nothing Then
                    If oneprocess.ProcessName.ToString = proceso Then
                        Try
                            oneprocess.Kill()
                            ' Exit For stops after the first successful kill, so a second process
                            ' with the same name keeps running.
                            Exit For
                        Catch ex As Exception
                            GoTo siguiente_linea
                        End Try
                    End If
                End If
            Next
        Catch ex As Exception
            Err.Clear() : GoTo siguiente_linea
        End Try

siguiente_linea:

    End Function

    ''' <summary>
    ''' Tears down in a fixed order: socket classes, then rst_registro, then serial ports one to
    ''' eight, and last the Receiber process. Each serial port and the process kill sit in their own
    ''' Try, so a failure there is logged and the remaining steps still run.
    ''' </summary>
    Protected Overrides Sub OnStop()

        Try

            eventlog_receiber.WriteEntry("In OnStop")
            System.Windows.Forms.Application.ExitThread()


            ' A new instance of each socket class is created only to call its disconnect method;
            ' an exception from any of these calls jumps to the outer Catch and skips the
            ' recordset, serial port and process cleanup below.
            Dim sia_socket As New SIA_Socket
            sia_socket.desconectar()

            Dim risco_socket As New Risco_Socket
            risco_socket.desconectar()

            'agregado 

            Dim dsc_socket As New DSC_Listen_Socket
            dsc_socket.desconectar()

            Dim conac_socket As New pm_Socket
            conac_socket.desconectar()

            Dim ajax_socket As New SIA_Ajax_Socket
            ajax_socket.desconectar()

            Dim ademco_socket As New Ademco_Listen_Socket
            ademco_socket.desconectar()

            Dim netio_socket As New Netio_Socket
            netio_socket.desconectar()

            Dim ademco_socket_lt As New tcp_Ademco
            ademco_socket_lt.Desconectar()

            Dim dsc_socket_lt As New tcp_DSC
            dsc_socket_lt.Desconectar_DSC()

            'fin agregado.

            If Not rst_registro Is Nothing Then
                If rst_registro.State > 0 Then
                    rst_registro.Close()
                End If
                ' rst_registro is shared state; dropping the reference after closing lets a later
                ' Is Nothing check see it as released.
                rst_registro = Nothing
            End If

            Try
                If Not receiber_serial.serialport1 Is Nothing Then
                    If receiber_serial.serialport1.IsOpen = True Then
                        receiber_serial.serialport1.Close()
                    End If
                    ' Setting the port to Nothing on both the normal path and the Catch means a
                    ' later start finds no stale port object even when Close failed. The same
                    ' pattern repeats for ports two to eight, each with its own errors_log tag.
                    receiber_serial.serialport1 = Nothing
                End If

            Catch ex As Exception
                receiber_serial.serialport1 = Nothing
                errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - OnStop 5")
                Err.Clear()
            End Try

            Try
                If Not receiber_serial.serialport2 Is Nothing Then
                    If receiber_serial.serialport2.IsOpen = True Then
                        receiber_serial.serialport2.Close()
                    End If
                    receiber_serial.serialport2 = Nothing
                End If

            Catch ex As Exception
                receiber_serial.serialport2 = Nothing
                errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - OnStop6")
                Err.Clear()
            End Try

            Try
                If Not receiber_serial.serialport3 Is Nothing Then
                    If receiber_serial.serialport3.IsOpen = True Then
                        receiber_serial.serialport3.Close()
                    End If
                    receiber_serial.serialport3 = Nothing
                End If

            Catch ex As Exception
                receiber_serial.serialport3 = Nothing
                errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - OnStop7")
                Err.Clear()
            End Try

            Try
                If Not receiber_serial.serialport4 Is Nothing Then
                    If receiber_serial.serialport4.IsOpen = True Then
                        receiber_serial.serialport4.Close()
                    End If
                    receiber_serial.serialport4 = Nothing
                End If

            Catch ex As Exception
                receiber_serial.serialport4 = Nothing
                errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - OnStop8")
                Err.Clear()
            End Try

            Try
                If Not receiber_serial.serialport5 Is Nothing Then
                    If receiber_serial.serialport5.IsOpen = True Then
                        receiber_serial.serialport5.Close()
                    End If
                    receiber_serial.serialport5 = Nothing
                End If

            Catch ex As Exception
                receiber_serial.serialport5 = Nothing
                errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - OnStop9")
                Err.Clear()
            End Try

            Try
                If Not receiber_serial.serialport6 Is Nothing Then
                    If receiber_serial.serialport6.IsOpen = True Then
                        receiber_serial.serialport6.Close()
                    End If
                    receiber_serial.serialport6 = Nothing
                End If

            Catch ex As Exception
                receiber_serial.serialport6 = Nothing
                errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - OnStop 10")
                Err.Clear()
            End Try

            Try
                If Not receiber_serial.serialport7 Is Nothing Then
                    If receiber_serial.serialport7.IsOpen = True Then
                        receiber_serial.serialport7.Close()
                    End If
                    receiber_serial.serialport7 = Nothing
                End If

            Catch ex As Exception
                receiber_serial.serialport7 = Nothing
                errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - OnStop 11")
                Err.Clear()
            End Try

            Try
                If Not receiber_serial.serialport8 Is Nothing Then
                    If receiber_serial.serialport8.IsOpen = True Then
                        receiber_serial.serialport8.Close()
                    End If
                    receiber_serial.serialport8 = Nothing
                End If

            Catch ex As Exception
                receiber_serial.serialport8 = Nothing
                errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - OnStop 12")
                Err.Clear()
            End Try

            Try

                ' This kill targets the process that receiber_ip1 and receiber_ip2 start from the
                ' tellatra folder; it runs last, after the ports and sockets are released.
                cerrar_app("Receiber")

            Catch ex As Exception
                errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - OnStop 1")
                Err.Clear() : GoTo accion_uno

            End Try

accion_uno:


        Catch ex As Exception

            ' An exception outside the inner Try blocks lands here, is written to the event log
            ' and errors_log, and stops the remaining cleanup.
            eventlog_receiber.WriteEntry("Error al Stop " & Err.Description)

            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - OnStop General")
            Err.Clear() : GoTo siguiente_linea

        End Try

siguiente_linea:

    End Sub

    Friend Sub basedat_ip1()

        Try

        Catch ex As Exception
            eventlog_receiber.WriteEntry("base dat ip1 - " & ex.Message)

            errors_log(ex.Message, "Servicio Receiber - receiber_IP1 - basedat_IP1")
            Err.Clear() : GoTo siguiente_linea

        End Try

siguiente_linea:


    End Sub

    ''' <summary>
    ''' Decides from the first puerto_ip row whether the first address set (Puerto, ip1 to ip4) or
    ''' its Bosch flag is configured and, if so, ensures a Receiber process is running. Returns True
    ''' only when a branch matches, the network is available and the launch step does not throw;
    ''' every other path, including an empty table, ends in False. valida_sg_ip1 is cleared at entry
    ''' and set as soon as a branch matches, before the network check, so it can be True while the
    ''' function returns False.
    ''' </summary>
    Private Function receiber_ip1() As Boolean

        Dim rst_puerto_ip As ADODB.Recordset = Nothing

        Try

            valida_sg_ip1 = False

            rst_puerto_ip = New ADODB.Recordset
            rst_puerto_ip.Open("select * from puerto_ip", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            If rst_puerto_ip.EOF = False Then
                ' Puerto and ip1 to ip4 must all be non-null and non-empty, ip1 must not be "0",
                ' and ip4 must read through Val as 1 to 254. Val takes the leading number, so
                ' "12x" gives 12 and passes, "255" fails, and "abc" gives 0 and fails; a failed
                ' row then falls to the Bosch flag branch. Not applies after the comparison, so it
                ' negates ip1 = "0".
                If IsDBNull(rst_puerto_ip.Fields("Puerto").Value) = False AndAlso rst_puerto_ip.Fields("Puerto").Value.ToString <> "" AndAlso IsDBNull(rst_puerto_ip.Fields("ip1").Value) = False AndAlso rst_puerto_ip.Fields("ip1").Value.ToString <> "" AndAlso Not rst_puerto_ip.Fields("ip1").Value = "0" AndAlso IsDBNull(rst_puerto_ip.Fields("ip2").Value) = False AndAlso rst_puerto_ip.Fields("ip2").Value.ToString <> "" _
                    AndAlso IsDBNull(rst_puerto_ip.Fields("ip3").Value) = False AndAlso rst_puerto_ip.Fields("ip3").Value.ToString <> "" AndAlso IsDBNull(rst_puerto_ip.Fields("ip4").Value) = False AndAlso (rst_puerto_ip.Fields("ip4").Value.ToString <> "" _
                    And Val(rst_puerto_ip.Fields("ip4").Value.ToString) <> 0 And Val(rst_puerto_ip.Fields("ip4").Value.ToString) <= 254) Then

                    valida_sg_ip1 = True
                    If My.Computer.Network.IsAvailable = True Then

                        ' The launch is skipped when any process named Receiber already exists, so
                        ' repeated calls do not start a second copy, and the function still
                        ' returns True.
                        Try
                            'Iniciar programa...
                            If Process.GetProcessesByName("Receiber").Length = 0 _
                            Then
                                eventlog_receiber.WriteEntry("Receiber IP 1 y 2 Procesos Pasado")

                                ' The program is taken from the tellatra folder under
                                ' CommonApplicationData, with 6 passed as its command-line
                                ' argument.
                                Process.Start(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\tellatra\" & "Receiber.exe", 6)
                                eventlog_receiber.WriteEntry("Inicio Normal Receiber IP 1 SG")

                            End If

                            Return True

                        Catch ex As Exception
                            eventlog_receiber.WriteEntry("Receiber IP 1 y 2 Error Iniciar Proceso: " & ex.Message)
                        End Try

                    End If

                    ' Reached when the network is unavailable or the launch threw; that exception
                    ' is only written to the event log, not to errors_log.
                    Return False

                ElseIf IsDBNull(rst_puerto_ip.Fields("puerto_sia_bosch_1").Value) = False AndAlso rst_puerto_ip.Fields("puerto_sia_bosch_1").Value.ToString <> "" AndAlso rst_puerto_ip.Fields("puerto_sia_bosch_1").Value.ToString = "True" AndAlso IsDBNull(rst_puerto_ip.Fields("Puerto").Value) = False AndAlso rst_puerto_ip.Fields("Puerto").Value.ToString <> "" Then

                    ' Tried only when the first branch fails: it needs puerto_sia_bosch_1 to read
                    ' exactly "True" and Puerto to be non-empty, and ignores ip1 to ip4. For
                    ' example, a row with ip4 of "255" but the flag set still starts Receiber
                    ' through this branch.
                    valida_sg_ip1 = True

                    If My.Computer.Network.IsAvailable = True Then

                        Try
                            'Iniciar programa...
                            If Process.GetProcessesByName("Receiber").Length = 0 _
                            Then
                                eventlog_receiber.WriteEntry("Receiber IP 1 y 2 Procesos Pasado")

                                Process.Start(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\tellatra\" & "Receiber.exe", 6)
                                eventlog_receiber.WriteEntry("Inicio Normal Receiber IP 1 SG")

                            End If

                            Return True

                        Catch ex As Exception
                            eventlog_receiber.WriteEntry("Receiber IP 1 y 2 Error Iniciar Proceso: " & ex.Message)
                        End Try

                    End If

                    Return False

                End If

            End If

            ' When neither branch matches, the function returns the default False.

        Catch ex As Exception


            ' After an error, the function returns False.

            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Conectar Puerto IP 1 - Manual")

            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - carga_ip 3")
            ' Reached for errors outside the inner Try, such as a failing recordset Open; the
            ' Finally block still runs on the way to the end label.
            Err.Clear() : GoTo error_conexion_ip

        Finally
            ' The recordset is closed on every way out, the Returns above included. State > 0
            ' means it is not adStateClosed.
            If Not rst_puerto_ip Is Nothing Then
                If rst_puerto_ip.State > 0 Then
                    rst_puerto_ip.Close()
                End If
                rst_puerto_ip = Nothing
            End If
        End Try

error_conexion_ip:


    End Function

    ''' <summary>
    ''' Same decision as receiber_ip1 for the second address set: Puerto1 with ip5 to ip8, the
    ''' puerto_sia_bosch_2 flag and the shared valida_sg_ip2 flag. It opens its own recordset on the
    ''' same puerto_ip table, so both functions read the same first row.
    ''' </summary>
    Private Function receiber_ip2() As Boolean

        Dim rst_puerto_ip As ADODB.Recordset = Nothing

        Try

            valida_sg_ip2 = False

            rst_puerto_ip = New ADODB.Recordset
            rst_puerto_ip.Open("select * from puerto_ip", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            If rst_puerto_ip.EOF = False Then

                ' Same checks as the first branch of receiber_ip1, shifted to Puerto1 and ip5 to
                ' ip8; ip8 must read through Val as 1 to 254.
                If IsDBNull(rst_puerto_ip.Fields("Puerto1").Value) = False AndAlso rst_puerto_ip.Fields("Puerto1").Value.ToString <> "" AndAlso IsDBNull(rst_puerto_ip.Fields("ip5").Value) = False AndAlso rst_puerto_ip.Fields("ip5").Value.ToString <> "" AndAlso Not rst_puerto_ip.Fields("ip5").Value = "0" AndAlso IsDBNull(rst_puerto_ip.Fields("ip6").Value) = False AndAlso rst_puerto_ip.Fields("ip6").Value.ToString <> "" _
                    AndAlso IsDBNull(rst_puerto_ip.Fields("ip7").Value) = False AndAlso rst_puerto_ip.Fields("ip7").Value.ToString <> "" AndAlso IsDBNull(rst_puerto_ip.Fields("ip8").Value) = False AndAlso (rst_puerto_ip.Fields("ip8").Value.ToString <> "" _
                    And Val(rst_puerto_ip.Fields("ip8").Value.ToString) <> 0 And Val(rst_puerto_ip.Fields("ip8").Value.ToString) <= 254) Then

                    valida_sg_ip2 = True

                    ' Unlike the other launch paths, this one has no inner Try, so a Process.Start
                    ' failure goes to the outer Catch, is also passed to errors_log, and the
                    ' function returns False.
                    If My.Computer.Network.IsAvailable = True Then

                        'Iniciar programa...
                        If Process.GetProcessesByName("Receiber").Length = 0 _
                        Then

                            Process.Start(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\tellatra\" & "Receiber.exe", 6)
                            eventlog_receiber.WriteEntry("Inicio Normal Receiber IP 2 SG")

                        End If

                        Return True

                    End If

                    Return False
                ElseIf IsDBNull(rst_puerto_ip.Fields("puerto_sia_bosch_2").Value) = False AndAlso rst_puerto_ip.Fields("puerto_sia_bosch_2").Value.ToString <> "" AndAlso rst_puerto_ip.Fields("puerto_sia_bosch_2").Value.ToString = "True" AndAlso IsDBNull(rst_puerto_ip.Fields("Puerto1").Value) = False AndAlso rst_puerto_ip.Fields("Puerto1").Value.ToString <> "" Then

                    ' Reached only when the first branch fails; needs puerto_sia_bosch_2 to read
                    ' exactly "True" and Puerto1 to be non-empty, with ip5 to ip8 ignored.
                    valida_sg_ip2 = True

                    If My.Computer.Network.IsAvailable = True Then

                        Try
                            'Iniciar programa...
                            If Process.GetProcessesByName("Receiber").Length = 0 _
                            Then
                                eventlog_receiber.WriteEntry("Receiber IP 1 y 2 Procesos Pasado")

                                Process.Start(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\tellatra\" & "Receiber.exe", 6)
                                eventlog_receiber.WriteEntry("Inicio Normal Receiber IP 1 SG")

                            End If

                            Return True

                        Catch ex As Exception
                            eventlog_receiber.WriteEntry("Receiber IP 1 y 2 Error Iniciar Proceso: " & ex.Message)
                        End Try

                    End If

                    Return False

                End If

            End If

        Catch ex As Exception

            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Conectar Puerto IP 2 - Manual")

            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - carga_ip 4")
            ' Any exception outside the inner Try lands here; the Finally block still closes the
            ' recordset before control reaches the end label and the function returns False.
            Err.Clear() : GoTo error_conexion_ip

        Finally
            ' The recordset is closed on every way out, the Returns above included. State > 0
            ' means it is not adStateClosed.
            If Not rst_puerto_ip Is Nothing Then
                If rst_puerto_ip.State > 0 Then
                    rst_puerto_ip.Close()
                End If
                rst_puerto_ip = Nothing
            End If
        End Try

error_conexion_ip:


    End Function

End Class

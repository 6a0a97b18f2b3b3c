' Runs as a Windows service that turns queued alert rows in database tables into text messages
' handled by per-port worker threads. OnStart blocks until valida_service returns True, then loads
' settings from a local Jet database through base_dat and opens the main connection dbs. It then
' starts one thread for each port whose puerto_confN check passes, plus one registro thread. Each
' port thread polls its own queue table about once a second, takes the first row, builds an alert
' text, deletes the row, passes the text to its enviar_msg function, writes a history entry and
' marks itself alive in control_servicios. The port threads share dbs and rst_sms_conf, and they
' skip the queue while registro holds valida_registro at False; reset_modem aborts a port thread
' and starts a new one.
Imports System.ServiceProcess
Imports System.Timers
Imports System.IO.Ports
Imports System.Threading
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ADODB
Imports Mensajes_SMS.RemotePhoneService

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class mensajes
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' The constructor registers this source under this log only if the source does not exist yet;
    ''' if it is already registered elsewhere, entries go to that existing log.
    ''' </summary>
    Public Const EventLogSource As String = "SMS_Tellatra_Source"
    Public Const EventLogName As String = "SMS_Tellatra_Log"

    ''' <summary>
    ''' OnStop closes any of these four ports that is open and then clears the field.
    ''' </summary>
    Dim serialport1 As SerialPort
    Dim serialport2 As SerialPort
    Dim serialport3 As SerialPort
    Dim serialport4 As SerialPort

    ''' <summary>
    ''' reset_modem replaces these references with new threads after Abort, and OnStop sets them to
    ''' Nothing.
    ''' </summary>
    Private thread_puerto_1 As Thread
    Private thread_puerto_2 As Thread
    Private thread_puerto_3 As Thread
    Private thread_puerto_4 As Thread
    Private thread_registro As Thread
    Private thread_puerto_5 As Thread
    Private thread_puerto_6 As Thread
    Private thread_puerto_7 As Thread

    ''' <summary>
    ''' Opened once in OnStart and shared by every port thread and by reset_modem; its EOF state
    ''' gates each worker pass, and its "empresa" field heads every alert text.
    ''' </summary>
    Private rst_sms_conf As New ADODB.Recordset

    Dim contador1 As Integer
    Dim contador2 As Integer
    Dim contador3 As Integer
    Dim contador4 As Integer
    Dim contador5 As Integer
    Dim contador6 As Integer
    Dim contador7 As Integer

    Dim script1 As String = ""
    Dim script2 As String = ""
    Dim script3 As String = ""
    Dim script1_1 As String = ""
    Dim script2_1 As String = ""
    Dim script3_1 As String = ""

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub OnStart(ByVal args() As String)
        Try
            eventlog_sms.WriteEntry("On Start")
            ' Threads created after this point, including every port thread, default to Spanish
            ' formatting unless they set their own culture.
            System.Globalization.CultureInfo.DefaultThreadCurrentCulture = New System.Globalization.CultureInfo("es-ES")
            System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = New System.Globalization.CultureInfo("es-ES")

            ' Only a False result from valida_service waits 10 seconds and retries. Once it
            ' returns True, the loop exits even if server_rst was already open or carga_db failed,
            ' and in those cases no port thread is started.
            Do
                If valida_service() = True Then
                    ' base_dat opens server_rst, so the settings are loaded only when it is still
                    ' closed.
                    If server_rst.State = ADODB.ObjectStateEnum.adStateClosed Then
                        base_dat()
                        eventlog_sms.WriteEntry("Base Previa Cargada")

                        If carga_db(dbs, "tellatra") = True Then

                            base_datver()

                            ' Left open for the registro thread, which requeries it once a minute
                            ' and reads only its first row.
                            rst_registro = New ADODB.RecordsetClass
                            rst_registro.Open("select serie, estado from registro", _
                            dbs, _
                            ADODB.CursorTypeEnum.adOpenDynamic, _
                            ADODB.LockTypeEnum.adLockReadOnly)

                            eventlog_sms.WriteEntry("Base Tellatra Cargada")
                            rst_sms_conf.Open("select * from sms_conf", _
                                              dbs, _
                                              ADODB.CursorTypeEnum.adOpenDynamic, _
                                              ADODB.LockTypeEnum.adLockReadOnly)
                            ' Each status update has no WHERE clause, so it sets the column in
                            ' every row of sms_conf, and it runs before the thread starts. Port 7
                            ' starts without any status update.
                            If puerto_conf1(rst_sms_conf) = True Then
                                dbs.Execute("update sms_conf set estado1 = 'True', mensaje1 = 'Puerto1 Iniciado'")
                                thread_puerto_1 = New Thread(AddressOf puerto_1)
                                thread_puerto_1.Start()
                            End If
                            If puerto_conf2(rst_sms_conf) = True Then
                                dbs.Execute("update sms_conf set estado2 = 'True', mensaje2 = 'Puerto2 Iniciado'")
                                thread_puerto_2 = New Thread(AddressOf puerto_2)
                                thread_puerto_2.Start()
                            End If
                            If puerto_conf3(rst_sms_conf) = True Then
                                dbs.Execute("update sms_conf set estado3 = 'True', mensaje3 = 'Puerto3 Iniciado'")
                                thread_puerto_3 = New Thread(AddressOf puerto_3)
                                thread_puerto_3.Start()
                            End If
                            If puerto_conf4(rst_sms_conf) = True Then
                                dbs.Execute("update sms_conf set estado4 = 'True', mensaje4 = 'Puerto4 Iniciado'")
                                thread_puerto_4 = New Thread(AddressOf puerto_4)
                                thread_puerto_4.Start()
                            End If
                            If puerto_conf5(rst_sms_conf) = True Then
                                dbs.Execute("update sms_conf set estado5 = 'True', mensaje5 = 'Puerto5 Iniciado'")
                                thread_puerto_5 = New Thread(AddressOf puerto_5)
                                thread_puerto_5.Start()
                            End If
                            If puerto_conf6(rst_sms_conf) = True Then
                                dbs.Execute("update sms_conf set estado6 = 'True', mensaje6 = 'Puerto6 Iniciado'")
                                thread_puerto_6 = New Thread(AddressOf puerto_6)
                                thread_puerto_6.Start()
                            End If
                            If puerto_conf7(rst_sms_conf) = True Then
                                thread_puerto_7 = New Thread(AddressOf puerto_7)
                                thread_puerto_7.Start()
                            End If
                            ' Started last, so the port threads can make their first passes before
                            ' registro has evaluated the flag even once.
                            thread_registro = New Thread(AddressOf registro)
                            thread_registro.Start()

                            eventlog_sms.WriteEntry("Puertos Inicados")

                        End If
                        Exit Do
                    End If
                End If

                Thread.Sleep(10000)
            Loop
        Catch ex As Exception
            EventLog.WriteEntry(ex.Message, "Servicio Mensajes_SMS - mensajes - OnStart")
            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - OnStart")
            Err.Clear()
            ' The exception ends OnStart normally, and any port threads already started keep
            ' running.
            eventlog_sms.WriteEntry("Error al Iniciar Servicio")
        End Try

    End Sub

    Private Sub registro()
        ' OnStop does not end this loop: as a background thread it ends with the service's process.
        Thread.CurrentThread.IsBackground = True
        Try
            Do
                ' Requery reruns the query and moves to the first row. If the table is empty,
                ' reading Fields at EOF raises an error, which sends control to the catch below
                ' and a retry after 60 seconds.
                rst_registro.Requery()
                ' Trace: serie "A1" with estado False gives False; serie Null with estado False
                ' gives False; serie "" skips every check and gives True whatever estado holds.
                If Not IsDBNull(rst_registro.Fields("serie").Value) Then
                    If Not rst_registro.Fields("serie").Value.ToString = "" Then
                        If Not IsDBNull(rst_registro.Fields("estado").Value) Then
                            If rst_registro.Fields("estado").Value = False Then
                                ' Leaving the method ends this thread, and this method never sets
                                ' the flag back to True, so the port threads stay blocked for the
                                ' rest of the process.
                                valida_registro = False
                                Exit Sub
                            End If
                        End If
                    End If
                ElseIf Not IsDBNull(rst_registro.Fields("estado").Value) Then
                    If rst_registro.Fields("estado").Value = False Then
                        valida_registro = False
                        Exit Sub
                    End If
                End If

                valida_registro = True

                ' A change of estado reaches the port threads only at the next check, up to a
                ' minute later.
                Thread.Sleep(60000)
            Loop

        Catch ex As ThreadAbortException
            ' An Abort (the end of the process) ends this check instead of restarting it.
        Catch ex As Exception
            EventLog.WriteEntry(ex.Message, "Servicio Mensajes_SMS - mensajes - registro")
            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - registro")
            Err.Clear()
            Thread.Sleep(60000)
            ' The retry calls this method again on the same thread, after the 60-second wait.
            registro()
        End Try

    End Sub

    Protected Overrides Sub OnStop()
        Try
            ' Clearing these references does not stop the threads.
            thread_puerto_1 = Nothing
            thread_puerto_2 = Nothing
            thread_puerto_3 = Nothing
            thread_puerto_4 = Nothing
            thread_puerto_5 = Nothing
            thread_puerto_6 = Nothing
            thread_puerto_7 = Nothing
            thread_registro = Nothing

            System.Windows.Forms.Application.ExitThread()
            ' Every recordset is closed before serv_cn and dbs, the connections it was opened on.
            ' A State greater than zero means the object is not closed.
            If Not rst_registro Is Nothing Then
                If rst_registro.State > 0 Then
                    rst_registro.Close()
                End If
                rst_registro = Nothing
            End If
            If Not serialport1 Is Nothing Then
                If serialport1.IsOpen Then
                    serialport1.Close()
                End If
                serialport1 = Nothing
            End If
            If Not serialport2 Is Nothing Then
                If serialport2.IsOpen Then
                    serialport2.Close()
                End If
                serialport2 = Nothing
            End If
            If Not serialport3 Is Nothing Then
                If serialport3.IsOpen Then
                    serialport3.Close()
                End If
                serialport3 = Nothing
            End If
            If Not serialport4 Is Nothing Then
                If serialport4.IsOpen Then
                    serialport4.Close()
                End If
                serialport4 = Nothing
            End If
            If Not rst_sms_conf Is Nothing Then
                If rst_sms_conf.State > 0 Then
                    rst_sms_conf.Close()
                End If
                rst_sms_conf = Nothing
            End If
            If Not server_rst Is Nothing Then
                If server_rst.State > 0 Then
                    server_rst.Close()
                End If
                server_rst = Nothing
            End If
            If Not serv_cn Is Nothing Then
                If serv_cn.State > 0 Then
                    serv_cn.Close()
                End If
                serv_cn = Nothing
            End If
            If Not dbs Is Nothing Then
                If dbs.State > 0 Then
                    dbs.Close()
                End If
                dbs = Nothing
            End If
        Catch ex As Exception
            EventLog.WriteEntry(ex.Message, "Servicio Mensajes_SMS - mensajes - OnStop")
            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - OnStop")
            Err.Clear()
            eventlog_sms.WriteEntry("Error al detener Servicios")
        End Try

    End Sub

    Public Sub New()
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Creating an event source normally needs administrative rights, so a first run under a
        ' limited account can fail here.
        If Not EventLog.SourceExists(EventLogSource) Then
            EventLog.CreateEventSource(EventLogSource, EventLogName)
        End If

        ' Must be set before eventlog_sms.WriteEntry is first called in OnStart.
        eventlog_sms.Source = EventLogSource

    End Sub

    Private Sub base_dat()
        Try
            Dim base_conf As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\tellatra\server.dll"
            serv_cn = New ADODB.ConnectionClass
            ' The Jet provider opens the file as an Access-format database, whatever its
            ' extension.
            serv_cn.Open("Provider = Microsoft.Jet.OLEDB.4.0; data source=" & base_conf & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD")
            ' Only the first row of serv_com is read. The recordset stays open, which is what lets
            ' OnStart's closed-state check skip a second load.
            server_rst.Open("select * from serv_com", _
                                 serv_cn, _
                                 ADODB.CursorTypeEnum.adOpenDynamic, _
                                 ADODB.LockTypeEnum.adLockOptimistic)

            If IsDBNull(server_rst.Fields("lenguaje").Value) = False Then
                If Not server_rst.Fields("lenguaje").Value.ToString = "" Then
                    idioma = server_rst.Fields("lenguaje").Value.ToString()
                End If
            End If
            Try
                If IsDBNull(server_rst.Fields("justphone").Value) = False Then
                    If Not server_rst.Fields("justphone").Value.ToString = "" Then
                        ' telefono becomes True only when the text is exactly "True"; any other
                        ' value leaves it as it was.
                        If server_rst.Fields("justphone").Value.ToString = "True" Then
                            telefono = True
                        End If
                    End If
                End If
            Catch EX0 As Exception
                ' An error reading justphone, for example when the column does not exist, is
                ' dropped so that the language already read is kept.
                Err.Clear()
            End Try
        Catch ex As Exception
            eventlog_sms.WriteEntry("error basedat - " & ex.Message)
            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - base_dat")
            Err.Clear()
        End Try
    End Sub

    Private Sub reset_modem(ByVal modem As Integer)
        Try
            ' Only modems 1 to 5 are handled; any other number does nothing.
            If modem = 1 Then
                ' Abort raises ThreadAbortException in the worker, which ends its loop without the
                ' restart path. The call does not wait for that thread to finish, so the new
                ' thread can start while the old one is still unwinding.
                thread_puerto_1.Abort()
                If puerto_conf1(rst_sms_conf) Then
                    thread_puerto_1 = New Thread(AddressOf puerto_1)
                    thread_puerto_1.Start()
                End If
            ElseIf modem = 2 Then
                thread_puerto_2.Abort()
                If puerto_conf2(rst_sms_conf) Then
                    thread_puerto_2 = New Thread(AddressOf puerto_2)
                    thread_puerto_2.Start()
                End If
            ElseIf modem = 3 Then
                thread_puerto_3.Abort()
                If puerto_conf3(rst_sms_conf) Then
                    thread_puerto_3 = New Thread(AddressOf puerto_3)
                    thread_puerto_3.Start()
                End If
            ElseIf modem = 4 Then
                thread_puerto_4.Abort()
                If puerto_conf4(rst_sms_conf) Then
                    thread_puerto_4 = New Thread(AddressOf puerto_4)
                    thread_puerto_4.Start()
                End If
            ElseIf modem = 5 Then
                thread_puerto_5.Abort()
                If puerto_conf5(rst_sms_conf) Then
                    thread_puerto_5 = New Thread(AddressOf puerto_5)
                    thread_puerto_5.Start()
                End If
            End If
        Catch ex As Exception
            eventlog_sms.WriteEntry("Servicio Mensajes_SMS - mensajes - reset_modem - " & ex.Message)
            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - reset_modem")
            Err.Clear()
            ' The thread field is Nothing if that port never started or after OnStop, so Abort
            ' throws here. Ports 1 to 4 are then all marked failed in every sms_conf row,
            ' whichever modem was requested.
            dbs.Execute("update sms_conf set " & _
                              "estado1 = 'False', " & _
                              "mensaje1 = 'Falla Puerto 1 - Reset Modem', " & _
                              "estado2 = 'False', " & _
                              "mensaje2 = 'Falla Puerto 2  - Reset Modem'," & _
                              "estado3 = 'False', " & _
                              "mensaje3 = 'Falla Puerto 3  - Reset Modem'," & _
                              "estado4 = 'False', " & _
                              "mensaje4 = 'Falla Puerto 4  - Reset Modem'")
        End Try
    End Sub

    Private Sub puerto_1()
        ' id is a Double: the field text, for example "42", converts to 42 and turns back into
        ' "42" when concatenated into SQL.
        Dim id As Double, la_cuenta, nom_cuenta, num_part, particion, tipo, descripcion, fecha, hora, url As String, num_sms_1 As String
        Dim mensaje As String
        Dim rs_sms_msj1 As ADODB.Recordset
        ' OnStop does not end this loop: as a background thread it ends with the service's process.
        Thread.CurrentThread.IsBackground = True
        Try
            Do
                If valida_registro = False Then
                    ' While blocked, this update runs on every pass, about once a second, and no
                    ' queue row is read; the heartbeat below still runs.
                    dbs.Execute("update sms_conf set estado1 = 'False', mensaje1 = 'Registro Tellatra Bloqueado'")

                Else
                    If rst_sms_conf.EOF = False Then
                        If conf_puerto1(rst_sms_conf) = True Then
                            ' A new recordset is opened on each pass and closed again below, so
                            ' rows added since the last pass are seen.
                            rs_sms_msj1 = New ADODB.RecordsetClass
                            rs_sms_msj1.Open("select * from sms_msj_1", _
                            dbs, _
                            ADODB.CursorTypeEnum.adOpenDynamic, _
                            ADODB.LockTypeEnum.adLockReadOnly)

                            ' Only the first row is handled per pass, so the queue drains at one
                            ' row for each pass of about one second plus send time.
                            If rs_sms_msj1.EOF = False Then
                                rs_sms_msj1.MoveFirst()
                                id = rs_sms_msj1.Fields("id").Value.ToString

                                ' A row whose cuenta is "@" is a marker: it is deleted without
                                ' sending. Trace for an empty queue: one pass inserts "@", the
                                ' next pass deletes it, and this repeats for as long as the queue
                                ' stays empty.
                                If rs_sms_msj1.Fields("cuenta").Value.ToString = "@" Then
                                    dbs.Execute("delete from sms_msj_1 where id = " & id)
                                Else
                                    la_cuenta = lea_text(rs_sms_msj1.Fields("cuenta").Value.ToString)
                                    nom_cuenta = lea_text(rs_sms_msj1.Fields("nom_cuenta").Value.ToString)
                                    num_part = lea_text(rs_sms_msj1.Fields("num_part").Value.ToString)
                                    particion = lea_text(rs_sms_msj1.Fields("particion").Value.ToString)
                                    tipo = lea_text(rs_sms_msj1.Fields("tipo").Value.ToString)
                                    descripcion = lea_text(rs_sms_msj1.Fields("descripcion").Value.ToString)
                                    fecha = lea_text(rs_sms_msj1.Fields("fecha").Value.ToString)
                                    hora = lea_text(rs_sms_msj1.Fields("hora").Value.ToString)
                                    url = lea_text(rs_sms_msj1.Fields("url").Value.ToString)

                                    ' The text has seven lines, for example: "ALERTA DE -
                                    ' <empresa>", "<fecha> - <hora>", "<cuenta> - <nom_cuenta>",
                                    ' "<num_part> - <particion>", "<tipo>", "<descripcion>",
                                    ' "<url>".
                                    mensaje = "ALERTA DE - " & rst_sms_conf.Fields("empresa").Value.ToString & Environment.NewLine & _
                                                    fecha & " - " & hora & Environment.NewLine & _
                                                    la_cuenta & " - " & nom_cuenta & Environment.NewLine & _
                                                    num_part & " - " & particion & Environment.NewLine & _
                                                    tipo & Environment.NewLine & _
                                                    descripcion & Environment.NewLine & _
                                                    url

                                    ' The row is deleted before sending, so a failed send is not
                                    ' retried from the queue; it survives only in the "Error Modem
                                    ' 1" history entry.
                                    dbs.Execute("delete from sms_msj_1 where id = '" & id & "'")
                                    Try
                                        ' No send is attempted when num_sms1 is Null or empty, but
                                        ' the history entry below is still written.
                                        If IsDBNull(rs_sms_msj1.Fields("num_sms1").Value) = False Then
                                            If Not rs_sms_msj1.Fields("num_sms1").Value.ToString = "" Then
                                                num_sms_1 = rs_sms_msj1.Fields("num_sms1").Value.ToString
                                                enviar_msg_1(rs_sms_msj1.Fields("num_sms1").Value.ToString, mensaje)
                                            End If
                                        End If
                                    Catch ex0 As Exception
                                        ' The date and the time are passed, for example
                                        ' 2024-03-05 and 14:30:00.
                                        ' Converting to UTC and back to local gives the same
                                        ' local time as Now.
                                        carga_hst_db("Error Modem 1", _
                                            Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd"), _
                                            Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), _
                                            num_sms_1 & " - " & mensaje & "-" & ex0.Message)
                                        Err.Clear()
                                    End Try

                                    ' This entry is written whether or not the send succeeded, so
                                    ' a failed send leaves both an error entry and this one.
                                    If (carga_hst_db("Modem 1", _
                                    Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd"), _
                                    Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), _
                                    num_sms_1 & " - " & mensaje) = True) Then

                                    End If
                                End If
                            Else
                                ' See the marker handling above: an empty queue gets one "@" row.
                                dbs.Execute("insert into sms_msj_1(cuenta)values('@')")

                            End If
                            If Not rs_sms_msj1 Is Nothing Then
                                If rs_sms_msj1.State > 0 Then
                                    rs_sms_msj1.Close()
                                End If
                                rs_sms_msj1 = Nothing
                            End If
                        Else
                            EventLog.WriteEntry("No Está configurado el Puerto 1", "Módem 1")
                        End If
                    End If
                End If

                ' The heartbeat runs on every pass, whether or not a message was handled.
                Thread.Sleep(1000)
                Dim rst_control As New ADODB.Recordset
                Try

                    rst_control.Open("select puerto_1 from control_servicios", _
                          dbs, _
                          ADODB.CursorTypeEnum.adOpenDynamic, _
                          ADODB.LockTypeEnum.adLockReadOnly)

                    If rst_control.EOF = False Then
                        ' The update has no WHERE clause and marks puerto_1 in every row; a new
                        ' row is added only when the table is empty.
                        dbs.Execute("update control_servicios set puerto_1 ='True'")

                    Else

                        dbs.Execute("insert into control_servicios(puerto_1) value ('True')")
                    End If
                    If rst_control.State > 0 Then rst_control.Close()
                Catch ex2 As Exception
                    ' Heartbeat errors are dropped so the polling loop keeps going.
                    Err.Clear()

                    If Not rst_control Is Nothing Then
                        If rst_control.State > 0 Then
                            rst_control.Close()
                        End If
                        rst_control = Nothing
                    End If
                End Try
            Loop

        Catch ex As ThreadAbortException
            ' An Abort (reset_modem, the end of the process) ends this loop instead of restarting it.
        Catch ex As Exception
            If Not rs_sms_msj1 Is Nothing Then
                If rs_sms_msj1.State > 0 Then
                    rs_sms_msj1.Close()
                End If
                rs_sms_msj1 = Nothing
            End If

            EventLog.WriteEntry(ex.Message, "Módem 1")
            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - puerto_1")
            Err.Clear()
            Thread.Sleep(1000)
            ' After an error the loop restarts on a new thread one second later. Any
            ' recordset left open is closed first.
            inicialize_1()
        End Try
    End Sub
End Class

' Runs as a Windows service that watches a flag table and, when asked, stops and restarts a fixed
' list of other Windows services, then reopens its own database connections. OnStart hands startup
' to a background thread that polls valida_service every 10 seconds. Once it succeeds, that thread
' opens the server file through base_dat, calls base_datver, opens dbs through carga_db and
' launches verificacion_replica on a second background thread. That loop reads the replicador
' table every 2 seconds, and when reinicia is True and estado is 0 it closes its connections,
' stops seven services, starts them again, reloads the connections and rewrites the flags. The
' connection and recordset fields dbs, serv_cn, base_ver and server_rst are shared by these
' threads and by OnStop, which closes whichever are open.
Imports System.ServiceProcess
Imports System.Configuration.Install


Public Class Service1
    ''' <summary>
    ''' Holds the latest thread running verificacion_replica; each restart of the loop assigns a new
    ''' thread here, and earlier threads are never joined or stopped.
    ''' </summary>
    Private thread_verificacion As System.Threading.Thread
    ''' <summary>
    ''' The source is registered against EventLogName only when it does not exist yet, so changing
    ''' EventLogName after the first run leaves the existing source tied to the log it was first
    ''' created in.
    ''' </summary>
    Public Const EventLogSource As String = "EVENT_CTR_Replica_Tellatra_Source"
    Public Const EventLogName As String = "EVENT_CTR_Replica_tellatra_Log"

    ''' <summary>
    ''' Registers the event source if it is missing and binds eventlog_replica to it. Any exception
    ''' is swallowed, for example when the process cannot create a source, so construction always
    ''' completes; if the failure happens before the Source assignment, later WriteEntry calls run
    ''' without that source set.
    ''' </summary>
    Public Sub New()
        Try

            InitializeComponent()
            ' SourceExists and CreateEventSource are only attempted after InitializeComponent has
            ' created eventlog_replica, because the next assignment needs that component.
            If Not System.Diagnostics.EventLog.SourceExists(EventLogSource) Then
                System.Diagnostics.EventLog.CreateEventSource(EventLogSource, EventLogName)
            End If
            eventlog_replica.Source = EventLogSource

        Catch ex As Exception
            ' The error is cleared and not logged, since the event log may be the very thing that
            ' failed to set up.
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' On a separate thread, waits until valida_service returns True or a load step fails, checking
    ''' again every 10 seconds; OnStart returns at once.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Add code here to start your service. This method should set things
        ' in motion so your service can do its work.

        Globalization.CultureInfo.DefaultThreadCurrentCulture = New System.Globalization.CultureInfo("es-ES")
        ' Together with the line above, sets the default culture for threads created afterwards,
        ' so the startup thread and the verification thread both format and parse values as es-ES;
        ' threads that already exist keep their own culture.
        Globalization.CultureInfo.DefaultThreadCurrentUICulture = New System.Globalization.CultureInfo("es-ES")

        ' Startup runs on its own thread so OnStart returns at once to the service control
        ' manager. The loop ends either after the verification thread is launched or at the first
        ' failed load step, and nothing retries after such a failure, so the service keeps running
        ' without a verification loop.
        Dim inicio_th As New System.Threading.Thread(Sub()
        Try
            While True
                ' valida_service is polled until it returns True. For example, if it returns False
                ' twice and True on the third check, startup begins about 20 seconds after the
                ' thread starts, because each False result is followed by a 10-second sleep.
                If valida_service() = True Then
                    'Cargo Base de datos Server y Bases de Tellatra
                    If base_dat() = False Then Exit While
                    eventlog_replica.WriteEntry("Carga Base_dat")
                    ' The result of base_datver is not checked, so startup continues even if it
                    ' did not load anything.
                    base_datver()
                    eventlog_replica.WriteEntry("Carga Base_dat_ver")
                    ' A fresh connection object goes into the shared dbs field before carga_db
                    ' opens it; verificacion_replica queries this same field and OnStop closes it.
                    dbs = New ADODB.Connection
                    If carga_db(dbs, "tellatra") = False Then Exit While
                    eventlog_replica.WriteEntry("Carga Base_dat Tellatra")
                    ' The verification thread starts only after dbs has been loaded, because its
                    ' first query runs on dbs. IsBackground lets the process end without waiting
                    ' for it.
                    thread_verificacion = New System.Threading.Thread(AddressOf verificacion_replica)
                    thread_verificacion.IsBackground = True
                    thread_verificacion.Start()
                    eventlog_replica.WriteEntry("Inicia Thread")
                    ' Leaves the polling loop once the worker is running, so valida_service is not
                    ' called again.
                    Exit While
                End If
                System.Windows.Forms.Application.DoEvents()
                ' 10000 ms gives the 10-second gap between checks of valida_service.
                System.Threading.Thread.Sleep(10000)
            End While

        Catch ex As Exception
            ' Any exception ends the startup thread after being written to both the event log and
            ' errors_log; no verification thread is started in that case.
            eventlog_replica.WriteEntry("Error Replica Control - OnStart - " & ex.Message)
            errors_log(ex.Message, "Error Replica Control - Service1 OnStart ")
            Err.Clear()
        End Try
                                                      End Sub)
        inicio_th.IsBackground = True
        inicio_th.Start()


    End Sub

    ''' <summary>
    ''' Closes the shared ADODB objects: server_rst before serv_cn, the connection it was opened on,
    ''' then base_ver and dbs. ADO State 0 means closed, so Close is only called on objects that are
    ''' open, and each field is set to Nothing so later checks see it as gone. The background
    ''' threads are not signalled here.
    ''' </summary>
    Protected Overrides Sub OnStop()
        ' Add code here to perform any tear-down necessary to stop your service.
        Try

            If server_rst IsNot Nothing Then
                If server_rst.State > 0 Then server_rst.Close()
                server_rst = Nothing
            End If

            If serv_cn IsNot Nothing Then
                If serv_cn.State > 0 Then serv_cn.Close()
                serv_cn = Nothing
            End If

            If base_ver IsNot Nothing Then
                If base_ver.State > 0 Then base_ver.Close()
                base_ver = Nothing
            End If

            If dbs IsNot Nothing Then
                If dbs.State > 0 Then dbs.Close()
                dbs = Nothing
            End If


        Catch ex As Exception
            eventlog_replica.WriteEntry("Error OnStop - " & ex.Message)
            errors_log(ex.Message, "Error Replicador - Service1 OnStop ")
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the Jet database file under the common application data folder into serv_cn. It
    ''' returns True only when Existe reports the serv_com table and that table has at least one
    ''' row; that row is left open in server_rst, which OnStop closes later. A missing table, an
    ''' empty table or any exception gives False, and exceptions are also logged.
    ''' </summary>
    Private Function base_dat() As Boolean
        Try
            ' Built from the common application data folder, for example
            ' C:\ProgramData\tellatra\server.dll.
            Dim path_serv As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\tellatra\server.dll"
            ' Create a connection.
            serv_cn = New ADODB.Connection
            ' The Jet 4.0 OLE DB provider opens the file as a Jet database whatever its extension;
            ' this provider is only available to 32-bit processes, so the service must run as
            ' 32-bit for this call to work.
            serv_cn.Open("Provider = Microsoft.Jet.OLEDB.4.0; " &
                                  "data source=" & path_serv & ";Jet OLEDB:Database Password=<DB_PASSWORD>")
            If Existe(serv_cn, "serv_com") = True Then

                ' The recordset opens on the shared serv_cn connection with a dynamic cursor and
                ' optimistic locking, and stays open after this function returns.
                server_rst.Open("select * from serv_com", serv_cn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                ' Right after Open, EOF is True only when the query returned no rows, so this is
                ' the empty-table test.
                If server_rst.EOF = False Then
                    Return True
                Else
                    Return False
                End If

            Else

                Return False
            End If

        Catch ex As Exception

            eventlog_replica.WriteEntry("Error Replica control - Base_dat - " & ex.Message)
            errors_log(ex.Message, "Error Replica control - Service1 Base_dat ")
            Err.Clear()
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Starts the verification loop again on a new background thread; it is called from
    ''' verificacion_replica's catch so that one failed pass does not end checking for good. If the
    ''' first Start throws, it tries once more, and an exception on that second try goes up to the
    ''' caller.
    ''' </summary>
    Private Sub verificacion_replica_inicia()
        Try
            thread_verificacion = New System.Threading.Thread(AddressOf verificacion_replica)
            thread_verificacion.IsBackground = True
            thread_verificacion.Start()
        Catch ex As Exception
            Err.Clear()
            thread_verificacion = New System.Threading.Thread(AddressOf verificacion_replica)
            thread_verificacion.IsBackground = True
            thread_verificacion.Start()
        End Try

    End Sub

    ''' <summary>
    ''' Checks replicador every 2 seconds on the shared dbs connection. When the first row has
    ''' reinicia True and estado 0, it runs the full restart sequence and then updates every row so
    ''' the same condition does not fire on the next pass. Any exception ends this thread after a
    ''' replacement has been started through verificacion_replica_inicia, so checking resumes on a
    ''' new thread.
    ''' </summary>
    Private Sub verificacion_replica()

        ' capturar errores

        Try
            ' One controller variable is reused for every service and cleared after each block.
            Dim sc As ServiceController

            While True
                'Ingreso a rev y ver.
                Dim rst As New ADODB.Recordset

                ' Only the first row returned is examined; an empty table leaves nothing to do on
                ' that pass.
                rst.Open("select reinicia,estado from replicador", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                If rst.EOF = False Then
                    ' Both fields are compared as text: reinicia must render as "True" and estado
                    ' as "0". For example, reinicia True with estado 1 skips the restart, and so
                    ' does reinicia False with estado 0. A Null field renders as an empty string,
                    ' so it fails the test.
                    If rst.Fields("reinicia").Value.ToString = "True" And rst.Fields("estado").Value.ToString = "0" Then

                        eventlog_replica.WriteEntry("Reincia Replica - Reinicia True Estado 0")

                        ' The recordset and both shared connections are closed and cleared before
                        ' any service is touched; base_datver and carga_db reopen them further
                        ' down. Because rst is Nothing after this, the cleanup at the end of the
                        ' pass skips it.
                        rst.Close()
                        rst = Nothing
                        dbs.Close()
                        dbs = Nothing

                        base_ver.Close()
                        base_ver = Nothing

                        'cierre de servicios
                        Try
                            eventlog_replica.WriteEntry("Reincia Replica - Inicia Cierre de Servicios Tellatra")
                            ' Each service has its own Try block, so a service that is missing or
                            ' fails to stop is logged and the sequence moves on to the next one.
                            sc = New ServiceController("Tellatra Control")

                            ' Stop is sent only when the service is neither Stopped nor
                            ' StopPending, and a service already in StopPending is not waited for.
                            ' The wait loop refreshes the cached status until it reads Stopped and
                            ' has no time limit, so a service that never stops keeps this thread
                            ' here.
                            If Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) And Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                                sc.Stop()
                                While Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped)
                                    sc.Refresh()
                                    System.Windows.Forms.Application.DoEvents()

                                End While
                            End If
                            If sc IsNot Nothing Then
                                sc = Nothing
                            End If

                            eventlog_replica.WriteEntry("Reincia Replica - Cierre Tellatra Control")
                        Catch ex As Exception
                            eventlog_replica.WriteEntry("Reincia Replica - Cierre Tellatra Control - " & ex.Message)
                            errors_log(ex.Message, "Error Reincia Replica - Cierre Tellatra Control ")
                            Err.Clear()
                        End Try

                        Try
                            ' Same stop-and-wait pattern as the block above, applied to the next
                            ' service in the fixed order.
                            sc = New ServiceController("Tellatra Mail")

                            If Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) And Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                                sc.Stop()
                                While Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped)
                                    sc.Refresh()
                                    System.Windows.Forms.Application.DoEvents()
                                End While
                            End If
                            If sc IsNot Nothing Then
                                sc = Nothing
                            End If
                            eventlog_replica.WriteEntry("Reincia Replica - Cierre Tellatra Mail")
                        Catch ex As Exception
                            eventlog_replica.WriteEntry("Reincia Replica - Cierre Tellatra Mail - " & ex.Message)
                            errors_log(ex.Message, "Error Reincia Replica - Cierre Tellatra Mail ")
                            Err.Clear()
                        End Try

                        Try
                            sc = New ServiceController("Tellatra Receiber")

                            If Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) And Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                                sc.Stop()
                                While Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped)
                                    sc.Refresh()
                                    System.Windows.Forms.Application.DoEvents()
                                End While
                            End If
                            If sc IsNot Nothing Then
                                sc = Nothing
                            End If
                            eventlog_replica.WriteEntry("Reincia Replica - Cierre Tellatra Receiber")

                        Catch ex As Exception

                            eventlog_replica.WriteEntry("Reincia Replica - Cierre Tellatra Receiber - " & ex.Message)
                            errors_log(ex.Message, "Error Reincia Replica - Cierre Tellatra Receiber ")
                            Err.Clear()
                        End Try

                        Try
                            sc = New ServiceController("Tellatra Receiber IP GPS")

                            If Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) And Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                                sc.Stop()
                                While Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped)
                                    sc.Refresh()
                                    System.Windows.Forms.Application.DoEvents()
                                End While
                            End If
                            If sc IsNot Nothing Then
                                sc = Nothing
                            End If
                            eventlog_replica.WriteEntry("Reincia Replica - Cierre Tellatra Receiber IP GPS")

                        Catch ex As Exception

                            eventlog_replica.WriteEntry("Reincia Replica - Cierre Tellatra Receiber IP GPS - " & ex.Message)
                            errors_log(ex.Message, "Error Reincia Replica - Cierre Tellatra Receiber IP GPS ")
                            Err.Clear()
                        End Try

                        Try
                            sc = New ServiceController("Tellatra SMS")

                            If Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) And Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                                sc.Stop()
                                While Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped)
                                    sc.Refresh()
                                    System.Windows.Forms.Application.DoEvents()
                                End While
                            End If
                            If sc IsNot Nothing Then
                                sc = Nothing
                            End If
                            eventlog_replica.WriteEntry("Reincia Replica - Cierre Tellatra SMS")
                        Catch ex As Exception
                            eventlog_replica.WriteEntry("Reincia Replica - Cierre Tellatra SMS - " & ex.Message)
                            errors_log(ex.Message, "Error Reincia Replica - Cierre Tellatra SMS ")
                            Err.Clear()
                        End Try

                        Try
                            sc = New ServiceController("Tellatra Telegram")

                            If Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) And Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                                sc.Stop()
                                While Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped)
                                    sc.Refresh()
                                    System.Windows.Forms.Application.DoEvents()
                                End While
                            End If
                            If sc IsNot Nothing Then
                                sc = Nothing
                            End If
                            eventlog_replica.WriteEntry("Reincia Replica - Cierre Tellatra Telegram")
                        Catch ex As Exception
                            eventlog_replica.WriteEntry("Reincia Replica - Cierre Tellatra Telegram - " & ex.Message)
                            errors_log(ex.Message, "Error Reincia Replica - Cierre Tellatra Telegram ")
                            Err.Clear()
                        End Try

                        Try
                            ' The service named Mysql is stopped last, after the six services
                            ' before it, and it is started first below.
                            sc = New ServiceController("Mysql")

                            If Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) And Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                                sc.Stop()
                                While Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped)
                                    sc.Refresh()
                                    System.Windows.Forms.Application.DoEvents()
                                End While
                            End If
                            If sc IsNot Nothing Then
                                sc = Nothing
                            End If
                            eventlog_replica.WriteEntry("Reincia Replica - Cierre Mysql")
                        Catch ex As Exception
                            eventlog_replica.WriteEntry("Reincia Replica - Cierre Mysql - " & ex.Message)
                            errors_log(ex.Message, "Error Reincia Replica - Cierre Mysql")
                            Err.Clear()
                        End Try
                        ' Logged once the stop blocks have finished, whether or not each one
                        ' succeeded.
                        eventlog_replica.WriteEntry("Reincia Replica - Servicios Detenidos")

                        'inicio de servicios
                        Try
                            ' Start is sent only when the service is Stopped or StopPending; a
                            ' service found Running or in any other state is left as it is. The
                            ' wait for Running has no time limit.
                            sc = New ServiceController("Mysql")
                            If sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or sc.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                                sc.Start()
                                While Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Running)
                                    sc.Refresh()
                                    System.Windows.Forms.Application.DoEvents()
                                End While
                            End If
                            If sc IsNot Nothing Then
                                sc = Nothing
                            End If
                            eventlog_replica.WriteEntry("Reincia Replica - Iniciado Mysql")
                        Catch ex As Exception
                            eventlog_replica.WriteEntry("Reincia Replica - Iniciado Mysql - " & ex.Message)
                            errors_log(ex.Message, "Error Reincia Replica - Iniciado Mysql")
                            Err.Clear()
                        End Try

                        'vuelvo a cargar las bases
                        'Cargo Base de datos Server y Bases de Tellatra
                        base_datver()
                        ' base_datver and carga_db run again after the service named Mysql has
                        ' been restarted and before the other six are started.
                        eventlog_replica.WriteEntry("Reincia Replica - Iniciado Base_datver")
                        ' A new connection object replaces the one closed above. If carga_db
                        ' returns False, only the log line is skipped; the service restarts and
                        ' the update below still run on this connection.
                        dbs = New ADODB.ConnectionClass
                        If carga_db(dbs, "tellatra") = True Then eventlog_replica.WriteEntry("Reincia Replica - Iniciado Base Datos Tellatra")

                        'inicio de servicios
                        Try
                            ' The six remaining services are started in the same order in which
                            ' they were stopped.
                            sc = New ServiceController("Tellatra Control")
                            If sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or sc.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                                sc.Start()
                                While Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Running)
                                    sc.Refresh()
                                    System.Windows.Forms.Application.DoEvents()
                                End While
                            End If
                            If sc IsNot Nothing Then
                                sc = Nothing
                            End If
                            eventlog_replica.WriteEntry("Reincia Replica - Iniciado Tellatra Control")
                        Catch ex As Exception
                            eventlog_replica.WriteEntry("Reincia Replica - Iniciado Tellatra Control - " & ex.Message)
                            errors_log(ex.Message, "Error Reincia Replica - Iniciado Tellatra Control")
                            Err.Clear()
                        End Try

                        Try
                            sc = New ServiceController("Tellatra Mail")
                            If sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or sc.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                                sc.Start()
                                While Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Running)
                                    sc.Refresh()
                                    System.Windows.Forms.Application.DoEvents()
                                End While
                            End If
                            If sc IsNot Nothing Then
                                sc = Nothing
                            End If
                            eventlog_replica.WriteEntry("Reincia Replica - Iniciado Tellatra Mail")
                        Catch ex As Exception
                            eventlog_replica.WriteEntry("Reincia Replica - Iniciado Tellatra Mail - " & ex.Message)
                            errors_log(ex.Message, "Error Reincia Replica - Iniciado Tellatra Mail")
                            Err.Clear()
                        End Try

                        Try
                            sc = New ServiceController("Tellatra Receiber")
                            If sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or sc.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                                sc.Start()
                                While Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Running)
                                    sc.Refresh()
                                    System.Windows.Forms.Application.DoEvents()
                                End While
                            End If
                            If sc IsNot Nothing Then
                                sc = Nothing
                            End If
                            eventlog_replica.WriteEntry("Reincia Replica - Iniciado Tellatra Receiber")
                        Catch ex As Exception
                            eventlog_replica.WriteEntry("Reincia Replica - Iniciado Tellatra Receiber - " & ex.Message)
                            errors_log(ex.Message, "Error Reincia Replica - Iniciado Tellatra Receiber")
                            Err.Clear()
                        End Try

                        Try
                            sc = New ServiceController("Tellatra Receiber IP GPS")
                            If sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or sc.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                                sc.Start()
                                While Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Running)
                                    sc.Refresh()
                                    System.Windows.Forms.Application.DoEvents()
                                End While
                            End If
                            If sc IsNot Nothing Then
                                sc = Nothing
                            End If
                            eventlog_replica.WriteEntry("Reincia Replica - Iniciado Tellatra Receiber IP GPS")
                        Catch ex As Exception
                            eventlog_replica.WriteEntry("Reincia Replica - Iniciado Tellatra Receiber IP GPS - " & ex.Message)
                            errors_log(ex.Message, "Error Reincia Replica - Iniciado Tellatra Receiber IP GPS")
                            Err.Clear()
                        End Try

                        Try
                            sc = New ServiceController("Tellatra SMS")
                            If sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or sc.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                                sc.Start()
                                While Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Running)
                                    sc.Refresh()
                                    System.Windows.Forms.Application.DoEvents()
                                End While
                            End If
                            If sc IsNot Nothing Then
                                sc = Nothing
                            End If
                            eventlog_replica.WriteEntry("Reincia Replica - Iniciado Tellatra SMS")
                        Catch ex As Exception
                            eventlog_replica.WriteEntry("Reincia Replica - Iniciado Tellatra SMS - " & ex.Message)
                            errors_log(ex.Message, "Error Reincia Replica - Iniciado Tellatra SMS")
                            Err.Clear()
                        End Try

                        Try
                            sc = New ServiceController("Tellatra Telegram")
                            If sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or sc.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                                sc.Start()
                                While Not sc.Status.Equals(ServiceProcess.ServiceControllerStatus.Running)
                                    sc.Refresh()
                                    System.Windows.Forms.Application.DoEvents()
                                End While
                            End If
                            If sc IsNot Nothing Then
                                sc = Nothing
                            End If
                            eventlog_replica.WriteEntry("Reincia Replica - Iniciado Tellatra Telegram")
                        Catch ex As Exception
                            eventlog_replica.WriteEntry("Reincia Replica - Iniciado Tellatra Telegram - " & ex.Message)
                            errors_log(ex.Message, "Error Reincia Replica - Iniciado Tellatra Telegram")
                            Err.Clear()
                        End Try

                        ' Updates every row of replicador, since there is no WHERE clause. Setting
                        ' reinicia to False and estado to 1 makes the test above fail on the next
                        ' pass, so the restart runs once per request; reinicia1 and estado1 are
                        ' set here but not read in this code.
                        dbs.Execute("update replicador set reinicia = 'False', estado ='1', reinicia1 = 'True', estado1 ='0'")
                        eventlog_replica.WriteEntry("Replicador Resetaeado")

                    End If
                End If

                ' After a restart pass rst is already Nothing, so this only closes the recordset
                ' left open by a normal pass; a State above 0 means it is open.
                If rst IsNot Nothing Then
                    If rst.State > 0 Then rst.Close()
                    rst = Nothing
                End If

                ' 2000 ms between passes: a flag written just after a read is seen on the next
                ' query, about 2 seconds later.
                System.Threading.Thread.Sleep(2000)
            End While

        Catch ex As Exception

            ' The error is logged to both the event log and errors_log before the loop is
            ' restarted.
            eventlog_replica.WriteEntry("Error Replica Control - verificacion_replica - " & ex.Message)
            errors_log(ex.Message, "Error Replica Control - Service1 verificacion_replica ")

            Err.Clear()

            ' Starts a new verification thread; this thread then leaves the method and ends, so
            ' only one loop keeps running.
            verificacion_replica_inicia()

        End Try
    End Sub

End Class

' Runs the service start-up: OnStart keeps polling every 10 seconds until valida_service passes
' and server_rst is closed, then makes one configuration load. That load calls base_dat to open
' the local Jet database and read the language into idioma, and calls carga_db to open the
' tellatra database. It then reads the first whats_cfg row and starts the Telegram bot and the
' WhatsApp senders whose settings are filled in. Progress is reported in two places: in
' whats_cfg.estado and mensaje, in English or Spanish according to idioma, and in the event log.
' OnStop closes the recordsets before the connections they depend on, and then ends the process.
Imports System.Globalization
Imports System.Net
Imports System.Threading
Imports ADODB

Partial Public Class Telegram
    Inherits System.ServiceProcess.ServiceBase

    ' Source and name of the Windows Event Log to which log entries for this service are written
    ''' <summary>
    ''' Ends with a backslash, so file names can be appended directly.
    ''' </summary>
    Dim _FILEPATH As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\tellatra\images\"
    ''' <summary>
    ''' Holds the whats_cfg recordset; OnStart replaces it on each load, and OnStop closes it and
    ''' clears it.
    ''' </summary>
    Dim rst_what_cfg As Recordset = New ADODB.Recordset

    ''' <summary>
    ''' Does not return until one configuration load has run, or until an exception ends the loop,
    ''' so service start-up blocks for that long.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)


        '****** Setups the Culture of the Application ***'
        CultureInfo.DefaultThreadCurrentCulture = New CultureInfo("es-ES")
        CultureInfo.DefaultThreadCurrentUICulture = New CultureInfo("es-ES")
        '******* End Setup ******'
        Try

            While True
                ' A load is attempted only when valida_service returns True and server_rst is
                ' still closed; otherwise control falls through to the 10-second sleep and the
                ' check repeats.
                If valida_service() = True Then
                    If server_rst.State = ObjectStateEnum.adStateClosed Then

                        ' base_dat must run first because it sets idioma, which picks the language
                        ' of every status message written below.
                        base_dat()
                        eventlog_siss.WriteEntry("Base Previa Cargada")
                        base_datver()
                        If carga_db(dbs, "tellatra") = True Then
                            eventlog_siss.WriteEntry("Base Datos Tellatra Cargada")

                            rst_what_cfg = New ADODB.Recordset
                            ' Read-only cursor; only the first row is ever used, so any extra rows
                            ' in whats_cfg are ignored.
                            rst_what_cfg.Open("select * from whats_cfg;", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If rst_what_cfg.EOF = False Then
                                rst_what_cfg.MoveFirst()


                                ' Each setting is copied into its shared variable only when the
                                ' column is neither DBNull nor empty, so a blank column leaves
                                ' whatever value that variable already held.
                                If IsDBNull(rst_what_cfg.Fields("empresa").Value) = False Then
                                    If rst_what_cfg.Fields("empresa").Value.ToString <> "" Then
                                        empresa = rst_what_cfg.Fields("empresa").Value.ToString
                                    End If
                                End If
                                If IsDBNull(rst_what_cfg.Fields("url_cam").Value) = False Then
                                    If rst_what_cfg.Fields("url_cam").Value.ToString <> "" Then
                                        server_url = rst_what_cfg.Fields("url_cam").Value.ToString
                                    End If
                                End If
                                If IsDBNull(rst_what_cfg.Fields("password").Value) = False Then
                                    If rst_what_cfg.Fields("password").Value.ToString <> "" Then
                                        ' The password column is used as the bot token and is
                                        ' placed into the Bot API URL path below.
                                        _TOKEN = rst_what_cfg.Fields("password").Value.ToString
                                        Dim wc As New WebClient()
                                        ServicePointManager.Expect100Continue = True
                                        ' 3072 is the numeric value of SecurityProtocolType.Tls12;
                                        ' assigning it replaces the process-wide protocol set
                                        ' before the HTTPS request to api.telegram.org is made.
                                        ServicePointManager.SecurityProtocol = CType(3072, SecurityProtocolType)
                                        ' The handler is attached before the download starts so
                                        ' that completion is delivered to GetMe.
                                        AddHandler wc.DownloadStringCompleted, AddressOf GetMe
                                        Dim url As String = "https://api.telegram.org/bot" & _TOKEN & "/getme"
                                        ' Asynchronous: execution continues at once, so GetMe may
                                        ' later overwrite the mensaje written below with its own
                                        ' status.
                                        wc.DownloadStringAsync(New Uri(url))
                                        If idioma = "English" Then
                                            ' The update has no WHERE clause, so every whats_cfg
                                            ' row is changed; each later successful branch
                                            ' overwrites mensaje again, and the stored text
                                            ' reflects the last component started or GetMe's
                                            ' reply, whichever writes last.
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Start Telegram'")
                                        Else
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Telegram Iniciado'")
                                        End If

                                        eventlog_siss.WriteEntry("Start Telegram")
                                        ' Called without waiting for the getme reply, so the bot
                                        ' starts even if the token later turns out to be rejected.
                                        inicia_telegram()

                                    End If
                                End If
                                ' Columns url_svr through url_svr7 fill whats_svr through
                                ' whats_svr7, and the messages are numbered one higher than the
                                ' column suffix; for example, url_svr3 reports Whatsapp4.
                                If IsDBNull(rst_what_cfg.Fields("url_svr").Value) = False Then
                                    If rst_what_cfg.Fields("url_svr").Value.ToString <> "" Then
                                        whats_svr = rst_what_cfg.Fields("url_svr").Value.ToString
                                        If idioma = "English" Then
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Start Whatsapp1'")
                                        Else
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Whatsapp1 Iniciado'")
                                        End If

                                    End If
                                End If
                                If IsDBNull(rst_what_cfg.Fields("url_svr1").Value) = False Then
                                    If rst_what_cfg.Fields("url_svr1").Value.ToString <> "" Then
                                        whats_svr1 = rst_what_cfg.Fields("url_svr1").Value.ToString
                                        If idioma = "English" Then
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Start Whatsapp2'")
                                        Else
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Whatsapp2 Iniciado'")
                                        End If

                                    End If
                                End If
                                If IsDBNull(rst_what_cfg.Fields("url_svr2").Value) = False Then
                                    If rst_what_cfg.Fields("url_svr2").Value.ToString <> "" Then
                                        whats_svr2 = rst_what_cfg.Fields("url_svr2").Value.ToString
                                        If idioma = "English" Then
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Start Whatsapp3'")
                                        Else
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Whatsapp3 Iniciado'")
                                        End If

                                    End If
                                End If
                                If IsDBNull(rst_what_cfg.Fields("url_svr3").Value) = False Then
                                    If rst_what_cfg.Fields("url_svr3").Value.ToString <> "" Then
                                        whats_svr3 = rst_what_cfg.Fields("url_svr3").Value.ToString
                                        If idioma = "English" Then
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Start Whatsapp4'")
                                        Else
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Whatsapp4 Iniciado'")
                                        End If

                                    End If
                                End If
                                If IsDBNull(rst_what_cfg.Fields("url_svr4").Value) = False Then
                                    If rst_what_cfg.Fields("url_svr4").Value.ToString <> "" Then
                                        whats_svr4 = rst_what_cfg.Fields("url_svr4").Value.ToString
                                        If idioma = "English" Then
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Start Whatsapp5'")
                                        Else
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Whatsapp5 Iniciado'")
                                        End If

                                    End If
                                End If
                                If IsDBNull(rst_what_cfg.Fields("url_svr5").Value) = False Then
                                    If rst_what_cfg.Fields("url_svr5").Value.ToString <> "" Then
                                        whats_svr5 = rst_what_cfg.Fields("url_svr5").Value.ToString
                                        If idioma = "English" Then
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Start Whatsapp6'")
                                        Else
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Whatsapp6 Iniciado'")
                                        End If

                                    End If
                                End If
                                If IsDBNull(rst_what_cfg.Fields("url_svr6").Value) = False Then
                                    If rst_what_cfg.Fields("url_svr6").Value.ToString <> "" Then
                                        whats_svr6 = rst_what_cfg.Fields("url_svr6").Value.ToString
                                        If idioma = "English" Then
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Start Whatsapp7'")
                                        Else
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Whatsapp7 Iniciado'")
                                        End If

                                    End If
                                End If
                                If IsDBNull(rst_what_cfg.Fields("url_svr7").Value) = False Then
                                    If rst_what_cfg.Fields("url_svr7").Value.ToString <> "" Then
                                        whats_svr7 = rst_what_cfg.Fields("url_svr7").Value.ToString
                                        If idioma = "English" Then
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Start Whatsapp8'")
                                        Else
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Whatsapp8 Iniciado'")
                                        End If

                                    End If
                                End If
                                ' The WhatsApp API starts only when url_svr_api, token_whats and
                                ' nm_template_api are all non-empty; if any one is missing, none
                                ' of the three variables is assigned and inicia_whats_api is not
                                ' called.
                                If IsDBNull(rst_what_cfg.Fields("url_svr_api").Value) = False Then
                                    If rst_what_cfg.Fields("url_svr_api").Value.ToString <> "" Then
                                        If IsDBNull(rst_what_cfg.Fields("token_whats").Value) = False Then
                                            If rst_what_cfg.Fields("token_whats").Value.ToString <> "" Then
                                                If IsDBNull(rst_what_cfg.Fields("nm_template_api").Value) = False Then
                                                    If rst_what_cfg.Fields("nm_template_api").Value.ToString <> "" Then
                                                        whats_api_TOKEN = rst_what_cfg.Fields("token_whats").Value.ToString
                                                        whats_svr_api = rst_what_cfg.Fields("url_svr_api").Value.ToString
                                                        nm_template_api = rst_what_cfg.Fields("nm_template_api").Value.ToString
                                                        inicia_whats_api()
                                                        If idioma = "English" Then
                                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Start Whatsapp API'")
                                                        Else
                                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Whatsapp API Iniciado'")
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If


                                    End If
                                End If
                                If IsDBNull(rst_what_cfg.Fields("verifica").Value) = False Then
                                    If rst_what_cfg.Fields("verifica").Value.ToString <> "" Then
                                        ' CBool accepts "True" or "False" or a numeric string such
                                        ' as "0". Any other text throws, which jumps to the outer
                                        ' Catch after Telegram may already have been started.
                                        verifica_whats_chk = CBool(rst_what_cfg.Fields("verifica").Value.ToString)

                                    End If
                                End If
                                ' In VB, a Nothing string compares equal to "", so an unset server
                                ' variable counts as empty. For example, with only whats_svr2 set
                                ' and url_svr_api blank, the check thread and indicia_whats start;
                                ' once the API is configured, neither starts.
                                If (whats_svr <> "" Or whats_svr1 <> "" Or whats_svr2 <> "" Or whats_svr3 <> "" Or whats_svr4 <> "" Or whats_svr5 <> "" Or whats_svr6 <> "" Or whats_svr7 <> "") AndAlso whats_svr_api = "" Then
                                    ' The verifica_whats thread is started before indicia_whats,
                                    ' and the half-second pause comes between the two calls.
                                    thread_test_whats = New System.Threading.Thread(AddressOf verifica_whats)
                                    thread_test_whats.Start()
                                    Thread.Sleep(500)
                                    indicia_whats()
                                End If

                                ' The loop ends after a single load, whatever subset of services
                                ' actually started.
                                Exit While
                            Else
                                ' Reached when whats_cfg has no rows; the error is stored and no
                                ' retry happens.
                                If idioma = "English" Then
                                    dbs.Execute("update whats_cfg set estado = 'False', mensaje = 'Error Telegram Server Configuration'")
                                Else
                                    dbs.Execute("update whats_cfg set estado = 'False', mensaje = 'Error de Configuración de Servidor de Telegram'")
                                End If

                                Exit While
                            End If

                        Else
                            ' Reached when carga_db cannot open the tellatra database.
                            If dbs IsNot Nothing AndAlso dbs.State > 0 Then
                                If idioma = "English" Then
                                    dbs.Execute("update whats_cfg set estado = 'False', mensaje = 'Error Telegram Server Configuration'")
                                Else
                                    dbs.Execute("update whats_cfg set estado = 'False', mensaje = 'Error de Configuración de Servidor de Telegram'")
                                End If
                            End If
                            eventlog_siss.WriteEntry("Error de Configuración de Servidor de Telegram")

                            Exit While
                        End If
                    End If
                End If
                ' Reached only on passes where no load was attempted, because every load path
                ' leaves with Exit While.
                System.Threading.Thread.Sleep(10000)

            End While
        Catch ex As Exception
            ' Any exception stops the polling for good; this status text is written only in
            ' Spanish, regardless of idioma.
            If dbs IsNot Nothing AndAlso dbs.State > 0 Then
                dbs.Execute("update whats_cfg set estado = 'False', mensaje = 'Error de Inicio de Servidor de Telegram'")
            End If
            eventlog_siss.WriteEntry("Error de Inicio de Servidor de Telegram")
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Completion callback for the getme request. e.Result rethrows the download error when the
    ''' request failed, so network or token errors land in the Catch.
    ''' </summary>
    Private Sub GetMe(ByVal sender As Object, ByVal e As DownloadStringCompletedEventArgs)
        Try
            Dim message As New TelegramObject(e.Result)
            Dim resultMessage As User = Nothing
            ' A reply that parses but carries no result leaves resultMessage as Nothing, which is
            ' reported as offline.
            If message.result IsNot Nothing Then
                resultMessage = New User()
                resultMessage.Map(message.result)
            End If
            If resultMessage IsNot Nothing Then
                ' estado stays 'True' on every path of this handler; only mensaje and the event
                ' log distinguish online from failure.
                dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Telegram en línea'")
                eventlog_siss.WriteEntry("Telegram en Línea")
            Else
                dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'The JSON object returned from server is null!'")
                eventlog_siss.WriteEntry("Telegram Fuera de Línea")
            End If


        Catch ex As Exception
            ' Both a failed download and a parse error store the same null-object message; the
            ' actual cause goes only to the event log and to SimpleExceptionHandling.
            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'The JSON object returned from server is null!'")
            eventlog_siss.WriteEntry("Error Iniciar Telegram - " & Err.Description)
            SimpleExceptionHandling(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Shuts down in order: the message loop exits, the thread fields are cleared, and the
    ''' recordsets are closed before the connections. The End statement then terminates the process
    ''' immediately.
    ''' </summary>
    Protected Overrides Sub OnStop()

        Try
            System.Windows.Forms.Application.ExitThread()

            ' Setting these fields to Nothing only drops the references held here; the threads
            ' themselves receive no signal from this code.
            thread_ini_whats = Nothing
            thread_whats = Nothing
            thread_whats_svr = Nothing


            If rst_what_cfg IsNot Nothing Then
                If rst_what_cfg.State > 0 Then
                    rst_what_cfg.Close()
                End If
                rst_what_cfg = Nothing
            End If


            ' server_rst is closed before serv_cn because the recordset was opened on that
            ' connection.
            If server_rst IsNot Nothing Then
                If server_rst.State > 0 Then
                    server_rst.Close()
                End If
                server_rst = Nothing
            End If
            If serv_cn IsNot Nothing Then
                If serv_cn.State > 0 Then
                    serv_cn.Close()
                End If
                serv_cn = Nothing
            End If
            If dbs IsNot Nothing Then
                If dbs.State > 0 Then
                    dbs.Close()
                End If
                dbs = Nothing
            End If

            End
        Catch ex As Exception
            eventlog_siss.WriteEntry("Error - Stop Telegram" & Err.Description)
        End Try

    End Sub

    ''' <summary>
    ''' The event source must exist before eventlog_siss can write. CreateEventSource needs
    ''' administrative rights, so the first run under a limited account fails here.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        If Not System.Diagnostics.EventLog.SourceExists(EventLogSource) Then
            System.Diagnostics.EventLog.CreateEventSource(EventLogSource, EventLogName)
        End If
        eventlog_siss.Source = EventLogSource
    End Sub

    ''' <summary>
    ''' Opens the local Jet 4.0 database server.dll from the common application data folder, reads
    ''' the language into idioma, and makes sure the images folder exists. Any failure is only
    ''' logged and then swallowed, so OnStart carries on to base_datver and carga_db with idioma
    ''' unchanged.
    ''' </summary>
    Private Sub base_dat()

        Try
            Dim ac_path As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\tellatra\server.dll"

            serv_cn = New ADODB.Connection
            serv_cn.Open("Provider = Microsoft.Jet.OLEDB.4.0; " &
                    "data source=" & ac_path & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD")


            ' server_rst is left open after this call; its open state is what makes the
            ' closed-state check in OnStart skip any later reload.
            server_rst.Open("select * from serv_com", serv_cn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If server_rst.EOF = False Then
                ' Only the first serv_com row's lenguaje is read; a DBNull or empty value keeps
                ' the previous idioma.
                If IsDBNull(server_rst.Fields("lenguaje").Value) = False Then
                    If server_rst.Fields("lenguaje").Value.ToString <> "" Then
                        idioma = server_rst.Fields("lenguaje").Value.ToString
                    End If
                End If
            End If

            ' Creates the same folder that _FILEPATH points to, without the trailing backslash, so
            ' files can later be written under _FILEPATH.
            If Not IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\tellatra\images") Then
                IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\tellatra\images")
            End If

        Catch ex As Exception
            eventlog_siss.WriteEntry(ex.Message)
            Err.Clear()
        End Try

    End Sub
    ''' <summary>
    ''' Completion callback that only parses the reply and keeps nothing from it; a failed request
    ''' or a bad reply is passed to SimpleExceptionHandling.
    ''' </summary>
    Private Sub SendChatAction(ByVal sender As Object, ByVal e As DownloadStringCompletedEventArgs)
        Try
            Dim message As New TelegramObject(e.Result)

        Catch ex As Exception
            SimpleExceptionHandling(ex)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as SendChatAction: the parsed reply is discarded, and errors from e.Result or
    ''' from parsing go to SimpleExceptionHandling.
    ''' </summary>
    Private Sub SendText(ByVal sender As Object, ByVal e As DownloadStringCompletedEventArgs)
        Try
            Dim message As New TelegramObject(e.Result)

        Catch ex As Exception
            SimpleExceptionHandling(ex)
            Err.Clear()
        End Try
    End Sub

End Class

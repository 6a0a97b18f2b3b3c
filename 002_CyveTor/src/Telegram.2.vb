' Runs a Windows service that starts a Telegram bot and up to eight WhatsApp server connections,
' plus a WhatsApp API endpoint, from settings stored in a database. OnStart polls every ten
' seconds until valida_service allows it. It then calls base_dat to read the interface language
' from a local Jet file, and carga_db to open the main database. From the first whats_cfg row it
' starts each configured channel. Progress and errors are written back to the estado and mensaje
' columns of whats_cfg, which serve as the status shown to others. GetMe runs later, when the
' asynchronous getme request completes, and overwrites that status with the bot's online state.
' OnStop releases every recordset and connection and then kills the process.
Imports System.Globalization
Imports System.Net
Imports System.Web.Script.Serialization

Partial Public Class Telegram
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Ends with a backslash so a file name can be appended directly; base_dat creates the same
    ''' folder, without the trailing backslash, when it does not exist.
    ''' </summary>
    Private _FILEPATH As String = Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\tellatra\images\"
    ''' <summary>
    ''' Taken from whats_cfg.empresa only when that column is non-null and non-empty; otherwise it
    ''' keeps the empty default.
    ''' </summary>
    Private empresa As String = ""
    ''' <summary>
    ''' Replaced with a fresh recordset on each configuration pass in OnStart, and closed and
    ''' released in OnStop.
    ''' </summary>
    Private rst_what_cfg As New ADODB.Recordset
    ''' <summary>
    ''' The suffixes are shifted against the announced numbers: url_svr fills whats_svr and reports
    ''' Whatsapp1, url_svr1 fills whats_svr1 and reports Whatsapp2, and so on up to url_svr7 and
    ''' Whatsapp8. An empty string means that server is not configured, which is what the check
    ''' before starting verifica_whats tests.
    ''' </summary>
    Private whats_svr1 As String = ""
    Private whats_svr2 As String = ""
    Private whats_svr As String = ""
    Private whats_svr3 As String = ""
    Private whats_svr4 As String = ""
    Private whats_svr5 As String = ""
    Private whats_svr6 As String = ""
    Private whats_svr7 As String = ""
    ''' <summary>
    ''' Set only when url_svr_api, token_whats and nm_template_api are all non-empty. Once set, the
    ''' per-server verification thread and indicia_whats are skipped even if server URLs exist.
    ''' </summary>
    Private whats_svr_api As String = ""
    Private nm_template_api As String = ""
    ' Base address of the Telegram Bot API (App.config, https://api.telegram.org).
    Private telegram_api As String = System.Configuration.ConfigurationManager.AppSettings("telegram_api")
    ''' <summary>
    ''' Filled with CBool on the verifica column text, which accepts "True", "False" or numeric
    ''' text. Any other text throws, and OnStart's outer Catch handles it.
    ''' </summary>
    Private verifica_whats_chk As Boolean = False

    Private count_whats As Integer = 0
    Private count_whats_verif As Integer = 0


    Private contador_whats As Integer = 0
    Private contador_whats1 As Integer = 0
    Private contador_whats2 As Integer = 0
    Private contador_whats3 As Integer = 0
    Private contador_whats4 As Integer = 0
    Private contador_whats5 As Integer = 0
    Private contador_whats6 As Integer = 0
    Private contador_whats7 As Integer = 0
    Private contador_whats8 As Integer = 0
    Private contador_whats_api As Integer = 0


    Private verif_whats1 As Integer = 0
    Private verif_whats2 As Integer = 0
    Private verif_whats3 As Integer = 0
    Private verif_whats4 As Integer = 0
    Private verif_whats5 As Integer = 0
    Private verif_whats6 As Integer = 0
    Private verif_whats7 As Integer = 0
    Private verif_whats8 As Integer = 0
    Private verif_whats_api As Integer = 0
    Private contador_falla_num As Integer = 0
    Private contador_msg_diff As Integer = 0
    Private num_falla_numero As New List(Of String)

    ''' <summary>
    ''' Makes sure the event log source exists before any WriteEntry call. Creating a source needs
    ''' administrative rights, so the first run must happen under an account that has them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        If Not System.Diagnostics.EventLog.SourceExists(EventLogSource) Then
            System.Diagnostics.EventLog.CreateEventSource(EventLogSource, EventLogName)
        End If
        eventlog_siss.Source = EventLogSource
    End Sub

    ''' <summary>
    ''' Sets the default culture so that threads created afterwards, such as the verification
    ''' thread, format numbers and dates with Spanish conventions, for example a comma as the
    ''' decimal separator.
    ''' </summary>
    Protected Overloads Overrides Sub OnStart(args As String())

        CultureInfo.DefaultThreadCurrentCulture = New CultureInfo("es-ES")
        CultureInfo.DefaultThreadCurrentUICulture = New CultureInfo("es-ES")

        Try


            ' Loops until one configuration attempt has been made, whether it succeeds or fails,
            ' then leaves through Exit While. While valida_service is False, or server_rst is
            ' already open, it only sleeps and checks again.
            While True

                If valida_service() Then

                    ' base_dat opens server_rst, so this branch runs only while it is not yet open.
                    If server_rst.State = ADODB.ObjectStateEnum.adStateClosed Then

                        ' Must run first, because it fills idioma, which picks the English or
                        ' Spanish text of every status message written below.
                        base_dat()

                        eventlog_siss.WriteEntry("Base Previa Cargada")

                        base_datver()

                        ' When this returns False, control goes to the Else branch that records a
                        ' configuration error instead of reading whats_cfg.
                        If carga_db(dbs, "tellatra") Then

                            eventlog_siss.WriteEntry("Base Datos Tellatra Cargada")

                            rst_what_cfg = New ADODB.Recordset
                            ' Only the first row of whats_cfg is read below.
                            rst_what_cfg.Open("select * from whats_cfg;", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                            ' An empty whats_cfg skips every channel and goes to the Else branch,
                            ' which stores the configuration error status.
                            If Not rst_what_cfg.EOF Then
                                rst_what_cfg.MoveFirst()

                                ' Every column below follows the same rule: it is applied only
                                ' when it is not DBNull and its text is non-empty; otherwise the
                                ' current value is left unchanged.
                                If Not IsDBNull(rst_what_cfg.Fields("empresa").Value) Then
                                    If rst_what_cfg.Fields("empresa").Value.ToString <> "" Then
                                        empresa = rst_what_cfg.Fields("empresa").Value.ToString
                                    End If
                                End If
                                If Not IsDBNull(rst_what_cfg.Fields("url_cam").Value) Then
                                    If rst_what_cfg.Fields("url_cam").Value.ToString <> "" Then
                                        server_url = rst_what_cfg.Fields("url_cam").Value.ToString
                                    End If
                                End If

                                ' Telegram starts only when this column has text, and that text is
                                ' used as the bot token in the API URL.
                                If Not IsDBNull(rst_what_cfg.Fields("password").Value) Then
                                    If rst_what_cfg.Fields("password").Value.ToString <> "" Then
                                        _TOKEN = rst_what_cfg.Fields("password").Value.ToString



                                        Dim webClient As New WebClient()
                                        ' These ServicePointManager settings are process-wide, so
                                        ' they also apply to every later WebClient request this
                                        ' process makes, not just the getme call.
                                        ServicePointManager.Expect100Continue = True
                                        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                                        ' The handler is attached before the download starts so
                                        ' that its completion reaches GetMe. Completion arrives
                                        ' later, so GetMe's "Telegram en línea" status can
                                        ' overwrite the "Start Telegram" message written just
                                        ' below.
                                        AddHandler webClient.DownloadStringCompleted, AddressOf GetMe

                                        Dim getMeUrl As String = String.Format(telegram_api & "/bot{0}/getme", _TOKEN)
                                        webClient.DownloadStringAsync(New Uri(getMeUrl))

                                        If idioma = "English" Then
                                            ' These updates have no WHERE clause, so they set
                                            ' estado and mensaje on every whats_cfg row. The last
                                            ' channel started in this pass is the one whose
                                            ' message remains.
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Start Telegram'")
                                        Else
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Telegram Iniciado'")
                                        End If

                                        eventlog_siss.WriteEntry("Start Telegram")

                                        ' Called only after the token, server_url and the started
                                        ' status are in place.
                                        inicia_telegram()
                                    End If
                                End If

                                ' url_svr maps to whats_svr and is reported as Whatsapp1; the next
                                ' seven blocks repeat this pattern for url_svr1 through url_svr7.
                                If Not IsDBNull(rst_what_cfg.Fields("url_svr").Value) Then
                                    If rst_what_cfg.Fields("url_svr").Value.ToString <> "" Then
                                        whats_svr = rst_what_cfg.Fields("url_svr").Value.ToString

                                        If idioma = "English" Then
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Start Whatsapp1'")
                                        Else
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Whatsapp1 Iniciado'")
                                        End If


                                    End If
                                End If

                                If Not IsDBNull(rst_what_cfg.Fields("url_svr1").Value) Then
                                    If rst_what_cfg.Fields("url_svr1").Value.ToString <> "" Then
                                        whats_svr1 = rst_what_cfg.Fields("url_svr1").Value.ToString


                                        If idioma = "English" Then
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Start Whatsapp2'")
                                        Else
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Whatsapp2 Iniciado'")
                                        End If

                                    End If
                                End If
                                If Not IsDBNull(rst_what_cfg.Fields("url_svr2").Value) Then
                                    If rst_what_cfg.Fields("url_svr2").Value.ToString <> "" Then
                                        whats_svr2 = rst_what_cfg.Fields("url_svr2").Value.ToString

                                        If idioma = "English" Then
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Start Whatsapp3'")
                                        Else
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Whatsapp3 Iniciado'")
                                        End If


                                    End If
                                End If

                                If Not IsDBNull(rst_what_cfg.Fields("url_svr3").Value) Then
                                    If rst_what_cfg.Fields("url_svr3").Value.ToString <> "" Then
                                        whats_svr3 = rst_what_cfg.Fields("url_svr3").Value.ToString

                                        If idioma = "English" Then
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Start Whatsapp4'")
                                        Else
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Whatsapp4 Iniciado'")
                                        End If


                                    End If
                                End If

                                If Not IsDBNull(rst_what_cfg.Fields("url_svr4").Value) Then
                                    If rst_what_cfg.Fields("url_svr4").Value.ToString <> "" Then
                                        whats_svr4 = rst_what_cfg.Fields("url_svr4").Value.ToString

                                        If idioma = "English" Then
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Start Whatsapp5'")
                                        Else
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Whatsapp5 Iniciado'")
                                        End If


                                    End If
                                End If

                                If Not IsDBNull(rst_what_cfg.Fields("url_svr5").Value) Then
                                    If rst_what_cfg.Fields("url_svr5").Value.ToString <> "" Then
                                        whats_svr5 = rst_what_cfg.Fields("url_svr5").Value.ToString

                                        If idioma = "English" Then
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Start Whatsapp6'")
                                        Else
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Whatsapp6 Iniciado'")
                                        End If


                                    End If
                                End If

                                If Not IsDBNull(rst_what_cfg.Fields("url_svr6").Value) Then
                                    If rst_what_cfg.Fields("url_svr6").Value.ToString <> "" Then
                                        whats_svr6 = rst_what_cfg.Fields("url_svr6").Value.ToString

                                        If idioma = "English" Then
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Start Whatsapp7'")
                                        Else
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Whatsapp7 Iniciado'")
                                        End If


                                    End If
                                End If

                                If Not IsDBNull(rst_what_cfg.Fields("url_svr7").Value) Then
                                    If rst_what_cfg.Fields("url_svr7").Value.ToString <> "" Then
                                        whats_svr7 = rst_what_cfg.Fields("url_svr7").Value.ToString

                                        If idioma = "English" Then
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Start Whatsapp8'")
                                        Else
                                            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Whatsapp8 Iniciado'")
                                        End If


                                    End If
                                End If

                                ' All three of url_svr_api, token_whats and nm_template_api must
                                ' be non-empty; if any one is missing, nothing is assigned, no API
                                ' status is written, and inicia_whats_api is not called.
                                If Not IsDBNull(rst_what_cfg.Fields("url_svr_api").Value) Then
                                    If rst_what_cfg.Fields("url_svr_api").Value.ToString <> "" Then

                                        If Not IsDBNull(rst_what_cfg.Fields("token_whats").Value) Then
                                            If rst_what_cfg.Fields("token_whats").Value.ToString <> "" Then
                                                If Not IsDBNull(rst_what_cfg.Fields("nm_template_api").Value) Then
                                                    If rst_what_cfg.Fields("nm_template_api").Value.ToString <> "" Then
                                                        whats_api_TOKEN = rst_what_cfg.Fields("token_whats").Value.ToString
                                                        whats_svr_api = rst_what_cfg.Fields("url_svr_api").Value.ToString
                                                        nm_template_api = rst_what_cfg.Fields("nm_template_api").Value.ToString

                                                        ' The token, URL and template name are assigned just
                                                        ' before this call, and the started status is
                                                        ' written after it returns.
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

                                If Not IsDBNull(rst_what_cfg.Fields("verifica").Value) Then
                                    If rst_what_cfg.Fields("verifica").Value.ToString <> "" Then

                                        verifica_whats_chk = CBool(rst_what_cfg.Fields("verifica").Value.ToString)


                                    End If
                                End If


                                ' Example: if only url_svr3 has a value and url_svr_api is empty,
                                ' the verification thread and indicia_whats start; if url_svr_api
                                ' is also set, neither starts.
                                If (whats_svr <> "" Or whats_svr1 <> "" Or whats_svr2 <> "" Or whats_svr3 <> "" Or whats_svr4 <> "" Or whats_svr5 <> "" Or whats_svr6 <> "" Or whats_svr7 <> "") AndAlso whats_svr_api = "" Then

                                    ' The half-second pause after Start lets verifica_whats begin
                                    ' before indicia_whats runs on this thread.
                                    thread_test_whats = New System.Threading.Thread(AddressOf verifica_whats) : thread_test_whats.Start() : System.Threading.Thread.Sleep(500)

                                    indicia_whats()

                                End If
                            Else
                                ' Reached when whats_cfg has no rows; estado is set to False so
                                ' the failure is visible in the table.
                                If idioma = "English" Then
                                    dbs.Execute("update whats_cfg set estado = 'False', mensaje = 'Error Telegram Server Configuration'")
                                Else
                                    dbs.Execute("update whats_cfg set estado = 'False', mensaje = 'Error de Configuración de Servidor de Telegram'")
                                End If
                            End If

                        Else
                            ' Reached when carga_db fails; it writes the same text as an empty
                            ' whats_cfg when dbs is open, and logs it in the event log.
                            If dbs IsNot Nothing AndAlso dbs.State > 0 Then
                                If idioma = "English" Then
                                    dbs.Execute("update whats_cfg set estado = 'False', mensaje = 'Error Telegram Server Configuration'")
                                Else
                                    dbs.Execute("update whats_cfg set estado = 'False', mensaje = 'Error de Configuración de Servidor de Telegram'")
                                End If
                            End If
                            eventlog_siss.WriteEntry("Error de Configuración de Servidor de Telegram")
                        End If

                        ' Ends the polling loop after this single attempt, so a failed
                        ' configuration is not retried until the service is restarted.
                        Exit While

                    End If

                End If

                ' Poll interval while valida_service is False or server_rst is already open.
                System.Threading.Thread.Sleep(10000)
            End While


        Catch ex As Exception
            ' Writes the Spanish text whatever idioma holds. State greater than zero means the
            ' connection is open, so no update is tried on a closed or missing connection.
            If dbs IsNot Nothing AndAlso dbs.State > 0 Then
                dbs.Execute("update whats_cfg set estado = 'False', mensaje = 'Error de Inicio de Servidor de Telegram'")
            End If
            eventlog_siss.WriteEntry("Error de Inicio de Servidor de Telegram")
            Err.Clear()
        End Try


    End Sub

#Region "API"


    ''' <summary>
    ''' Reading e.Result throws when the asynchronous request failed, so network and HTTP errors
    ''' fall into the Catch just like unreadable JSON. A user id of 0 means no bot account was
    ''' mapped from the reply. In every branch, estado stays 'True' and only mensaje changes.
    ''' </summary>
    Private Sub GetMe(ByVal sender As Object, ByVal e As DownloadStringCompletedEventArgs)

        Try
            Dim responseObj As New TelegramObject(e.Result)
            Dim user As New User
            user.Map(responseObj.result)

            If user.id <> 0 Then
                dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'Telegram en línea'")

                eventlog_siss.WriteEntry("Telegram en Línea")
            Else
                dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'The JSON object returned from server is null!'")

                eventlog_siss.WriteEntry("Telegram Fuera de Línea")
            End If

        Catch ex As Exception
            dbs.Execute("update whats_cfg set estado = 'True', mensaje = 'The JSON object returned from server is null!'")
            ' Inside a Visual Basic Catch block, Err is set from the caught exception, so
            ' Err.Description carries its message.
            eventlog_siss.WriteEntry("Error Iniciar Telegram - " & Err.Description)
            SimpleExceptionHandling(ex)

        End Try

    End Sub


    ''' <summary>
    ''' Setting the thread fields to Nothing does not end those threads. They, and everything else
    ''' running in the process, end when the process is killed at the end of this method.
    ''' </summary>
    Protected Overloads Overrides Sub OnStop()

        Try
            System.Windows.Forms.Application.ExitThread()
            thread_ini_whats = Nothing
            thread_whats = Nothing
            thread_whats_svr = Nothing

            ' Recordsets are closed before their connections, and each object is checked for
            ' Nothing and for an open State first, so a partial start with some objects never
            ' opened still shuts down without error.
            If Not rst_what_cfg Is Nothing Then
                If rst_what_cfg.State > 0 Then
                    rst_what_cfg.Close()
                End If
                rst_what_cfg = Nothing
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

            System.Windows.Forms.Application.ExitThread()

            System.Threading.Thread.Sleep(500)

            ' Ends the process at once, so nothing placed after this line would run.
            System.Diagnostics.Process.GetCurrentProcess().Kill()
        Catch ex As Exception
            eventlog_siss.WriteEntry("Error - Stop Telegram" & Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' Opens a Jet database file in the shared application data folder through serv_cn, keeps
    ''' server_rst open on its serv_com table, and reads the language into idioma. Because
    ''' server_rst stays open, OnStart's State check is satisfied for later passes.
    ''' </summary>
    Private Sub base_dat()
        Try
            Dim serv_cn_dir As String = Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\tellatra\server.dll"

            serv_cn = New ADODB.ConnectionClass()

            ' The Jet 4.0 OLE DB provider exists only as a 32-bit component, so the service must
            ' run as a 32-bit process for this Open call to succeed.
            serv_cn.Open("Provider = Microsoft.Jet.OLEDB.4.0; data source=" & serv_cn_dir & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD")

            ' server_rst stays open, which is what OnStart's State check relies on.
            server_rst.Open("select * from serv_com", serv_cn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


            ' Only the row the recordset is positioned on after Open is read. That is the first
            ' row of serv_com, and idioma keeps its previous value when the column is null or
            ' empty.
            If Not server_rst.EOF Then
                If Not IsDBNull(server_rst.Fields("lenguaje").Value) Then
                    If server_rst.Fields("lenguaje").Value.ToString <> "" Then
                        idioma = server_rst.Fields("lenguaje").Value.ToString
                    End If
                End If
            End If

            If Not IO.Directory.Exists(Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\tellatra\images") Then

                ' CreateDirectory also creates any missing parent folders along the path.
                IO.Directory.CreateDirectory(Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\tellatra\images")

            End If


        Catch ex As Exception
            ' Errors are logged and cleared, not rethrown, so OnStart goes on to carga_db even when
            ' this setup failed.
            eventlog_siss.WriteEntry(ex.Message)
            Err.Clear()

        End Try
    End Sub

    ''' <summary>
    ''' Completion callback shaped like GetMe. It only parses the reply into a TelegramObject, so a
    ''' failed request or unreadable JSON reaches SimpleExceptionHandling. The parsed object is then
    ''' discarded.
    ''' </summary>
    Private Sub SendChatAction(ByVal sender As Object, ByVal e As DownloadStringCompletedEventArgs)
        Try
            Dim telegramObj As New TelegramObject(e.Result)

        Catch ex As Exception
            SimpleExceptionHandling(ex)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Same as SendChatAction: parsing the reply is the only check made, and any failure is passed
    ''' to SimpleExceptionHandling and cleared from Err.
    ''' </summary>
    Private Sub SendText(ByVal sender As Object, ByVal e As DownloadStringCompletedEventArgs)
        Try
            Dim telegramObj As New TelegramObject(e.Result)

        Catch ex As Exception
            SimpleExceptionHandling(ex)
            Err.Clear()
        End Try
    End Sub


#End Region

End Class

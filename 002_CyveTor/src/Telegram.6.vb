' Sends event notifications to a recipient over the WhatsApp Cloud API and the Telegram Bot API,
' and checks a further sender through send_message_emp. Both senders take the same 14-element
' array: event text, account code and name, partition number and name, zone or user text, date,
' time, recipient number or chat id, a URL, an event code, a camera path, a bot token and a report
' title. The WhatsApp path fills a named message template and posts it synchronously with
' HttpClient. The Telegram path builds a localized plain-text message and starts two asynchronous
' WebClient requests. Outcomes are recorded through carga_hst_db with a local date and short time,
' and failures that reach the outer handlers also go to the eventlog_siss event log.
Imports System.ServiceProcess
Imports System.Text
Imports System.Net
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json.Serialization
Imports System.Net.Http
Imports System.Web.Script.Serialization

Partial Public Class Telegram
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' The payload is typed as Object, so it is indexed late-bound. It must hold at least 14
    ''' elements. A shorter array or a Nothing element throws inside the outer Try, which logs the
    ''' failure and sends nothing.
    ''' </summary>
    Private Sub envia_msg_whats_api(ByVal mensaje_whats_api As Object)
        Dim full_url As String
        Try
            Dim evento_whats_api As String
            Dim cuenta As String
            Dim nombre_cuenta As String
            Dim particion As String
            Dim nombre_particion As String
            Dim codigo_evento As String
            Dim fecha As String
            Dim hora As String
            Dim zona_usuario As String
            Dim url As String
            Dim url_cam As String
            Dim numero As String
            Dim token_bot As String
            Dim titulo_reporte As String
            Dim url_api As String
            ' Elements are read by position, not by name. Index 11 is the camera path and index 10
            ' is the event code, so callers must keep that exact order.
            evento_whats_api = mensaje_whats_api(0).ToString
            cuenta = mensaje_whats_api(1).ToString
            nombre_cuenta = mensaje_whats_api(2).ToString
            particion = mensaje_whats_api(3).ToString
            nombre_particion = mensaje_whats_api(4).ToString
            zona_usuario = mensaje_whats_api(5).ToString
            fecha = mensaje_whats_api(6).ToString
            hora = mensaje_whats_api(7).ToString
            numero = mensaje_whats_api(8).ToString
            url = mensaje_whats_api(9).ToString
            url_cam = mensaje_whats_api(11).ToString
            codigo_evento = mensaje_whats_api(10).ToString
            token_bot = mensaje_whats_api(12).ToString
            titulo_reporte = mensaje_whats_api(13).ToString
            ' Fixed English labels are placed in front of the URLs inside the descripcion
            ' parameter. Unlike the Telegram path, no idioma switch applies here.
            url_api = "URL "
            Dim url_cam_api = "CAM URL "
            ' An empty recipient number skips the whole send and writes no history entry.
            If numero <> "" Then
                Dim twt As New JObject()
                If url_cam <> "" Then
                    ' server_url and url_cam are joined with no separator, so the slash between
                    ' host and path has to come from one of them.
                    full_url = "http://" & server_url & url_cam
                    twt.Add("messaging_product", "whatsapp")
                    twt.Add("to", numero)
                    twt.Add("type", "template")
                    ' The payload follows the WhatsApp Cloud API template message shape: the
                    ' template name comes from nm_template_api, the language is es_EC, and one
                    ' body component carries named text parameters. These names must match the
                    ' variables defined in that template. nombre_evento and tipo_evento both
                    ' receive the same event text.
                    twt.Add("template", New JObject(
                        New JProperty("name", nm_template_api),
                        New JProperty("language", New JObject(New JProperty("code", "es_EC"))),
                        New JProperty("components", New JArray(
                            New JObject(
                                New JProperty("type", "body"),
                                New JProperty("parameters", New JArray(
                                    New JObject(
                                        New JProperty("type", "text"),
                                        New JProperty("parameter_name", "nombre_evento"),
                                        New JProperty("text", evento_whats_api)
                                    ),
                                    New JObject(
                                        New JProperty("type", "text"),
                                        New JProperty("parameter_name", "fecha"),
                                        New JProperty("text", fecha)
                                    ),
                                    New JObject(
                                        New JProperty("type", "text"),
                                        New JProperty("parameter_name", "hora"),
                                        New JProperty("text", hora)
                                    ),
                                    New JObject(
                                        New JProperty("type", "text"),
                                        New JProperty("parameter_name", "codigo_cuenta"),
                                        New JProperty("text", cuenta)
                                    ),
                                    New JObject(
                                        New JProperty("type", "text"),
                                        New JProperty("parameter_name", "nombre_cuenta"),
                                        New JProperty("text", nombre_cuenta)
                                    ),
                                    New JObject(
                                        New JProperty("type", "text"),
                                        New JProperty("parameter_name", "numero_particion"),
                                        New JProperty("text", particion)
                                    ),
                                    New JObject(
                                        New JProperty("type", "text"),
                                        New JProperty("parameter_name", "nombre_particion"),
                                        New JProperty("text", nombre_particion)
                                    ),
                                    New JObject(
                                        New JProperty("type", "text"),
                                        New JProperty("parameter_name", "tipo_evento"),
                                        New JProperty("text", evento_whats_api)
                                    ),
                                    New JObject(
                                        New JProperty("type", "text"),
                                        New JProperty("parameter_name", "descripcion"),
                                        New JProperty("text", zona_usuario & " - " & url_api & url & " - " & url_cam_api & full_url)
                                    )
                                ))
                            )
                        ))
                    ))
                Else
                    ' This is the same payload as the camera branch without the camera link. Any
                    ' change to the template's parameters must be made in both branches.
                    twt.Add("messaging_product", "whatsapp")
                    twt.Add("to", numero)
                    twt.Add("type", "template")
                    twt.Add("template", New JObject(
                        New JProperty("name", nm_template_api),
                        New JProperty("language", New JObject(New JProperty("code", "es_EC"))),
                        New JProperty("components", New JArray(
                            New JObject(
                                New JProperty("type", "body"),
                                New JProperty("parameters", New JArray(
                                    New JObject(
                                        New JProperty("type", "text"),
                                        New JProperty("parameter_name", "nombre_evento"),
                                        New JProperty("text", evento_whats_api)
                                    ),
                                    New JObject(
                                        New JProperty("type", "text"),
                                        New JProperty("parameter_name", "fecha"),
                                        New JProperty("text", fecha)
                                    ),
                                    New JObject(
                                        New JProperty("type", "text"),
                                        New JProperty("parameter_name", "hora"),
                                        New JProperty("text", hora)
                                    ),
                                    New JObject(
                                        New JProperty("type", "text"),
                                        New JProperty("parameter_name", "codigo_cuenta"),
                                        New JProperty("text", cuenta)
                                    ),
                                    New JObject(
                                        New JProperty("type", "text"),
                                        New JProperty("parameter_name", "nombre_cuenta"),
                                        New JProperty("text", nombre_cuenta)
                                    ),
                                    New JObject(
                                        New JProperty("type", "text"),
                                        New JProperty("parameter_name", "numero_particion"),
                                        New JProperty("text", particion)
                                    ),
                                    New JObject(
                                        New JProperty("type", "text"),
                                        New JProperty("parameter_name", "nombre_particion"),
                                        New JProperty("text", nombre_particion)
                                    ),
                                    New JObject(
                                        New JProperty("type", "text"),
                                        New JProperty("parameter_name", "tipo_evento"),
                                        New JProperty("text", evento_whats_api)
                                    ),
                                    New JObject(
                                        New JProperty("type", "text"),
                                        New JProperty("parameter_name", "descripcion"),
                                        New JProperty("text", zona_usuario & " - " & url_api & url)
                                    )
                                ))
                            )
                        ))
                    ))
                End If
                ' A new client is created and disposed for each notification, so nothing is shared
                ' between sends.
                Using client As HttpClient = New HttpClient()
                ' The request is authorized with a Bearer header built from whats_api_TOKEN, which
                ' is class state rather than the bot token from the array.
                client.DefaultRequestHeaders.Authorization = New System.Net.Http.Headers.AuthenticationHeaderValue("Bearer", whats_api_TOKEN)
                ' These ServicePointManager settings are process-wide. They affect every later
                ' connection made by the service, not only this post, and they force TLS 1.2
                ' before the request goes out.
                ServicePointManager.Expect100Continue = True
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                ' .Result blocks the calling thread until the response arrives. A network failure
                ' or timeout throws here, outside the inner Try, and is handled by the outer
                ' Catch, which writes to the event log.
                Using response As HttpResponseMessage = client.PostAsync(whats_svr_api, New StringContent(twt.ToString, System.Text.Encoding.UTF8, "application/json")).Result
                Try
                    If response.IsSuccessStatusCode Then
                        ' On a 2xx status, the send is recorded with number, account, event and
                        ' zone. The Boolean returned by carga_hst_db does not change the flow.
                        If carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Send WhatsApp_api Message - " & numero & " - " & cuenta & " - " & evento_whats_api & " - " & zona_usuario) Then
                        End If
                    Else
                        ' On a non-success status, the response body is read synchronously. The
                        ' numeric status is then formatted, for example "Error WhatsApp API HTTP
                        ' 400: " followed by the body, and appended to the history entry.
                        Dim errorContent As String = response.Content.ReadAsStringAsync().Result
                        Dim errorString As String = String.Format("Error WhatsApp API HTTP {0}: {1}", CInt(response.StatusCode), errorContent)

                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send WhatsApp_api Message- Envio fail - " & numero & " - " & cuenta & " - " & evento_whats_api & " - " & zona_usuario & errorString)
                    End If
                Catch ex As Exception
                    response.StatusCode().ToString()
                    ' This is reached only if checking or reading the response throws. It records
                    ' the status code and the request description as two separate history entries.
                    carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send WhatsApp_api Message - Mensaje Enviado" & response.StatusCode().ToString())
                    carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send WhatsApp_api Message - Mensaje Enviado" & response.RequestMessage.ToString())
                    Err.Clear()
                End Try
                End Using
                End Using
            End If
        Catch ex As Exception
            ' Catches anything not handled above, including malformed input arrays and failed
            ' posts. full_url stays unset when no camera path was given, so nothing follows the
            ' message text in that case.
            Err.Clear()
            eventlog_siss.WriteEntry("Error Envio WhatsApp_api Th - " & ex.Message & full_url)
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error de envio de mensaje_whats_api - Total - " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a labeled text message and sends it through the Telegram Bot API, using the bot token
    ''' and chat id from the array. The requests are only started here, so returning from this
    ''' function does not mean Telegram has received anything.
    ''' </summary>
    Private Function envia_msg_telegram(ByVal mensaje_telgr As Object()) As Boolean
        Dim full_url As String
        Try
            Dim evento_telgr As String
            Dim cuenta As String
            Dim nombre_cuenta As String
            Dim particion As String
            Dim nombre_particion As String
            Dim codigo_evento As String
            Dim fecha As String
            Dim hora As String
            Dim zona_usuario As String
            Dim url As String
            Dim url_cam As String
            Dim numero As String
            Dim token_bot As String
            Dim titulo_reporte As String
            ' Uses the same 14-element layout as envia_msg_whats_api. Here index 8 is the Telegram
            ' chat id, and index 12 is the bot token that goes into the request path.
            evento_telgr = mensaje_telgr(0).ToString
            cuenta = mensaje_telgr(1).ToString
            nombre_cuenta = mensaje_telgr(2).ToString
            particion = mensaje_telgr(3).ToString
            nombre_particion = mensaje_telgr(4).ToString
            zona_usuario = mensaje_telgr(5).ToString
            fecha = mensaje_telgr(6).ToString
            hora = mensaje_telgr(7).ToString
            numero = mensaje_telgr(8).ToString
            url = mensaje_telgr(9).ToString
            url_cam = mensaje_telgr(11).ToString
            codigo_evento = mensaje_telgr(10).ToString
            token_bot = mensaje_telgr(12).ToString
            titulo_reporte = mensaje_telgr(13).ToString
            Dim cadena_evento As String
            Dim cadena_cuenta As String
            Dim cadena_fecha As String
            Dim cadena_hora As String
            Dim cadena_nombre_cuenta As String
            Dim cadena_particion As String
            Dim cadena_numero_particion As String
            Dim cadena_tipo_evento As String
            Dim cadena_descripcion As String
            Dim url_api As String
            Dim url_cam_api As String
            ' Only the exact value "English" selects English labels; any other idioma falls back
            ' to Spanish. The leading and trailing spaces in the labels act as separators once
            ' they are concatenated.
            If idioma = "English" Then
                cadena_evento = "Event "
                cadena_cuenta = " Account "
                cadena_fecha = " Date "
                cadena_hora = " Time "
                cadena_nombre_cuenta = " Account Name "
                cadena_particion = " Partition "
                cadena_numero_particion = "Partition Number "
                cadena_tipo_evento = " Event TyPe "
                cadena_descripcion = "Zone Description And / Or User "
                url_api = "URL "
                url_cam_api = "CAM URL "
            Else
                cadena_evento = "evento "
                cadena_cuenta = " cuenta "
                cadena_fecha = " Fecha "
                cadena_hora = " Hora "
                cadena_nombre_cuenta = " Nombre de cuenta "
                cadena_particion = " Partición "
                cadena_numero_particion = " Número de Partición "
                cadena_tipo_evento = " tipo de evento "
                cadena_descripcion = "Descripción de Zona y/o Usuario "
                url_api = "URL "
                url_cam_api = "CAM URL "
            End If
            Dim message As String = ""
            If numero <> "" Then
                If url_cam <> "" Then
                    full_url = "http://" & server_url & url_cam
                    ' Lines are joined with Environment.NewLine. With English labels, title "T",
                    ' event "Alarm", date "d" and time "h", the message begins "T Reporte", then
                    ' "Event Alarm", then " Date d Time h". The word Reporte is fixed in both
                    ' languages.
                    message = titulo_reporte & " Reporte " & Environment.NewLine & cadena_evento & evento_telgr & Environment.NewLine & cadena_fecha & fecha & cadena_hora & hora & Environment.NewLine & cadena_cuenta & cuenta & cadena_nombre_cuenta & nombre_cuenta & Environment.NewLine & Environment.NewLine & cadena_numero_particion & particion & cadena_particion & nombre_particion & Environment.NewLine & Environment.NewLine & cadena_tipo_evento & evento_telgr & Environment.NewLine & Environment.NewLine & cadena_descripcion & zona_usuario & Environment.NewLine & Environment.NewLine & url_api & Environment.NewLine & url & Environment.NewLine & Environment.NewLine & url_cam_api & Environment.NewLine & full_url
                Else
                    ' This is identical to the camera branch except that the trailing CAM URL
                    ' block is left out.
                    message = titulo_reporte & " Reporte " & Environment.NewLine & cadena_evento & evento_telgr & Environment.NewLine & cadena_fecha & fecha & cadena_hora & hora & Environment.NewLine & cadena_cuenta & cuenta & cadena_nombre_cuenta & nombre_cuenta & Environment.NewLine & Environment.NewLine & cadena_numero_particion & particion & cadena_particion & nombre_particion & Environment.NewLine & Environment.NewLine & cadena_tipo_evento & evento_telgr & Environment.NewLine & Environment.NewLine & cadena_descripcion & zona_usuario & Environment.NewLine & Environment.NewLine & url_api & Environment.NewLine & url
                End If
                Try

                    If message <> "" Then
                        Try
                            Try
                                ' Each request gets its own WebClient, because one WebClient
                                ' cannot run two asynchronous operations at the same time.
                                Dim client As New System.Net.WebClient
                                ServicePointManager.Expect100Continue = True
                                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                                ' The handler runs when this download completes. Whatever it does
                                ' with the result is defined in SendChatAction.
                                AddHandler client.DownloadStringCompleted, AddressOf SendChatAction ' Agrega el manejador de eventos SendChatAction

                                ' telegram_api is the base address. With action=typing, Telegram
                                ' shows a typing indicator in the chat. The token and chat id are
                                ' inserted without escaping, so they must already be valid in a
                                ' URL.
                                Dim chatActionUrl As String = String.Format(telegram_api & "/bot{0}/sendChatAction?chat_id={1}&action={2}", token_bot, numero, "typing")
                                ' DownloadStringAsync returns immediately. The typing action and
                                ' the message below are in flight together, so Telegram may
                                ' receive them in either order.
                                client.DownloadStringAsync(New Uri(chatActionUrl))

                                ' Crear una nueva instancia de WebClient para enviar texto
                                Dim sendTextClient As New System.Net.WebClient()
                                ' Completion of the message request is handled separately by
                                ' SendText.
                                AddHandler sendTextClient.DownloadStringCompleted, AddressOf SendText ' Agrega el manejador de eventos SendText

                                ' Enviar el texto original
                                Dim textUrl As String = String.Format(telegram_api & "/bot{0}/sendMessage?chat_id={1}&text={2}", token_bot, numero, Uri.EscapeDataString(message))
                                ' The whole message travels in the query string.
                                ' Uri.EscapeDataString turns newlines, spaces and accented letters
                                ' into percent-encoded bytes so the text survives as one
                                ' parameter.
                                sendTextClient.DownloadStringAsync(New Uri(textUrl))
                            Catch ex As Exception
                                ' Catches only errors raised while starting the requests, such as
                                ' a Uri that cannot be built. Anything that fails later arrives in
                                ' the completion handlers instead.
                                carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Telegram Message- Envio - " & ex.Message & " - Numero: " & numero & " - " & message)
                                Err.Clear()
                            End Try
                        Finally
                            ' Because this sits in Finally, the entry is written on both paths,
                            ' including right after the error entry above when starting the
                            ' requests failed.
                            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Send Telegram Message - " & numero & " - " & message)
                        End Try
                    End If
                Catch ex As Exception
                    ' Records errors that escape the inner blocks, together with the chat id and
                    ' the built message text.
                    carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Telegram Message - Penultimo" & numero & " - " & message & " - " & ex.Message)
                    Err.Clear()
                End Try
            End If
        Catch ex As Exception
            Err.Clear()
            ' Catches errors such as a short or Nothing-filled input array. full_url is assigned
            ' only when a camera path exists.
            eventlog_siss.WriteEntry("Error Envio Telegram Th - " & ex.Message & full_url)
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error de envio de mensaje_telgr - Total - " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sends a fixed set of test arguments to the given server through send_message_emp and returns
    ''' whether that call reported success.
    ''' </summary>
    Private Function verifica_whats_emp(whats_svr_emp As String) As Boolean
        Try
            Dim test_email As Boolean

            ' The arguments are constant, so this check does not depend on any event data or
            ' recipient configuration.
            test_email = send_message_emp("test-telegram", "12345678987956421", whats_svr_emp, "test-telegram", "")
            If test_email Then
                verifica_whats_emp = True
            Else
                verifica_whats_emp = False
            End If
        Catch ex As Exception
            ' If send_message_emp throws, no assignment has happened yet, so the function returns
            ' the Boolean default False.
            Err.Clear()
        End Try
    End Function

End Class

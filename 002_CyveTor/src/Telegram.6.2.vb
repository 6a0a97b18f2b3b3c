' Sends alarm-event notifications from a Windows service to a WhatsApp template endpoint and to
' the Telegram Bot API, and records each outcome in the history store through carga_hst_db. Both
' senders read the same 14-slot array: event fields in slots 0 to 9, an optional camera path in
' slot 11, a value in slot 12 and a message prefix in slot 13. They also share class-level
' settings such as server_url, the tokens, the template name and idioma. Errors inside each sender
' are caught and logged rather than rethrown. verifica_whats_emp probes a server by sending a
' fixed test message through send_message_emp.
Imports System
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports System.ServiceProcess
Imports System.Management
Imports System.Configuration.Install
Imports System.Net
Imports System.IO.Ports
Imports System.Text
Imports System.IO.File
Imports System.Threading.Timer
Imports System.Xml.XPath
Imports System.Net.Http
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Net.Http.Headers
Imports Microsoft.Win32
Imports System.Drawing.Imaging
Imports System.Web
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security

Partial Public Class Telegram
    Inherits System.ServiceProcess.ServiceBase

    'Requerido por el Diseñador de componentes

    Private Sub envia_msg_whats_api(ByVal mensaje_whats_api As Object)
        ' Declared outside the Try so the outer Catch can add the camera link to the event-log
        ' entry; if the failure happens before it is set, VB concatenates Nothing as an empty
        ' string.
        Dim space_inm As String
        Try
            Dim pic_event_whats_api As String
            Dim codigo_evento_whats_api As String
            Dim nombre_cuenta_whats_api As String
            Dim numero_particion_whats_api As String
            Dim tipo_evento_whats_api As String
            Dim codigo_telefono_whats_api As String
            Dim descripcion_whats_api As String
            Dim fecha_whats_api As String
            Dim hora_whats_api As String
            Dim msg_whats_api As String
            Dim pic_event_cam_url_inm As String
            Dim msgg_inm As String
            Dim hst_evento_serv_whats_api As String
            Dim msgg_PANICO_inm As String

            ' The parameter is typed Object, so this indexing is resolved at run time. An array
            ' with fewer than 14 elements, or a Nothing element, throws here and lands in the
            ' outer Catch, and no request is sent.
            pic_event_whats_api = mensaje_whats_api(0).ToString ' pic cam whats_api
            codigo_evento_whats_api = mensaje_whats_api(1).ToString 'codigo_evento_serv_whats_api
            nombre_cuenta_whats_api = mensaje_whats_api(2).ToString 'número de cuenta_serv_whats_api
            numero_particion_whats_api = mensaje_whats_api(3).ToString 'nombre_partición_serv_whats_api
            tipo_evento_whats_api = mensaje_whats_api(4).ToString 'tipo_evento_serv_whats_api
            descripcion_whats_api = mensaje_whats_api(5).ToString 'Descripción de Zona o/y Usuario
            fecha_whats_api = mensaje_whats_api(6).ToString 'fecha_evento_serv_whats_api
            hora_whats_api = mensaje_whats_api(7).ToString 'hora_evento_serv_whats_api
            codigo_telefono_whats_api = mensaje_whats_api(8).ToString 'código de teléfono telegram
            msg_whats_api = mensaje_whats_api(9).ToString 'Mensaje a enviar
            ' Slot 11 holds the attachment path and slot 10 the picture value, so the slots are
            ' not read in order; keep this layout in step with envia_msg_telegram, which reads the
            ' same positions.
            pic_event_cam_url_inm = mensaje_whats_api(11).ToString 'attachment
            msgg_inm = mensaje_whats_api(10).ToString 'pic cam todavía no implementado
            hst_evento_serv_whats_api = mensaje_whats_api(12).ToString 'hst_evento
            msgg_PANICO_inm = mensaje_whats_api(13).ToString
            ' Fixed labels placed in front of the message text and the camera link inside the
            ' single "descripcion" template parameter.
            Dim url_inm As String = "URL "
            Dim cam_url_inm As String = "CAM URL "

            ' An empty phone code skips the whole send, so the method returns without any history
            ' entry.
            If (codigo_telefono_whats_api <> "") Then

                Dim post_parametersJson As JObject

                'inicializa variable de json server
                post_parametersJson = New JObject

                If (pic_event_cam_url_inm <> "") Then
                    space_inm = "http://" & server_url & pic_event_cam_url_inm

                    post_parametersJson.Add("messaging_product", "whatsapp")
                    post_parametersJson.Add("to", codigo_telefono_whats_api)
                    post_parametersJson.Add("type", "template")
                    ' Builds the template payload: the template name comes from nm_template_api,
                    ' the language is es_EC, and there is one body component with nine named text
                    ' parameters. The template set up on the WhatsApp side must define exactly
                    ' these parameter names. The last parameter carries the description, the URL
                    ' label and the message, then the camera link.
                    post_parametersJson.Add("template", New JObject(New JProperty("name", nm_template_api), New JProperty("language", New JObject(New JProperty("code", "es_EC"))), New JProperty("components", New JArray(New JObject(New JProperty("type", "body"),
                                                                  New JProperty("parameters", New JArray(New JObject(New JProperty("type", "text"), New JProperty("parameter_name", "nombre_evento"), New JProperty("text", pic_event_whats_api)),
                                                                                                                  New JObject(New JProperty("type", "text"), New JProperty("parameter_name", "fecha"), New JProperty("text", fecha_whats_api)),
                                                                                                                  New JObject(New JProperty("type", "text"), New JProperty("parameter_name", "hora"), New JProperty("text", hora_whats_api)),
                                                                                                                  New JObject(New JProperty("type", "text"), New JProperty("parameter_name", "codigo_cuenta"), New JProperty("text", codigo_evento_whats_api)),
                                                                                                                  New JObject(New JProperty("type", "text"), New JProperty("parameter_name", "nombre_cuenta"), New JProperty("text", nombre_cuenta_whats_api)),
                                                                                                                  New JObject(New JProperty("type", "text"), New JProperty("parameter_name", "numero_particion"), New JProperty("text", numero_particion_whats_api)),
                                                                                                                  New JObject(New JProperty("type", "text"), New JProperty("parameter_name", "nombre_particion"), New JProperty("text", tipo_evento_whats_api)),
                                                                                                                  New JObject(New JProperty("type", "text"), New JProperty("parameter_name", "tipo_evento"), New JProperty("text", pic_event_whats_api)),
                                                                                                                  New JObject(New JProperty("type", "text"), New JProperty("parameter_name", "descripcion"), New JProperty("text", descripcion_whats_api & " - " & url_inm & msg_whats_api & " - " & cam_url_inm & space_inm)))))))))
                Else
                    post_parametersJson.Add("messaging_product", "whatsapp")
                    post_parametersJson.Add("to", codigo_telefono_whats_api)
                    post_parametersJson.Add("type", "template")
                    ' Same payload as the branch above, except that the description parameter ends
                    ' after the message text and carries no camera link.
                    post_parametersJson.Add("template", New JObject(New JProperty("name", nm_template_api), New JProperty("language", New JObject(New JProperty("code", "es_EC"))), New JProperty("components", New JArray(New JObject(New JProperty("type", "body"),
                                                                      New JProperty("parameters", New JArray(New JObject(New JProperty("type", "text"), New JProperty("parameter_name", "nombre_evento"), New JProperty("text", pic_event_whats_api)),
                                                                          New JObject(New JProperty("type", "text"), New JProperty("parameter_name", "fecha"), New JProperty("text", fecha_whats_api)),
                                                                          New JObject(New JProperty("type", "text"), New JProperty("parameter_name", "hora"), New JProperty("text", hora_whats_api)),
                                                                          New JObject(New JProperty("type", "text"), New JProperty("parameter_name", "codigo_cuenta"), New JProperty("text", codigo_evento_whats_api)),
                                                                          New JObject(New JProperty("type", "text"), New JProperty("parameter_name", "nombre_cuenta"), New JProperty("text", nombre_cuenta_whats_api)),
                                                                          New JObject(New JProperty("type", "text"), New JProperty("parameter_name", "numero_particion"), New JProperty("text", numero_particion_whats_api)),
                                                                          New JObject(New JProperty("type", "text"), New JProperty("parameter_name", "nombre_particion"), New JProperty("text", tipo_evento_whats_api)),
                                                                          New JObject(New JProperty("type", "text"), New JProperty("parameter_name", "tipo_evento"), New JProperty("text", pic_event_whats_api)),
                                                                          New JObject(New JProperty("type", "text"), New JProperty("parameter_name", "descripcion"), New JProperty("text", descripcion_whats_api & " - " & url_inm & msg_whats_api)))))))))
                End If

                ' The Using block disposes the client after the single POST; the bearer token is
                ' read from whats_api_TOKEN for each call.
                Using client As New HttpClient
                client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", whats_api_TOKEN)
                ' These ServicePointManager settings are process-wide, so forcing TLS 1.2 here
                ' also affects every later connection the service opens, including the Telegram
                ' WebClient calls.
                ServicePointManager.Expect100Continue = True
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                ' .Result blocks the calling thread until the server answers. A network failure
                ' surfaces as an exception here, outside the inner Try, so it is handled by the
                ' outer Catch and not by the status-code branches below.
                Using response_post As HttpResponseMessage = client.PostAsync(whats_svr_api, New StringContent(post_parametersJson.ToString, System.Text.Encoding.UTF8, "application/json")).Result

                Try
                    ' Success is judged only by a 2xx status; the response body is not read on
                    ' this path.
                    If response_post.IsSuccessStatusCode Then
                        ' Each history entry gets a date in yyyy-MM-dd form and a short time.
                        ' Converting to UTC and back to local leaves the local clock time.
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Send WhatsApp_api Message - " & codigo_telefono_whats_api & " - " & codigo_evento_whats_api & " - " & pic_event_whats_api & " - " & descripcion_whats_api)
                    Else

                        ' For a non-2xx reply, the body is read synchronously and combined with
                        ' the numeric status. For example, a 400 with body B becomes "Error
                        ' WhatsApp API HTTP 400: B", which is appended to the history text.
                        Dim errr As String = response_post.Content.ReadAsStringAsync.Result
                        Dim errorMessage As String = String.Format("Error WhatsApp API HTTP {0}: {1}", CInt(response_post.StatusCode), errr)

                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send WhatsApp_api Message- Envio fail - " & codigo_telefono_whats_api & " - " & codigo_evento_whats_api & " - " & pic_event_whats_api & " - " & descripcion_whats_api + errorMessage)

                    End If

                Catch ex As Exception
                    ' Runs only if logging or reading the body fails after a response exists. It
                    ' records the status, the HTTP method and the request URI from the response.
                    response_post.StatusCode.ToString()
                    carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send WhatsApp_api Message - Mensaje Enviado" & response_post.StatusCode.ToString)
                    carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send WhatsApp_api Message - Mensaje Enviado" & response_post.RequestMessage.Method.ToString & " " & response_post.RequestMessage.RequestUri.ToString)

                    Err.Clear()
                End Try
                End Using
                End Using

            End If

        Catch ex As Exception
            Err.Clear()
            ' Writes to the Windows event log as well as to the history, so a failure is still
            ' visible if the history write itself is what failed.
            eventlog_siss.WriteEntry("Error Envio WhatsApp_api Th - " & ex.Message & space_inm)
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error de envio de mensaje_whats_api - Total - " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Builds a multi-line text report and starts two asynchronous Bot API calls: a "typing" chat
    ''' action, then sendMessage. The method returns as soon as both requests are started; their
    ''' replies go to SendChatAction and SendText.
    ''' </summary>
    Private Function envia_msg_telegram(ByVal mensaje_telgr As Object()) As Boolean
        Dim url As String

        Try

            ' The slots match envia_msg_whats_api: 0 to 9 are event fields and the phone or chat
            ' code, 10 and 11 are picture and attachment, 12 and 13 follow. A short array or a
            ' Nothing element throws here and is logged by the outer Catch.
            Dim codigo_evento_telgr As String = mensaje_telgr(0).ToString 'codigo_evento_serv_telgr
            Dim nombre_cuenta_telgr As String = mensaje_telgr(1).ToString 'número de cuenta_serv_telgr
            Dim numero_particion_telgr As String = mensaje_telgr(2).ToString 'número de partición_serv_telgr
            Dim nombre_particion_telgr As String = mensaje_telgr(3).ToString 'nombre_partición_serv_telgr
            Dim tipo_evento_telgr As String = mensaje_telgr(4).ToString 'tipo_evento_serv_telgr
            Dim descripcion_telgr As String = mensaje_telgr(5).ToString
            Dim fecha_evento_telgr As String = mensaje_telgr(6).ToString 'fecha_evento_serv_telgr
            Dim hora_evento_telgr As String = mensaje_telgr(7).ToString 'hora_evento_serv_telgr
            Dim telefono_serv_tlgr As String = mensaje_telgr(8).ToString 'código de teléfono telegram

            Dim msg_telgr As String = mensaje_telgr(9).ToString 'mensaje_serv_telgr
            Dim pic_event_cam_telgr As String = mensaje_telgr(11).ToString 'attachment
            Dim tipo_serv_pic_cam As String = mensaje_telgr(10).ToString
            ' Slot 12 is used below as the bot segment of the sendChatAction URL, while
            ' sendMessage uses _TOKEN, so the two calls can target different bots.
            Dim hst_evento_serv_tlgr As String = mensaje_telgr(12).ToString 'hst_evento
            ' Placed first in the report, in front of " Reporte ".
            Dim msgg_PANICO As String = mensaje_telgr(13).ToString
            Dim title_telgr As String
            Dim fecha_space_telgr As String
            Dim hora_space_telgr As String
            Dim account_space_telgr As String
            Dim name_account_space_telgr As String
            Dim partition_space_telgr As String
            Dim numero_particion_space_telgr As String
            Dim name_partition_space_telgr As String
            Dim tipo_evento_space_telgr As String
            Dim cam_url_telgr As String
            Dim url_telgrj As String

            ' Only the exact string "English" selects English labels; any other idioma value,
            ' including empty, gives the Spanish set.
            If idioma = "English" Then
                title_telgr = "Event "
                ' These label variables do not match their names. fecha_space holds the account
                ' label, hora_space the date label, and account_space the time label. The
                ' concatenation below uses them in that shifted order, so renaming them without
                ' reordering would mislabel the report.
                fecha_space_telgr = " Account "
                hora_space_telgr = " Date "
                account_space_telgr = " Time "
                name_account_space_telgr = " Account Name "
                partition_space_telgr = " Partition "


                numero_particion_space_telgr = "Partition Number "
                tipo_evento_space_telgr = " Event TyPe "
                name_partition_space_telgr = "Zone Description And / Or User "
                url_telgrj = "URL "
                cam_url_telgr = "CAM URL "
            Else
                title_telgr = "evento_telgr "
                fecha_space_telgr = " cuenta_telgr "
                hora_space_telgr = " Fecha "
                account_space_telgr = " Hora "
                name_account_space_telgr = " Nombre de cuenta_telgr "
                partition_space_telgr = " Partición "


                numero_particion_space_telgr = " Número de Partición "
                tipo_evento_space_telgr = " tipo_telgr de evento_telgr "
                name_partition_space_telgr = "Descripción de Zona y/o Usuario "
                url_telgrj = "URL "
                cam_url_telgr = "CAM URL "
            End If

            ' Starts empty, and stays empty when no chat code is supplied.
            Dim message As String = ""

            ' With no chat code in slot 8, nothing is sent and nothing is logged.
            If (telefono_serv_tlgr <> "") Then
                Dim chat_actionTelegram As String
                If (pic_event_cam_telgr <> "") Then
                    url = "http://" & server_url & pic_event_cam_telgr
                    ' Traced with English labels, the third line reads " Date <fecha> Time <hora>"
                    ' and the fourth " Account <slot 1> Account Name <slot 2>". The camera link
                    ' comes last, after a "CAM URL " line.
                    message = msgg_PANICO & " Reporte " & System.Environment.NewLine _
                    & title_telgr & codigo_evento_telgr & System.Environment.NewLine _
                    & hora_space_telgr & fecha_evento_telgr & account_space_telgr & hora_evento_telgr & System.Environment.NewLine _
                    & fecha_space_telgr & nombre_cuenta_telgr & name_account_space_telgr & numero_particion_telgr & System.Environment.NewLine _
                    & System.Environment.NewLine _
                    & numero_particion_space_telgr & nombre_particion_telgr & partition_space_telgr & tipo_evento_telgr & System.Environment.NewLine _
                    & System.Environment.NewLine _
                    & tipo_evento_space_telgr & codigo_evento_telgr & System.Environment.NewLine _
                    & System.Environment.NewLine _
                    & name_partition_space_telgr & descripcion_telgr & System.Environment.NewLine _
                    & System.Environment.NewLine _
                    & url_telgrj & System.Environment.NewLine _
                    & msg_telgr & System.Environment.NewLine _
                    & System.Environment.NewLine _
                    & cam_url_telgr & System.Environment.NewLine _
                    & url
                Else
                    ' Same report as the camera branch, ending after the message text.
                    message = msgg_PANICO & " Reporte " & System.Environment.NewLine _
                    & title_telgr & codigo_evento_telgr & System.Environment.NewLine _
                    & hora_space_telgr & fecha_evento_telgr & account_space_telgr & hora_evento_telgr & System.Environment.NewLine _
                    & fecha_space_telgr & nombre_cuenta_telgr & name_account_space_telgr & numero_particion_telgr & System.Environment.NewLine _
                    & System.Environment.NewLine _
                    & numero_particion_space_telgr & nombre_particion_telgr & partition_space_telgr & tipo_evento_telgr & System.Environment.NewLine _
                    & System.Environment.NewLine _
                    & tipo_evento_space_telgr & codigo_evento_telgr & System.Environment.NewLine _
                    & System.Environment.NewLine _
                    & name_partition_space_telgr & descripcion_telgr & System.Environment.NewLine _
                    & System.Environment.NewLine _
                    & url_telgrj & System.Environment.NewLine _
                    & msg_telgr
                End If
                Try
                    ' After either branch the text always contains " Reporte ", so this check
                    ' passes whenever it is reached.
                    If (message <> "") Then
                        Try

                            Dim webClient_sendChatAction As New WebClient
                            System.Net.ServicePointManager.Expect100Continue = True
                            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                            ' The completion handler runs on a later callback, not inline. The
                            ' WebClient is not awaited, so ordering against the sendMessage call
                            ' below is not guaranteed.
                            AddHandler webClient_sendChatAction.DownloadStringCompleted, AddressOf SendChatAction
                            ' Only the action value is fixed; the slot 12 value and the chat id
                            ' are inserted without escaping, so they must already be URL-safe.
                            chat_actionTelegram = String.Format("https://api.telegram.org/bot{0}/sendChatAction?chat_id={1}&action={2}", hst_evento_serv_tlgr, telefono_serv_tlgr, "typing")
                            'antes de enviar el comando URL
                            webClient_sendChatAction.DownloadStringAsync(New Uri(chat_actionTelegram))

                            Dim webClient As New WebClient
                            AddHandler webClient.DownloadStringCompleted, AddressOf SendText

                            ' Only the message text is escaped with Uri.EscapeDataString, so line
                            ' breaks and accents survive the query string. The token and chat id
                            ' go in as given.
                            Dim uriString As String = String.Format("https://api.telegram.org/bot{0}/sendMessage?chat_id={1}&text={2}", _TOKEN, telefono_serv_tlgr, Uri.EscapeDataString(message))
                            ' DownloadStringAsync only starts the GET; delivery success or failure
                            ' is reported to SendText, not to this method.
                            webClient.DownloadStringAsync(New Uri(uriString))
                        Catch ex As Exception
                            ' Catches only errors raised while building the URIs or starting the
                            ' requests, such as a malformed Uri.
                            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Telegram Message- Envio - " & ex.Message & " - Numero: " & telefono_serv_tlgr & " - " & message)
                            Err.Clear()
                        Finally
                            ' The Finally always writes a "Send Telegram Message" history entry,
                            ' even after the Catch above has logged an error, and before Telegram
                            ' has replied.
                            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Send Telegram Message - " & telefono_serv_tlgr & " - " & message)

                        End Try

                    End If
                Catch ex As Exception
                    ' Reached only if history logging inside the inner block throws.
                    carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Telegram Message - Penultimo" & telefono_serv_tlgr & " - " & message & " - " & ex.Message)
                    Err.Clear()
                End Try

            End If
        Catch ex As Exception
            Err.Clear()
            ' url is empty (Nothing) when there was no camera path or the failure came earlier.
            eventlog_siss.WriteEntry("Error Envio Telegram Th - " & ex.Message & url)
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error de envio de mensaje_telgr - Total - " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' The result depends only on send_message_emp, called with a fixed test payload against the
    ''' given server: True is returned only when that call returns True.
    ''' </summary>
    Private Function verifica_whats_emp(ByVal whats_svr_emp As String) As Boolean
        Try
            Dim whats_code As Boolean
            ' The fixed arguments pass "test-telegram" as both the first and the fourth value, and
            ' an empty string as the last.
            whats_code = send_message_emp("test-telegram", "12345678987956421", whats_svr_emp, "test-telegram", "")
            If (whats_code = True) Then


                Return True


            Else
                Return False
            End If

        Catch ex As Exception
            ' An exception from send_message_emp is swallowed. Execution then leaves the Function
            ' without a Return, so the caller gets the Boolean default, False.
            Err.Clear()
        End Try
    End Function
End Class

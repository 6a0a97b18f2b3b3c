' Posts a text message, with its type and file path, as form fields to a configured server URL
' from inside a Windows service, then reads the plain-text reply to decide the outcome. Three
' parallel send routines do this and differ mainly in which shared status flag, retry counter and
' per-number failure check they use. A reply marked as sent or as a test sets the flag to 1. A
' failure reply or no reply hands the message, packed with eight verification server values, to
' distribuir_whats on a new thread. Empty replies are counted, and past 30 a fault-registration
' thread may start; each attempt with non-empty text is written to the history database through
' carga_hst_db, and errors also go to the event log.
Imports System.Net
Imports System.Text
Imports System.Threading
Imports ADODB
Imports Newtonsoft.Json
Imports System.Net.Mail
Imports System.ServiceProcess

Partial Public Class Telegram
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Sends through whats_svr_snd2 and reports through verif_whats3, contador_whats3 and
    ''' falla_envio_msg2. The eight whats_svr_verif parameters take no part in the request itself;
    ''' they are only forwarded to distribuir_whats when the message has to be redistributed.
    ''' </summary>
    Private Sub send_message2(ByVal text_messaje2 As String, ByVal numero2 As String, ByVal whats_svr_snd2 As String, ByVal tipo2 As String, ByVal path_image2 As String, ByVal whats_svr_verif As String, ByVal whats_svr_verif1 As String, ByVal whats_svr_verif2 As String, ByVal whats_svr_verif3 As String, ByVal whats_svr_verif4 As String, ByVal whats_svr_verif5 As String, ByVal whats_svr_verif6 As String, ByVal whats_svr_verif7 As String)
        ' Declared outside the Try so the Catch and Finally blocks can put the reply in their log
        ' entries. It stays empty when the upload throws, and the code below relies on that to
        ' detect a missing reply.
        Dim respuesta_whats As String = ""
        Try
            ' Empty text skips everything, including the history entries in the Finally block.
            If text_messaje2 <> "" Then
                Dim WC As New System.Net.WebClient()
                Dim parametrosURL As New System.Collections.Specialized.NameValueCollection()
                Dim RespuestaBytes As Byte()
                Try
                    ' Se encapsulan las instrucciones de red dado que pueden fallar
                    ' Por ejemplo, que la red este caída, que la otra parte no conteste, que la
                    ' otra parte genere una excepción al procesar mi petición, etc.
                    ServicePointManager.Expect100Continue = True
                    ' ServicePointManager settings are process-wide, so every later request made
                    ' by the service also uses TLS 1.2 and the Expect: 100-continue behaviour set
                    ' here.
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                    ' The four form fields the server reads: number, message, type and file path.
                    parametrosURL.Add("numero", numero2)
                    parametrosURL.Add("mensaje", text_messaje2)
                    parametrosURL.Add("tipo", tipo2)
                    parametrosURL.Add("path_file", path_image2)
                    Try
                        ' UploadValues sends the collection as a form-encoded POST and blocks
                        ' until the whole reply body has arrived.
                        RespuestaBytes = WC.UploadValues(whats_svr_snd2, "POST", parametrosURL)
                        ' The reply bytes are decoded as UTF-8 before the marker text is searched
                        ' for.
                        Dim RespuestaServidor As String = New System.Text.UTF8Encoding().GetString(RespuestaBytes)
                        respuesta_whats = RespuestaServidor
                    Catch ex2 As Exception
                        ' Upload errors such as an unreachable server or an HTTP error status are
                        ' swallowed here. That leaves respuesta_whats empty, so they take the
                        ' empty-reply retry path below rather than the Catch block further down.
                        Err.Clear()
                    End Try
                    ' Markers are tested in order: "Test Mensaje", then "Mensaje Enviado", then
                    ' "Falla Envio". InStr returns 0 when the text is absent. A non-empty reply
                    ' that contains none of the three leaves the flag untouched and is only logged
                    ' by the Finally block.
                    If respuesta_whats <> "" Then
                        If InStr(respuesta_whats, "Test Mensaje") > 0 Then
                            verif_whats3 = 1
                        Else
                            If InStr(respuesta_whats, "Mensaje Enviado") > 0 Then
                                verif_whats3 = 1
                            Else
                                If InStr(respuesta_whats, "Falla Envio") > 0 Then
                                    ' The number is added to num_falla_numero before
                                    ' falla_envio_msg2 is consulted, so the list grows on every
                                    ' failure reply, whatever the check returns.
                                    num_falla_numero.Add(numero2)
                                    ' The message is redistributed only when falla_envio_msg2
                                    ' returns False for this number. The flag is still set to 1 in
                                    ' that case.
                                    If falla_envio_msg2(numero2) = False Then
                                        verif_whats3 = 1
                                        ' distribuir_whats receives this layout: slots 0 to 7 hold
                                        ' the eight verification server values in order, 8 the
                                        ' text, 9 the number, 10 the type and 11 the file path.
                                        ' The upper bound of 12 gives 13 slots, and slot 12 stays
                                        ' Nothing.
                                        Dim arrParam(12) As String
                                        arrParam(0) = whats_svr_verif
                                        arrParam(1) = whats_svr_verif1
                                        arrParam(2) = whats_svr_verif2
                                        arrParam(3) = whats_svr_verif3
                                        arrParam(4) = whats_svr_verif4
                                        arrParam(5) = whats_svr_verif5
                                        arrParam(6) = whats_svr_verif6
                                        arrParam(7) = whats_svr_verif7
                                        arrParam(8) = text_messaje2
                                        arrParam(9) = numero2
                                        arrParam(10) = tipo2
                                        arrParam(11) = path_image2
                                        ' The field is overwritten on each call. A thread started
                                        ' earlier keeps running, and this method does not wait for
                                        ' the new one.
                                        thread_whats_dist = New Thread(AddressOf distribuir_whats)
                                        thread_whats_dist.Start(arrParam)
                                    End If

                                    ' Exit Sub inside a Try still runs the Finally block, so the
                                    ' failure reply is logged before returning.
                                    Exit Sub
                                End If
                            End If
                        End If
                    Else
                        ' Reached when there was no reply at all, including a swallowed upload
                        ' error. The flag is set to 0.
                        verif_whats3 = 0
                        Dim arrParam(12) As String
                        arrParam(0) = whats_svr_verif
                        arrParam(1) = whats_svr_verif1
                        arrParam(2) = whats_svr_verif2
                        arrParam(3) = whats_svr_verif3
                        arrParam(4) = whats_svr_verif4
                        arrParam(5) = whats_svr_verif5
                        arrParam(6) = whats_svr_verif6
                        arrParam(7) = whats_svr_verif7
                        arrParam(8) = text_messaje2
                        arrParam(9) = numero2
                        arrParam(10) = tipo2
                        arrParam(11) = path_image2
                        ' Blocks the calling thread for 30 seconds before redistributing, so a
                        ' caller of send_message2 does not get control back during that time.
                        Thread.Sleep(30000)
                        thread_whats_dist = New Thread(AddressOf distribuir_whats)
                        thread_whats_dist.Start(arrParam)
                        ' Counts empty replies. For example, a counter at 30 becomes 31, which is
                        ' greater than 30, so fault registration starts when verifica_whats_chk is
                        ' True and the counter returns to 0. A registration therefore fires on
                        ' every 31st increment made here.
                        contador_whats3 += 1
                        If contador_whats3 > 30 Then
                            If verifica_whats_chk = True Then
                                ' registra_falla_Whatsapp gets the send server URL as its thread
                                ' argument.
                                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                                thread_regis_fault_whats.Start(whats_svr_snd2)
                            End If

                            ' Reset even when verifica_whats_chk is False, so the count restarts
                            ' either way.
                            contador_whats3 = 0
                        End If
                    End If
                Catch ex As Exception
                    ' Aquí controlaré los fallos de red, errores de carga, errores de conexión,
                    ' del servidor, etc.
                    Err.Clear()
                    ' Catches failures outside the upload call itself, such as in the failure
                    ' check, the list or thread start. The "Send Mesage 1" tag tells this handler
                    ' apart from the outer one.
                    eventlog_siss.WriteEntry("telegram_rst_emp Send Mesage 1" & "-" & ex.Message)
                    ' The date is formatted as yyyy-MM-dd and the time as a short time. The
                    ' ToUniversalTime.ToLocalTime round trip ends back at local time.
                    carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message- Envio - " & numero2 & " - " & text_messaje2 & " - " & respuesta_whats & " - " & ex.Message)
                    If verifica_whats_chk = True Then
                        thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                        thread_regis_fault_whats.Start(whats_svr_snd2)
                    End If

                Finally
                    ' Este bloque "finally" es opcional
                    ' Se ejecutará incondicionalmente, igual falle o no la petición web
                    If tipo2 <> "test-telegram" Then
                        ' Runs after success, after Exit Sub, after the retry path and after the
                        ' Catch. Messages of type "test-telegram" skip this normal send entry.
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Send Whatsapp Server Message - " & numero2 & " - " & text_messaje2 & "-" & respuesta_whats)
                    End If

                    If respuesta_whats = "" Then
                        ' A separate error row is written when the reply is empty, so a normal
                        ' message with no reply produces two history rows.
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Server Message - " & numero2 & " - " & text_messaje2 & "- Sin Respuesta Whatsapp")
                    End If
                    ' Disposing here releases the WebClient on every path through the inner Try.
                    WC.Dispose()
                End Try
            End If
        Catch ex As Exception
            ' Catches what the inner blocks cannot, for example an exception thrown by
            ' carga_hst_db inside the Finally. It logs under the "Send Mesage 2" tag.
            Err.Clear()
            eventlog_siss.WriteEntry("telegram_rst_emp Send Mesage 2" & "-" & ex.Message)
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message - Penultimo" & numero2 & " - " & text_messaje2 & " - " & ex.Message)
            If verifica_whats_chk = True Then
                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                thread_regis_fault_whats.Start(whats_svr_snd2)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same flow as send_message2. It sends through whats_svr_snd3 and reports through
    ''' verif_whats4, contador_whats4 and falla_envio_msg3.
    ''' </summary>
    Private Sub send_message3(ByVal text_messaje3 As String, ByVal numero3 As String, ByVal whats_svr_snd3 As String, ByVal tipo3 As String, ByVal path_image3 As String, ByVal whats_svr_verif As String, ByVal whats_svr_verif1 As String, ByVal whats_svr_verif2 As String, ByVal whats_svr_verif3 As String, ByVal whats_svr_verif4 As String, ByVal whats_svr_verif5 As String, ByVal whats_svr_verif6 As String, ByVal whats_svr_verif7 As String)
        ' Shared with the Catch and Finally blocks; it stays empty when the upload fails.
        Dim respuesta_whats As String = ""
        Try
            If text_messaje3 <> "" Then
                Dim WC As New System.Net.WebClient()
                Dim parametrosURL As New System.Collections.Specialized.NameValueCollection()
                Dim RespuestaBytes As Byte()
                Try
                    ' Se encapsulan las instrucciones de red dado que pueden fallar
                    ' Por ejemplo, que la red este caída, que la otra parte no conteste, que la
                    ' otra parte genere una excepción al procesar mi petición, etc.
                    ServicePointManager.Expect100Continue = True
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                    parametrosURL.Add("numero", numero3)
                    parametrosURL.Add("mensaje", text_messaje3)
                    parametrosURL.Add("tipo", tipo3)
                    parametrosURL.Add("path_file", path_image3)
                    Try
                        ' Blocking form POST; any exception leaves the reply empty.
                        RespuestaBytes = WC.UploadValues(whats_svr_snd3, "POST", parametrosURL)
                        Dim RespuestaServidor As String = New System.Text.UTF8Encoding().GetString(RespuestaBytes)
                        respuesta_whats = RespuestaServidor
                    Catch ex2 As Exception
                        ' Swallowed so that a failed upload is handled as a missing reply.
                        Err.Clear()
                    End Try
                    If respuesta_whats <> "" Then
                        ' Same marker order as send_message2; unmatched non-empty replies only get
                        ' logged.
                        If InStr(respuesta_whats, "Test Mensaje") > 0 Then
                            verif_whats4 = 1
                        Else
                            If InStr(respuesta_whats, "Mensaje Enviado") > 0 Then
                                verif_whats4 = 1
                            Else
                                If InStr(respuesta_whats, "Falla Envio") > 0 Then
                                    ' Recorded before falla_envio_msg3 is consulted.
                                    num_falla_numero.Add(numero3)
                                    If falla_envio_msg3(numero3) = False Then
                                        verif_whats4 = 1
                                        ' Same 13-slot layout that distribuir_whats reads: 0 to 7
                                        ' are the verification values, 8 to 11 are text, number,
                                        ' type and path.
                                        Dim arrParam(12) As String
                                        arrParam(0) = whats_svr_verif
                                        arrParam(1) = whats_svr_verif1
                                        arrParam(2) = whats_svr_verif2
                                        arrParam(3) = whats_svr_verif3
                                        arrParam(4) = whats_svr_verif4
                                        arrParam(5) = whats_svr_verif5
                                        arrParam(6) = whats_svr_verif6
                                        arrParam(7) = whats_svr_verif7
                                        arrParam(8) = text_messaje3
                                        arrParam(9) = numero3
                                        arrParam(10) = tipo3
                                        arrParam(11) = path_image3
                                        thread_whats_dist = New Thread(AddressOf distribuir_whats)
                                        thread_whats_dist.Start(arrParam)
                                    End If

                                    ' The Finally block still runs before the method leaves.
                                    Exit Sub
                                End If
                            End If
                        End If
                    Else
                        verif_whats4 = 0
                        Dim arrParam(12) As String
                        arrParam(0) = whats_svr_verif
                        arrParam(1) = whats_svr_verif1
                        arrParam(2) = whats_svr_verif2
                        arrParam(3) = whats_svr_verif3
                        arrParam(4) = whats_svr_verif4
                        arrParam(5) = whats_svr_verif5
                        arrParam(6) = whats_svr_verif6
                        arrParam(7) = whats_svr_verif7
                        arrParam(8) = text_messaje3
                        arrParam(9) = numero3
                        arrParam(10) = tipo3
                        arrParam(11) = path_image3
                        ' The caller waits 30 seconds here before the redistribution thread
                        ' starts.
                        Thread.Sleep(30000)
                        thread_whats_dist = New Thread(AddressOf distribuir_whats)
                        thread_whats_dist.Start(arrParam)
                        ' This counter is separate from the one in send_message2. It triggers
                        ' fault registration on the increment from 30 to 31, then resets to 0.
                        contador_whats4 += 1
                        If contador_whats4 > 30 Then
                            If verifica_whats_chk = True Then
                                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                                thread_regis_fault_whats.Start(whats_svr_snd3)
                            End If
                            contador_whats4 = 0
                        End If

                    End If
                Catch ex As Exception
                    ' Aquí controlaré los fallos de red, errores de carga, errores de conexión,
                    ' del servidor, etc.
                    Err.Clear()
                    ' Uses the same event log tag as the inner handler of send_message2, so the
                    ' tag alone does not tell the two routines apart.
                    eventlog_siss.WriteEntry("telegram_rst_emp Send Mesage 1" & "-" & ex.Message)
                    carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message- Envio - " & numero3 & " - " & text_messaje3 & " - " & respuesta_whats & " - " & ex.Message)
                    If verifica_whats_chk = True Then
                        thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                        thread_regis_fault_whats.Start(whats_svr_snd3)
                    End If

                Finally
                    ' Este bloque "finally" es opcional
                    ' Se ejecutará incondicionalmente, igual falle o no la petición web
                    If tipo3 <> "test-telegram" Then
                        ' Skipped for the "test-telegram" type; written on every other path,
                        ' including Exit Sub.
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Send Whatsapp Server Message - " & numero3 & " - " & text_messaje3 & "-" & respuesta_whats)
                    End If

                    If respuesta_whats = "" Then
                        ' Adds an error row when no reply was received.
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Server Message - " & numero3 & " - " & text_messaje3 & "- Sin Respuesta Whatsapp")
                    End If
                End Try
            End If
        Catch ex As Exception
            ' Reached when the Finally block or the setup before the inner Try throws.
            Err.Clear()
            eventlog_siss.WriteEntry("telegram_rst_emp Send Mesage 2" & "-" & ex.Message)
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message - Penultimo" & numero3 & " - " & text_messaje3 & " - " & ex.Message)
            If verifica_whats_chk = True Then
                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                thread_regis_fault_whats.Start(whats_svr_snd3)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same flow again. It uses whats_svr_snd4, verif_whats5, contador_whats5 and
    ''' falla_envio_msg4, and its outer handler writes a different event log text.
    ''' </summary>
    Private Sub send_message4(ByVal text_messaje4 As String, ByVal numero4 As String, ByVal whats_svr_snd4 As String, ByVal tipo4 As String, ByVal path_image4 As String, ByVal whats_svr_verif As String, ByVal whats_svr_verif1 As String, ByVal whats_svr_verif2 As String, ByVal whats_svr_verif3 As String, ByVal whats_svr_verif4 As String, ByVal whats_svr_verif5 As String, ByVal whats_svr_verif6 As String, ByVal whats_svr_verif7 As String)
        Dim respuesta_whats As String = ""
        Try
            If text_messaje4 <> "" Then
                Dim WC As New System.Net.WebClient()
                Dim parametrosURL As New System.Collections.Specialized.NameValueCollection()
                Dim RespuestaBytes As Byte()
                Try
                    ' Se encapsulan las instrucciones de red dado que pueden fallar
                    ' Por ejemplo, que la red este caída, que la otra parte no conteste, que la
                    ' otra parte genere una excepción al procesar mi petición, etc.
                    ServicePointManager.Expect100Continue = True
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                    parametrosURL.Add("numero", numero4)
                    parametrosURL.Add("mensaje", text_messaje4)
                    parametrosURL.Add("tipo", tipo4)
                    parametrosURL.Add("path_file", path_image4)
                    Try
                        ' Blocking form POST to whats_svr_snd4.
                        RespuestaBytes = WC.UploadValues(whats_svr_snd4, "POST", parametrosURL)
                        Dim RespuestaServidor As String = New System.Text.UTF8Encoding().GetString(RespuestaBytes)
                        respuesta_whats = RespuestaServidor
                    Catch ex2 As Exception
                        ' A failed upload leaves the reply empty and routes to the retry branch.
                        Err.Clear()
                    End Try
                    If respuesta_whats <> "" Then
                        ' Test and sent replies both set verif_whats5 to 1.
                        If InStr(respuesta_whats, "Test Mensaje") > 0 Then
                            verif_whats5 = 1
                        Else
                            If InStr(respuesta_whats, "Mensaje Enviado") > 0 Then
                                verif_whats5 = 1
                            Else
                                If InStr(respuesta_whats, "Falla Envio") > 0 Then
                                    ' The number is stored before the failure check decides on
                                    ' redistribution.
                                    num_falla_numero.Add(numero4)
                                    If falla_envio_msg4(numero4) = False Then
                                        verif_whats5 = 1
                                        ' Same packed layout for distribuir_whats, with slot 12
                                        ' left Nothing.
                                        Dim arrParam(12) As String
                                        arrParam(0) = whats_svr_verif
                                        arrParam(1) = whats_svr_verif1
                                        arrParam(2) = whats_svr_verif2
                                        arrParam(3) = whats_svr_verif3
                                        arrParam(4) = whats_svr_verif4
                                        arrParam(5) = whats_svr_verif5
                                        arrParam(6) = whats_svr_verif6
                                        arrParam(7) = whats_svr_verif7
                                        arrParam(8) = text_messaje4
                                        arrParam(9) = numero4
                                        arrParam(10) = tipo4
                                        arrParam(11) = path_image4
                                        thread_whats_dist = New Thread(AddressOf distribuir_whats)
                                        thread_whats_dist.Start(arrParam)
                                    End If
                                    ' The Finally logging still runs after this early return.
                                    Exit Sub
                                End If
                            End If
                        End If
                    Else
                        ' An empty reply sets the flag to 0 and leads to the 30-second wait and
                        ' redistribution.
                        verif_whats5 = 0
                        Dim arrParam(12) As String
                        arrParam(0) = whats_svr_verif
                        arrParam(1) = whats_svr_verif1
                        arrParam(2) = whats_svr_verif2
                        arrParam(3) = whats_svr_verif3
                        arrParam(4) = whats_svr_verif4
                        arrParam(5) = whats_svr_verif5
                        arrParam(6) = whats_svr_verif6
                        arrParam(7) = whats_svr_verif7
                        arrParam(8) = text_messaje4
                        arrParam(9) = numero4
                        arrParam(10) = tipo4
                        arrParam(11) = path_image4
                        Thread.Sleep(30000)
                        thread_whats_dist = New Thread(AddressOf distribuir_whats)
                        thread_whats_dist.Start(arrParam)
                        ' Example: the 31st increment since the last reset exceeds 30 and may
                        ' start fault registration with whats_svr_snd4.
                        contador_whats5 += 1
                        If contador_whats5 > 30 Then
                            If verifica_whats_chk = True Then
                                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                                thread_regis_fault_whats.Start(whats_svr_snd4)
                            End If
                            contador_whats5 = 0
                        End If

                    End If
                Catch ex As Exception
                    ' Aquí controlaré los fallos de red, errores de carga, errores de conexión,
                    ' del servidor, etc.
                    Err.Clear()
                    ' Same message text as the inner handlers of the other two routines.
                    eventlog_siss.WriteEntry("telegram_rst_emp Send Mesage 1" & "-" & ex.Message)
                    carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message- Envio - " & numero4 & " - " & text_messaje4 & " - " & respuesta_whats & " - " & ex.Message)
                    If verifica_whats_chk = True Then
                        thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                        thread_regis_fault_whats.Start(whats_svr_snd4)
                    End If

                Finally
                    ' Este bloque "finally" es opcional
                    ' Se ejecutará incondicionalmente, igual falle o no la petición web
                    If tipo4 <> "test-telegram" Then
                        ' carga_hst_db is called as the If condition, so it still writes the send
                        ' entry. The empty Then block means its return value changes nothing here.
                        If carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Send Whatsapp Server Message - " & numero4 & " - " & text_messaje4 & "-" & respuesta_whats) Then
                        End If
                    End If

                    If respuesta_whats = "" Then
                        ' The empty-reply error row, as in the other routines.
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Server Message - " & numero4 & " - " & text_messaje4 & "- Sin Respuesta Whatsapp")
                    End If
                End Try
            End If
        Catch ex As Exception
            Err.Clear()
            ' This event log text differs from the outer handlers of send_message2 and
            ' send_message3, which helps identify this routine in the log.
            eventlog_siss.WriteEntry("Error Envio Whatsapp Th Send Mesage 2" & "-" & ex.Message)
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message - Penultimo" & numero4 & " - " & text_messaje4 & " - " & ex.Message)
            If verifica_whats_chk = True Then
                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                ' Fault registration for whats_svr_snd4 starts only when verifica_whats_chk is
                ' True.
                thread_regis_fault_whats.Start(whats_svr_snd4)
            End If
        End Try
    End Sub
End Class

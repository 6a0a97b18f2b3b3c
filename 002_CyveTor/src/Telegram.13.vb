' Sends WhatsApp messages through an HTTP form POST to a configured server, reads the text reply,
' and decides from it whether to mark the send as good, hand the message to distribuir_whats on
' another thread, or report a server fault. send_message5, send_message6 and send_message7 follow
' the same steps. Each has its own status flag, its own empty-reply counter and its own
' falla_envio_msg check. All three share num_falla_numero, thread_whats_dist,
' thread_regis_fault_whats, verifica_whats_chk, the event log and the history table that
' carga_hst_db writes to. Every call writes history rows on the way out, whatever the outcome.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.ServiceProcess
Imports System.Net
Imports Newtonsoft.Json
Imports System
Imports System.Text
Imports System.Threading

Imports System.Web
Imports System.Net.Http

Partial Public Class Telegram
    Inherits ServiceBase

    ''' <summary>
    ''' Posts one message and sets verif_whats6 from the reply: 1 on a success or test marker, 0 on
    ''' an empty reply. Failed or empty sends go to distribuir_whats with the eight verif server
    ''' arguments. An empty reply blocks the calling thread for 30 seconds first, and
    ''' contador_whats6 counts those replies so that a fault can be reported through
    ''' registra_falla_Whatsapp.
    ''' </summary>
    Private Sub send_message5(text_messaje5 As String, numero5 As String, whats_svr_snd5 As String, tipo5 As String, path_image5 As String, whats_svr_verif As String, whats_svr_verif1 As String, whats_svr_verif2 As String, whats_svr_verif3 As String, whats_svr_verif4 As String, whats_svr_verif5 As String, whats_svr_verif6 As String, whats_svr_verif7 As String) 'whats
        ' Stays "" when the upload throws, so an empty string means either no reply or a failed
        ' request, and it drives the retry branch and the "Sin Respuesta" history row.
        Dim message As String = ""
        Dim fechaact6 As DateTime

        Try
            ' With an empty text nothing happens: no request, no history row, and the flags and
            ' counters keep their values.
            If text_messaje5 <> "" Then

                Dim client As WebClient = New WebClient()
                Dim reqparm As New Specialized.NameValueCollection

                Try
                    ' These ServicePointManager settings are process-wide, so they also apply to
                    ' every other outgoing connection the service opens after this point.
                    ServicePointManager.Expect100Continue = True
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                    ' The server reads these four form fields by name, so renaming a key changes
                    ' the request contract.
                    reqparm.Add("numero", numero5)
                    reqparm.Add("mensaje", text_messaje5)
                    reqparm.Add("tipo", tipo5)
                    reqparm.Add("path_file", path_image5)
                    Dim responsebyte As Byte()
                    Try
                        ' UploadValues sends the collection as a URL-encoded form body. Any
                        ' exception here (timeout, name resolution, error status) is swallowed,
                        ' and the failure only shows up later as an empty message.
                        responsebyte = client.UploadValues(whats_svr_snd5, "POST", reqparm)
                        message = (New UTF8Encoding).GetString(responsebyte)
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    ' Mostrando la respuesta
                    If message <> "" Then
                        ' InStr returns a 1-based position, so > 0 means found. The checks run in
                        ' order and the first match wins, so a reply holding both "Test Mensaje"
                        ' and "Falla Envio" counts as success.
                        If InStr(message, "Test Mensaje") > 0 Then
                            verif_whats6 = 1
                        Else
                            If InStr(message, "Mensaje Enviado") > 0 Then

                                verif_whats6 = 1
                            Else
                                ' A non-empty reply that matches none of the three markers leaves
                                ' verif_whats6 unchanged and starts no retry, but it is still
                                ' logged in Finally.
                                If InStr(message, "Falla Envio") > 0 Then


                                    ' The number is added on every failure reply, so the same
                                    ' number can appear in num_falla_numero more than once.
                                    num_falla_numero.Add(numero5)

                                    ' The message is redistributed only when falla_envio_msg5
                                    ' returns False. When it returns True, no thread is started
                                    ' and verif_whats6 keeps its previous value.
                                    If falla_envio_msg5(numero5) = False Then
                                        verif_whats6 = 1

                                        ' New String(12) allocates 13 slots (indexes 0 to 12).
                                        ' Slots 0–7 hold the verif servers, 8 the text, 9 the
                                        ' number, 10 the type and 11 the path, and slot 12 stays
                                        ' Nothing.
                                        Dim lis5 As String() = New String(12) {}

                                        lis5(0) = whats_svr_verif
                                        lis5(1) = whats_svr_verif1
                                        lis5(2) = whats_svr_verif2
                                        lis5(3) = whats_svr_verif3
                                        lis5(4) = whats_svr_verif4
                                        lis5(5) = whats_svr_verif5
                                        lis5(6) = whats_svr_verif6
                                        lis5(7) = whats_svr_verif7
                                        lis5(8) = text_messaje5
                                        lis5(9) = numero5
                                        lis5(10) = tipo5
                                        lis5(11) = path_image5

                                        ' thread_whats_dist is a shared field that each call
                                        ' overwrites. The earlier thread keeps running, but the
                                        ' field no longer refers to it.
                                        thread_whats_dist = New Thread(AddressOf distribuir_whats)
                                        thread_whats_dist.Start(lis5)
                                    End If

                                    ' Exit Sub inside a Try still runs the Finally block, so the
                                    ' history rows below are written for the failure reply as
                                    ' well.
                                    Exit Sub

                                End If
                            End If
                        End If
                    Else
                        ' An empty reply marks this channel as not verified before the retry is
                        ' queued.
                        verif_whats6 = 0
                        Dim lis6 As String() = New String(12) {}
                        lis6(0) = whats_svr_verif
                        lis6(1) = whats_svr_verif1
                        lis6(2) = whats_svr_verif2
                        lis6(3) = whats_svr_verif3
                        lis6(4) = whats_svr_verif4
                        lis6(5) = whats_svr_verif5
                        lis6(6) = whats_svr_verif6
                        lis6(7) = whats_svr_verif7
                        lis6(8) = text_messaje5
                        lis6(9) = numero5
                        lis6(10) = tipo5
                        lis6(11) = path_image5

                        ' Waits 30,000 ms on the caller's own thread before handing off, so
                        ' whoever called send_message5 is held for at least 30 seconds on each
                        ' empty reply.
                        Threading.Thread.Sleep(30000)
                        thread_whats_dist = New Thread(AddressOf distribuir_whats)
                        thread_whats_dist.Start(lis6)

                        ' This method never resets the counter on success, so it counts empty
                        ' replies since the last reset, not necessarily in a row.
                        contador_whats6 = contador_whats6 + 1

                        ' Example: the 31st empty reply takes contador_whats6 from 30 to 31, which
                        ' passes > 30. A fault report for whats_svr_snd5 is then started, and the
                        ' counter goes back to 0, so at most one report is made per 31 empty
                        ' replies.
                        If contador_whats6 > 30 Then
                            ' logeo de eventos

                            If verifica_whats_chk = True Then
                                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                                thread_regis_fault_whats.Start(whats_svr_snd5)
                            End If
                            ' The reset happens even when verifica_whats_chk is False, so turning
                            ' checking on later does not trigger a report from an old backlog of
                            ' empty replies.
                            contador_whats6 = 0

                        End If
                    End If
                Catch ex As Exception
                    ' Catches errors after the upload: classification, falla_envio_msg5, the array
                    ' build or a thread start. The upload's own errors were already swallowed
                    ' above.
                    Err.Clear()
                    eventlog_siss.WriteEntry("Error Envio Whatsapp Th Send Mesage 1" & " - " & ex.Message)

                    ' Now converted to UTC and back with ToLocalTime ends at local time. The date
                    ' is written as yyyy-MM-dd, and the time uses the current culture's short time
                    ' pattern.
                    fechaact6 = Now()
                    fechaact6 = fechaact6.ToUniversalTime
                    Dim fecha_hst As String = Format(fechaact6.ToLocalTime(), "yyyy-MM-dd")
                    fechaact6 = Now()
                    fechaact6 = fechaact6.ToUniversalTime
                    ' The row records whatever reply text had been read before the exception,
                    ' which may be empty.
                    carga_hst_db(fecha_hst, FormatDateTime(fechaact6.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message- Envio - " & numero5 & " - " & text_messaje5 & " - " & message & " - " & ex.Message)
                    If verifica_whats_chk = True Then
                        thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                        thread_regis_fault_whats.Start(whats_svr_snd5)
                    End If

                Finally
                    ' Finally runs on every exit from the inner Try, including Exit Sub and caught
                    ' exceptions. The type "test-telegram" skips only this ordinary row, not the
                    ' error row below.
                    If tipo5 <> "test-telegram" Then
                        fechaact6 = Now()
                        fechaact6 = fechaact6.ToUniversalTime
                        Dim fecha_hst As String = Format(fechaact6.ToLocalTime(), "yyyy-MM-dd")
                        fechaact6 = Now()
                        fechaact6 = fechaact6.ToUniversalTime
                        Dim result_msg As Boolean = carga_hst_db(fecha_hst, FormatDateTime(fechaact6.ToLocalTime, DateFormat.ShortTime), "Send Whatsapp Server Message - " & numero5 & " - " & text_messaje5 & "-" & message)
                        If result_msg = True Then
                        End If
                    End If

                    ' An empty reply gets its own error row. For any type other than
                    ' "test-telegram", the call then writes two rows: the ordinary one with an
                    ' empty reply, and this one.
                    If message = "" Then
                        fechaact6 = Now()
                        fechaact6 = fechaact6.ToUniversalTime
                        Dim fecha_hst As String = Format(fechaact6.ToLocalTime(), "yyyy-MM-dd")
                        fechaact6 = Now()
                        fechaact6 = fechaact6.ToUniversalTime
                        carga_hst_db(fecha_hst, FormatDateTime(fechaact6.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Server Message - " & numero5 & " - " & text_messaje5 & "- Sin Respuesta Whatsapp")

                    End If

                End Try

            End If

        Catch ex As Exception
            ' This catch receives exceptions thrown inside the Finally block, such as a
            ' carga_hst_db failure, and any error from creating the WebClient.
            Err.Clear()
            eventlog_siss.WriteEntry("Error Envio Whatsapp Th Send Mesage 2" & " - " & ex.Message)

            fechaact6 = Now()
            fechaact6 = fechaact6.ToUniversalTime
            Dim fecha_hst As String = Format(fechaact6.ToLocalTime(), "yyyy-MM-dd")
            fechaact6 = Now()
            fechaact6 = fechaact6.ToUniversalTime
            ' "Penultimo" is joined to the number with no separator, so the stored text runs the
            ' two together.
            carga_hst_db(fecha_hst, FormatDateTime(fechaact6.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message - Penultimo" & numero5 & " - " & text_messaje5 & " - " & ex.Message)
            If verifica_whats_chk = True Then
                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                thread_regis_fault_whats.Start(whats_svr_snd5)
            End If

        End Try


    End Sub

    ''' <summary>
    ''' Same flow as send_message5, but its status flag is verif_whats7, its counter is
    ''' contador_whats7 and the failure check is falla_envio_msg6. The shared fields and threads are
    ''' the same ones the other two methods use.
    ''' </summary>
    Private Sub send_message6(text_messaje6 As String, numero6 As String, whats_svr_snd6 As String, tipo6 As String, path_image6 As String, whats_svr_verif As String, whats_svr_verif1 As String, whats_svr_verif2 As String, whats_svr_verif3 As String, whats_svr_verif4 As String, whats_svr_verif5 As String, whats_svr_verif6 As String, whats_svr_verif7 As String) 'whats
        Dim message As String = ""
        Dim fechaact6 As DateTime

        Try
            ' Empty text returns at once without a request or any history row.
            If text_messaje6 <> "" Then

                Dim client As WebClient = New WebClient()
                Dim reqparm As New Specialized.NameValueCollection

                Try
                    ServicePointManager.Expect100Continue = True
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                    reqparm.Add("numero", numero6)
                    reqparm.Add("mensaje", text_messaje6)
                    reqparm.Add("tipo", tipo6)
                    reqparm.Add("path_file", path_image6)
                    Dim responsebyte As Byte()
                    Try
                        ' A failed upload is swallowed and leaves message empty, which sends
                        ' control into the 30-second retry branch.
                        responsebyte = client.UploadValues(whats_svr_snd6, "POST", reqparm)
                        message = (New UTF8Encoding).GetString(responsebyte)
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    ' Mostrando la respuesta
                    If message <> "" Then
                        ' The first marker found wins. "Test Mensaje" and "Mensaje Enviado" are
                        ' treated alike and both set verif_whats7 to 1.
                        If InStr(message, "Test Mensaje") > 0 Then
                            verif_whats7 = 1
                        Else
                            If InStr(message, "Mensaje Enviado") > 0 Then

                                verif_whats7 = 1
                            Else
                                If InStr(message, "Falla Envio") > 0 Then


                                    ' Shared list: failures from all three send methods are
                                    ' collected in the same num_falla_numero.
                                    num_falla_numero.Add(numero6)

                                    ' Redistribution happens only when falla_envio_msg6 returns
                                    ' False. When it returns True, verif_whats7 is left as it was.
                                    If falla_envio_msg6(numero6) = False Then
                                        verif_whats7 = 1

                                        ' Same 13-slot layout as in send_message5, with slot 12
                                        ' left unset, so distribuir_whats reads the text at 8 and
                                        ' the number at 9 whichever method built the array.
                                        Dim lis5 As String() = New String(12) {}

                                        lis5(0) = whats_svr_verif
                                        lis5(1) = whats_svr_verif1
                                        lis5(2) = whats_svr_verif2
                                        lis5(3) = whats_svr_verif3
                                        lis5(4) = whats_svr_verif4
                                        lis5(5) = whats_svr_verif5
                                        lis5(6) = whats_svr_verif6
                                        lis5(7) = whats_svr_verif7
                                        lis5(8) = text_messaje6
                                        lis5(9) = numero6
                                        lis5(10) = tipo6
                                        lis5(11) = path_image6

                                        thread_whats_dist = New Thread(AddressOf distribuir_whats)
                                        thread_whats_dist.Start(lis5)
                                    End If

                                    ' Leaves the method early, but the Finally block below still
                                    ' writes the history rows.
                                    Exit Sub

                                End If
                            End If
                        End If
                    Else
                        verif_whats7 = 0
                        Dim lis6 As String() = New String(12) {}
                        lis6(0) = whats_svr_verif
                        lis6(1) = whats_svr_verif1
                        lis6(2) = whats_svr_verif2
                        lis6(3) = whats_svr_verif3
                        lis6(4) = whats_svr_verif4
                        lis6(5) = whats_svr_verif5
                        lis6(6) = whats_svr_verif6
                        lis6(7) = whats_svr_verif7
                        lis6(8) = text_messaje6
                        lis6(9) = numero6
                        lis6(10) = tipo6
                        lis6(11) = path_image6

                        ' Blocks the caller for 30 seconds before starting the retry thread.
                        Threading.Thread.Sleep(30000)
                        thread_whats_dist = New Thread(AddressOf distribuir_whats)
                        thread_whats_dist.Start(lis6)

                        ' The counter is not cleared by a successful send, so empty replies add up
                        ' across calls until the threshold is crossed.
                        contador_whats7 = contador_whats7 + 1

                        ' The threshold is crossed on the 31st counted empty reply. The fault
                        ' report is started only when verifica_whats_chk is True, but the counter
                        ' resets either way.
                        If contador_whats7 > 30 Then
                            ' logeo de eventos

                            If verifica_whats_chk = True Then
                                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                                thread_regis_fault_whats.Start(whats_svr_snd6)
                            End If
                            contador_whats7 = 0

                        End If
                    End If
                Catch ex As Exception
                    ' The event log text matches send_message5's, so the log entry alone does not
                    ' show which send method failed. The history row does record the number and
                    ' the text.
                    Err.Clear()
                    eventlog_siss.WriteEntry("Error Envio Whatsapp Th Send Mesage 1" & " - " & ex.Message)

                    fechaact6 = Now()
                    fechaact6 = fechaact6.ToUniversalTime
                    Dim fecha_hst As String = Format(fechaact6.ToLocalTime(), "yyyy-MM-dd")
                    fechaact6 = Now()
                    fechaact6 = fechaact6.ToUniversalTime
                    carga_hst_db(fecha_hst, FormatDateTime(fechaact6.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message- Envio - " & numero6 & " - " & text_messaje6 & " - " & message & " - " & ex.Message)
                    If verifica_whats_chk = True Then
                        thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                        thread_regis_fault_whats.Start(whats_svr_snd6)
                    End If

                Finally
                    ' Unlike the other two methods, the result of carga_hst_db is not kept here.
                    If tipo6 <> "test-telegram" Then
                        fechaact6 = Now()
                        fechaact6 = fechaact6.ToUniversalTime
                        Dim fecha_hst As String = Format(fechaact6.ToLocalTime(), "yyyy-MM-dd")
                        fechaact6 = Now()
                        fechaact6 = fechaact6.ToUniversalTime
                        carga_hst_db(fecha_hst, FormatDateTime(fechaact6.ToLocalTime, DateFormat.ShortTime), "Send Whatsapp Server Message - " & numero6 & " - " & text_messaje6 & "-" & message)
                    End If
                    ' A missing reply adds a "Sin Respuesta Whatsapp" row after the ordinary row.
                    If message = "" Then
                        fechaact6 = Now()
                        fechaact6 = fechaact6.ToUniversalTime
                        Dim fecha_hst As String = Format(fechaact6.ToLocalTime(), "yyyy-MM-dd")
                        fechaact6 = Now()
                        fechaact6 = fechaact6.ToUniversalTime
                        carga_hst_db(fecha_hst, FormatDateTime(fechaact6.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Server Message - " & numero6 & " - " & text_messaje6 & "- Sin Respuesta Whatsapp")

                    End If

                End Try

            End If

        Catch ex As Exception
            ' Errors raised while writing history in Finally end up here, and may trigger a fault
            ' report even though the send itself got a reply.
            Err.Clear()
            eventlog_siss.WriteEntry("Error Envio Whatsapp Th Send Mesage 2" & " - " & ex.Message)

            fechaact6 = Now()
            fechaact6 = fechaact6.ToUniversalTime
            Dim fecha_hst As String = Format(fechaact6.ToLocalTime(), "yyyy-MM-dd")
            fechaact6 = Now()
            fechaact6 = fechaact6.ToUniversalTime
            carga_hst_db(fecha_hst, FormatDateTime(fechaact6.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message - Penultimo" & numero6 & " - " & text_messaje6 & " - " & ex.Message)
            If verifica_whats_chk = True Then
                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                thread_regis_fault_whats.Start(whats_svr_snd6)
            End If

        End Try


    End Sub

    ''' <summary>
    ''' Same flow as send_message5, using verif_whats8, contador_whats8 and falla_envio_msg7.
    ''' Because it shares thread_whats_dist and thread_regis_fault_whats, calls to any of the three
    ''' methods replace each other's thread references.
    ''' </summary>
    Private Sub send_message7(text_messaje7 As String, numero7 As String, whats_svr_snd7 As String, tipo7 As String, path_image7 As String, whats_svr_verif As String, whats_svr_verif1 As String, whats_svr_verif2 As String, whats_svr_verif3 As String, whats_svr_verif4 As String, whats_svr_verif5 As String, whats_svr_verif6 As String, whats_svr_verif7 As String) 'whats
        Dim message As String = ""
        Dim fechaact6 As DateTime

        Try
            ' Nothing is sent or logged for an empty message text.
            If text_messaje7 <> "" Then

                Dim client As WebClient = New WebClient()
                Dim reqparm As New Specialized.NameValueCollection

                Try
                    ServicePointManager.Expect100Continue = True
                    ' Forces TLS 1.2 for every connection in the process, not just this request.
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                    reqparm.Add("numero", numero7)
                    reqparm.Add("mensaje", text_messaje7)
                    reqparm.Add("tipo", tipo7)
                    reqparm.Add("path_file", path_image7)
                    Dim responsebyte As Byte()
                    Try
                        ' Any upload exception is discarded, and an empty message is then handled
                        ' as "no reply".
                        responsebyte = client.UploadValues(whats_svr_snd7, "POST", reqparm)
                        message = (New UTF8Encoding).GetString(responsebyte)
                    Catch ex As Exception
                        Err.Clear()
                    End Try


                    ' Mostrando la respuesta
                    If message <> "" Then
                        ' The markers are checked in order: the two success markers, then "Falla
                        ' Envio". Any other non-empty reply leaves verif_whats8 as it was.
                        If InStr(message, "Test Mensaje") > 0 Then
                            verif_whats8 = 1
                        Else
                            If InStr(message, "Mensaje Enviado") > 0 Then
                                verif_whats8 = 1
                            Else
                                If InStr(message, "Falla Envio") > 0 Then

                                    ' The failing number is appended before falla_envio_msg7 is
                                    ' consulted, so it is recorded even when no retry follows.
                                    num_falla_numero.Add(numero7)
                                    ' Only a False result from falla_envio_msg7 leads to
                                    ' verif_whats8 being set to 1 and the message being handed to
                                    ' distribuir_whats.
                                    If falla_envio_msg7(numero7) = False Then

                                        verif_whats8 = 1

                                        ' 13 slots, indexes 0 to 12. The last slot is left
                                        ' Nothing, as in the other two methods.
                                        Dim lis5 As String() = New String(12) {}

                                        lis5(0) = whats_svr_verif
                                        lis5(1) = whats_svr_verif1
                                        lis5(2) = whats_svr_verif2
                                        lis5(3) = whats_svr_verif3
                                        lis5(4) = whats_svr_verif4
                                        lis5(5) = whats_svr_verif5
                                        lis5(6) = whats_svr_verif6
                                        lis5(7) = whats_svr_verif7
                                        lis5(8) = text_messaje7
                                        lis5(9) = numero7
                                        lis5(10) = tipo7
                                        lis5(11) = path_image7

                                        thread_whats_dist = New Thread(AddressOf distribuir_whats)
                                        thread_whats_dist.Start(lis5)
                                    End If

                                    ' Exit Sub inside Try still goes through Finally, so the reply
                                    ' is logged before returning.
                                    Exit Sub

                                End If
                            End If
                        End If
                    Else
                        ' verif_whats8 is set to 0 only on an empty reply.
                        verif_whats8 = 0
                        Dim lis6 As String() = New String(12) {}
                        lis6(0) = whats_svr_verif
                        lis6(1) = whats_svr_verif1
                        lis6(2) = whats_svr_verif2
                        lis6(3) = whats_svr_verif3
                        lis6(4) = whats_svr_verif4
                        lis6(5) = whats_svr_verif5
                        lis6(6) = whats_svr_verif6
                        lis6(7) = whats_svr_verif7
                        lis6(8) = text_messaje7
                        lis6(9) = numero7
                        lis6(10) = tipo7
                        lis6(11) = path_image7

                        ' The 30-second wait runs before the retry thread starts, on the calling
                        ' thread.
                        Threading.Thread.Sleep(30000)
                        thread_whats_dist = New Thread(AddressOf distribuir_whats)
                        thread_whats_dist.Start(lis6)

                        contador_whats8 = contador_whats8 + 1

                        ' Example: after 31 empty replies, contador_whats8 reaches 31, which is
                        ' over 30, so a fault report for whats_svr_snd7 may start and the counter
                        ' returns to 0.
                        If contador_whats8 > 30 Then
                            ' logeo de eventos

                            If verifica_whats_chk = True Then
                                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                                thread_regis_fault_whats.Start(whats_svr_snd7)
                            End If
                            contador_whats8 = 0

                        End If
                    End If
                Catch ex As Exception
                    ' Covers failures after the reply is read. The history row below includes the
                    ' partial reply and the exception text.
                    Err.Clear()
                    eventlog_siss.WriteEntry("Error Envio Whatsapp Th Send Mesage 1" & " - " & ex.Message)

                    fechaact6 = Now()
                    fechaact6 = fechaact6.ToUniversalTime
                    Dim fecha_hst As String = Format(fechaact6.ToLocalTime(), "yyyy-MM-dd")
                    fechaact6 = Now()
                    fechaact6 = fechaact6.ToUniversalTime
                    carga_hst_db(fecha_hst, FormatDateTime(fechaact6.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message- Envio - " & numero7 & " - " & text_messaje7 & " - " & message & " - " & ex.Message)
                    If verifica_whats_chk = True Then
                        thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                        thread_regis_fault_whats.Start(whats_svr_snd7)
                    End If

                Finally
                    ' For types other than "test-telegram", one ordinary history row is written
                    ' per call, whatever the reply was.
                    If tipo7 <> "test-telegram" Then
                        fechaact6 = Now()
                        fechaact6 = fechaact6.ToUniversalTime
                        Dim fecha_hst As String = Format(fechaact6.ToLocalTime(), "yyyy-MM-dd")
                        fechaact6 = Now()
                        fechaact6 = fechaact6.ToUniversalTime
                        Dim result_msg As Boolean = carga_hst_db(fecha_hst, FormatDateTime(fechaact6.ToLocalTime, DateFormat.ShortTime), "Send Whatsapp Server Message - " & numero7 & " - " & text_messaje7 & "-" & message)
                        If result_msg = True Then
                        End If

                    End If

                    ' An empty reply gets an extra error row in addition to the ordinary row
                    ' above.
                    If message = "" Then
                        fechaact6 = Now()
                        fechaact6 = fechaact6.ToUniversalTime
                        Dim fecha_hst As String = Format(fechaact6.ToLocalTime(), "yyyy-MM-dd")
                        fechaact6 = Now()
                        fechaact6 = fechaact6.ToUniversalTime
                        carga_hst_db(fecha_hst, FormatDateTime(fechaact6.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Server Message - " & numero7 & " - " & text_messaje7 & "- Sin Respuesta Whatsapp")

                    End If

                End Try

            End If

        Catch ex As Exception
            Err.Clear()
            ' This event log entry has no " - " between the prefix and the exception message,
            ' unlike the matching entries in the other two methods.
            eventlog_siss.WriteEntry("Error Envio Whatsapp Th Send Mesage 2" & ex.Message)

            fechaact6 = Now()
            fechaact6 = fechaact6.ToUniversalTime
            Dim fecha_hst As String = Format(fechaact6.ToLocalTime(), "yyyy-MM-dd")
            fechaact6 = Now()
            fechaact6 = fechaact6.ToUniversalTime
            ' The number follows "Penultimo" directly, with no separator.
            carga_hst_db(fecha_hst, FormatDateTime(fechaact6.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message - Penultimo" & numero7 & " - " & text_messaje7 & " - " & ex.Message)
            If verifica_whats_chk = True Then
                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                thread_regis_fault_whats.Start(whats_svr_snd7)
            End If

        End Try


    End Sub


End Class

' Sends one message through an HTTP endpoint, reads the reply and decides whether the message must
' be handed to distribuir_whats for redistribution. The three senders share one flow. Each posts
' the text, number, type and file path as form fields, decodes the reply as UTF-8 and matches it
' against marker substrings. A "Falla Envio" reply starts redistribution at once. No reply waits
' 30 seconds, starts redistribution and may start registra_falla_Whatsapp. Each sender has its own
' verif flag and counter field. They share thread_whats_dist, thread_regis_fault_whats,
' verifica_whats_chk, the event log and carga_hst_db, which writes the history entries in each
' Finally.
Imports System.ServiceProcess
Imports ADODB
Imports System.Text
Imports System.Web.Script.Serialization
Imports System.Net.Http
Imports System.Collections.Specialized
Imports System.Threading
Imports System.Math
Imports System.Net

Partial Public Class Telegram
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Posts one message to whats_svr_snd2. The eight whats_svr_verif* values are not used for
    ''' sending; they are only passed on to distribuir_whats. An empty text sends nothing and writes
    ''' no history entry.
    ''' </summary>
    Private Sub send_message2(ByVal text_messaje2 As String, ByVal numero2 As String, ByVal whats_svr_snd2 As String, ByVal tipo2 As String, ByVal path_image2 As String, ByVal whats_svr_verif As String, ByVal whats_svr_verif1 As String, ByVal whats_svr_verif2 As String, ByVal whats_svr_verif3 As String, ByVal whats_svr_verif4 As String, ByVal whats_svr_verif5 As String, ByVal whats_svr_verif6 As String, ByVal whats_svr_verif7 As String)
        ' Declared outside the outer Try so both Catch blocks and the Finally can put whatever
        ' reply arrived into their history text. The empty string is the method's own "no reply"
        ' signal.
        Dim html As String = ""
        Try

            If (text_messaje2 <> "") Then
                ' A fresh client per call. It is disposed in the Finally below, which also runs
                ' when the Falla Envio branch leaves early.
                Dim clientwhats2 As WebClient = New WebClient()
                Dim postParamswhats2 As NameValueCollection = New NameValueCollection()

                Try
                    ' ServicePointManager settings are process-wide, so these two lines affect
                    ' every later HTTP connection made by the service, not just this request.
                    System.Net.ServicePointManager.Expect100Continue = True
                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                    ' These four field names are the whole request body that UploadValues sends as
                    ' a URL-encoded form. Renaming one changes what the endpoint receives.
                    postParamswhats2.Add("numero", numero2)
                    postParamswhats2.Add("mensaje", text_messaje2)
                    postParamswhats2.Add("tipo", tipo2)
                    postParamswhats2.Add("path_file", path_image2)
                    ' Any request failure (timeout, name resolution, HTTP error status) is
                    ' swallowed here and html stays empty. That sends the call down the no-reply
                    ' branch below instead of into the Catch.
                    Try
                        ' UploadValues blocks this thread until the full response arrives or the
                        ' request fails. The bytes are then decoded as UTF-8 whatever charset the
                        ' server declares.
                        Dim byteswhats2 As Byte() = clientwhats2.UploadValues(whats_svr_snd2, "POST", postParamswhats2)
                        html = (New UTF8Encoding()).GetString(byteswhats2)
                    Catch ex2 As Exception
                        Err.Clear()
                    End Try

                    ' Markers are searched with InStr, which is 1-based and returns 0 when the
                    ' marker is absent. So "> 0" means the marker appears anywhere in the reply
                    ' body.
                    If (html <> "") Then
                        ' Markers are tested in this order and the first match wins. A reply with
                        ' none of the three gets no redistribution and no fault, only the history
                        ' entry in Finally.
                        If (InStr(html, "Test Mensaje") > 0) Then
                            ' verif_whats3 is a class field, so it shows only the outcome of the
                            ' latest send_message2 call. A reply with none of the markers leaves
                            ' its previous value in place.
                            verif_whats3 = 1
                        ElseIf (InStr(html, "Mensaje Enviado") > 0) Then
                            verif_whats3 = 1
                        ElseIf (InStr(html, "Falla Envio") > 0) Then
                            verif_whats3 = 1
                            ' Declaring (12) gives 13 slots, 0 to 12, and slot 12 stays Nothing.
                            ' Layout: 0-7 verification endpoints, 8 text, 9 number, 10 type, 11
                            ' image path. distribuir_whats receives this array as its single
                            ' Object argument, so the positions must stay in step with it.
                            Dim arg_snd_msg_whats3(12) As String

                            arg_snd_msg_whats3(0) = whats_svr_verif
                            arg_snd_msg_whats3(1) = whats_svr_verif1
                            arg_snd_msg_whats3(2) = whats_svr_verif2
                            arg_snd_msg_whats3(3) = whats_svr_verif3
                            arg_snd_msg_whats3(4) = whats_svr_verif4
                            arg_snd_msg_whats3(5) = whats_svr_verif5
                            arg_snd_msg_whats3(6) = whats_svr_verif6
                            arg_snd_msg_whats3(7) = whats_svr_verif7
                            arg_snd_msg_whats3(8) = text_messaje2
                            arg_snd_msg_whats3(9) = numero2
                            arg_snd_msg_whats3(10) = tipo2
                            arg_snd_msg_whats3(11) = path_image2


                            ' The field is overwritten by every start from any sender. It refers
                            ' only to the latest redistribution thread, and earlier threads keep
                            ' running unaffected.
                            thread_whats_dist = New Thread(AddressOf distribuir_whats)
                            ' Thread.Start passes the array as the single Object parameter, so
                            ' distribuir_whats must take one Object and cast it back to the string
                            ' array.
                            thread_whats_dist.Start(arg_snd_msg_whats3)

                            ' Leaving from inside the Try still runs Finally, so the history entry
                            ' is written on this path too.
                            Exit Sub

                        End If
                    Else
                        ' Set before the 30 second wait, so the field already reads 0 while this
                        ' thread sleeps.
                        verif_whats3 = 0

                        ' The same 13-slot layout as in the Falla Envio branch, built from the
                        ' same arguments.
                        Dim arg_snd_msg_whats3(12) As String


                        arg_snd_msg_whats3(0) = whats_svr_verif
                        arg_snd_msg_whats3(1) = whats_svr_verif1
                        arg_snd_msg_whats3(2) = whats_svr_verif2
                        arg_snd_msg_whats3(3) = whats_svr_verif3
                        arg_snd_msg_whats3(4) = whats_svr_verif4
                        arg_snd_msg_whats3(5) = whats_svr_verif5
                        arg_snd_msg_whats3(6) = whats_svr_verif6
                        arg_snd_msg_whats3(7) = whats_svr_verif7
                        arg_snd_msg_whats3(8) = text_messaje2
                        arg_snd_msg_whats3(9) = numero2
                        arg_snd_msg_whats3(10) = tipo2
                        arg_snd_msg_whats3(11) = path_image2

                        ' This blocks the calling thread for 30 seconds on every unanswered
                        ' message before redistribution starts. Ten unanswered messages on one
                        ' thread add up to 5 minutes.
                        Thread.Sleep(30000)

                        ' Redistribution begins only after the wait. It runs on its own thread and
                        ' this method does not wait for it to finish.
                        thread_whats_dist = New Thread(AddressOf distribuir_whats)
                        thread_whats_dist.Start(arg_snd_msg_whats3)

                        ' contador_whats3 is a class field counting unanswered calls across every
                        ' send_message2 call, not per number or per endpoint.
                        contador_whats3 += 1

                        ' With the limit at 30, the 31st unanswered call registers the fault and
                        ' resets the count to 0. Because successes do not reset it, those 31 calls
                        ' need not be consecutive.
                        If contador_whats3 > 30 Then
                            If verifica_whats_chk = True Then
                                ' A fault is registered only while verifica_whats_chk is True, but
                                ' the counter is reset either way.
                                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                                ' registra_falla_Whatsapp receives the send endpoint as its single
                                ' Object argument, not the message or the number.
                                thread_regis_fault_whats.Start(whats_svr_snd2)
                            End If

                            contador_whats3 = 0
                        End If

                    End If
                Catch ex As Exception
                    ' Err.Clear only resets the Visual Basic Err object. The exception is already
                    ' handled by this Catch, so execution goes on to the logging below.
                    Err.Clear()
                    ' The "Send Mesage 1" text marks this inner handler. The outer handler writes
                    ' "Send Mesage 2", which tells where a failure was caught.
                    eventlog_siss.WriteEntry("telegram_rst_emp Send Mesage 1 - " & ex.Message)
                    ' html can be empty or hold a reply received before the failure.
                    carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message- Envio - " & numero2 & " - " & text_messaje2 & " - " & html & " - " & ex.Message)
                    ' This fault path does not use the counter. Any exception in the inner block
                    ' registers a fault at once when verifica_whats_chk is True.
                    If verifica_whats_chk = True Then
                        thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                        thread_regis_fault_whats.Start(whats_svr_snd2)
                    End If
                Finally
                    ' Runs on every path out of the inner Try, including the Exit Sub in the Falla
                    ' Envio branch and after the inner Catch.
                    clientwhats2.Dispose()
                    ' Test sends skip the normal entry only. The no-reply entry below is still
                    ' written for them.
                    If (tipo2 <> "test-telegram") Then
                        ' The date is written as yyyy-MM-dd and the time in the short time format.
                        ' Now converted to UTC and back to local gives local time. For a reply
                        ' such as "Mensaje Enviado", the entry ends with "-" followed by the full
                        ' reply body.
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Send Whatsapp Server Message - " & numero2 & " - " & text_messaje2 & "-" & html)
                    End If
                    ' With no reply, a non-test send writes two entries: the normal one with an
                    ' empty reply, then this one.
                    If html = "" Then
                        ' Example: number 555 and text "hola" with no reply gives "... - 555 -
                        ' hola- Sin Respuesta Whatsapp".
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Server Message - " & numero2 & " - " & text_messaje2 & "- Sin Respuesta Whatsapp")
                    End If
                End Try
            End If
        Catch ex As Exception
            ' Also reached when a history write inside Finally throws, since that exception leaves
            ' the inner Try.
            Err.Clear()
            ' This handler sees exceptions from outside the inner Try, such as creating the
            ' client, and from history writes in the Finally.
            eventlog_siss.WriteEntry("telegram_rst_emp Send Mesage 2 - " & ex.Message)
            ' The text is appended straight after "Penultimo" with no separator, and unlike the
            ' inner handler it leaves out the reply.
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message - Penultimo" & numero2 & " - " & text_messaje2 & " - " & ex.Message)
            If verifica_whats_chk = True Then
                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                thread_regis_fault_whats.Start(whats_svr_snd2)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as send_message2, with its own counter and verif field. Here a fault is registered
    ''' on every unanswered call.
    ''' </summary>
    Private Sub send_message3(ByVal text_messaje3 As String, ByVal numero3 As String, ByVal whats_svr_snd3 As String, ByVal tipo3 As String, ByVal path_image3 As String, ByVal whats_svr_verif As String, ByVal whats_svr_verif1 As String, ByVal whats_svr_verif2 As String, ByVal whats_svr_verif3 As String, ByVal whats_svr_verif4 As String, ByVal whats_svr_verif5 As String, ByVal whats_svr_verif6 As String, ByVal whats_svr_verif7 As String)
        ' Empty until a reply is decoded. The Finally and both handlers read it the same way as in
        ' send_message2.
        Dim html As String = ""
        Try

            ' With empty text the inner Try is never entered, so this sender writes no history
            ' entry for the call either.
            If (text_messaje3 <> "") Then
                Dim clientwhats3 As WebClient = New WebClient()
                Dim postParamswhats3 As NameValueCollection = New NameValueCollection()

                Try
                    System.Net.ServicePointManager.Expect100Continue = True
                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                    postParamswhats3.Add("numero", numero3)
                    postParamswhats3.Add("mensaje", text_messaje3)
                    postParamswhats3.Add("tipo", tipo3)
                    postParamswhats3.Add("path_file", path_image3)
                    Try
                        ' Failures of the request are swallowed here, as in send_message2, so an
                        ' unreachable endpoint sends the call down the no-reply branch.
                        Dim byteswhats3 As Byte() = clientwhats3.UploadValues(whats_svr_snd3, "POST", postParamswhats3)
                        html = (New UTF8Encoding()).GetString(byteswhats3)
                    Catch ex2 As Exception
                        Err.Clear()
                    End Try

                    If (html <> "") Then
                        If (InStr(html, "Test Mensaje") > 0) Then
                            ' verif_whats4 is kept apart from the other senders' flags, so a reply
                            ' here does not change verif_whats3 or verif_whats5.
                            verif_whats4 = 1
                        ElseIf (InStr(html, "Mensaje Enviado") > 0) Then
                            verif_whats4 = 1
                        ElseIf (InStr(html, "Falla Envio") > 0) Then
                            verif_whats4 = 1
                            Dim arg_snd_msg_whats4(12) As String

                            arg_snd_msg_whats4(0) = whats_svr_verif
                            arg_snd_msg_whats4(1) = whats_svr_verif1
                            arg_snd_msg_whats4(2) = whats_svr_verif2
                            arg_snd_msg_whats4(3) = whats_svr_verif3
                            arg_snd_msg_whats4(4) = whats_svr_verif4
                            arg_snd_msg_whats4(5) = whats_svr_verif5
                            arg_snd_msg_whats4(6) = whats_svr_verif6
                            arg_snd_msg_whats4(7) = whats_svr_verif7
                            arg_snd_msg_whats4(8) = text_messaje3
                            arg_snd_msg_whats4(9) = numero3
                            arg_snd_msg_whats4(10) = tipo3
                            arg_snd_msg_whats4(11) = path_image3

                            thread_whats_dist = New Thread(AddressOf distribuir_whats)
                            thread_whats_dist.Start(arg_snd_msg_whats4)

                            ' Leaves after starting redistribution. The Finally still writes the
                            ' normal history entry with the Falla Envio reply.
                            Exit Sub

                        End If
                    Else
                        ' Marks this sender as unanswered before the 30 second block below.
                        verif_whats4 = 0

                        Dim arg_snd_msg_whats4(12) As String


                        arg_snd_msg_whats4(0) = whats_svr_verif
                        arg_snd_msg_whats4(1) = whats_svr_verif1
                        arg_snd_msg_whats4(2) = whats_svr_verif2
                        arg_snd_msg_whats4(3) = whats_svr_verif3
                        arg_snd_msg_whats4(4) = whats_svr_verif4
                        arg_snd_msg_whats4(5) = whats_svr_verif5
                        arg_snd_msg_whats4(6) = whats_svr_verif6
                        arg_snd_msg_whats4(7) = whats_svr_verif7
                        arg_snd_msg_whats4(8) = text_messaje3
                        arg_snd_msg_whats4(9) = numero3
                        arg_snd_msg_whats4(10) = tipo3
                        arg_snd_msg_whats4(11) = path_image3

                        ' Blocks the calling thread for 30 seconds before redistribution, the same
                        ' as in send_message2.
                        Thread.Sleep(30000)

                        thread_whats_dist = New Thread(AddressOf distribuir_whats)
                        thread_whats_dist.Start(arg_snd_msg_whats4)

                        ' Incremented and reset on the same call, so between calls contador_whats4
                        ' rests at 0.
                        contador_whats4 += 1

                        ' The count is at least 1 right after the increment, so this is always
                        ' true. Each unanswered call registers a fault when verifica_whats_chk is
                        ' True and puts the count back to 0.
                        If contador_whats4 > 0 Then
                            If verifica_whats_chk = True Then
                                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                                ' The argument is this sender's endpoint, whats_svr_snd3.
                                thread_regis_fault_whats.Start(whats_svr_snd3)
                            End If

                            contador_whats4 = 0
                        End If

                    End If
                Catch ex As Exception
                    Err.Clear()
                    ' This handler writes the same event log text as send_message2, so the log
                    ' alone does not tell which sender failed.
                    eventlog_siss.WriteEntry("telegram_rst_emp Send Mesage 1 - " & ex.Message)
                    carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message- Envio - " & numero3 & " - " & text_messaje3 & " - " & html & " - " & ex.Message)
                    If verifica_whats_chk = True Then
                        thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                        thread_regis_fault_whats.Start(whats_svr_snd3)
                    End If
                Finally
                    ' A test send writes no normal entry, but the no-reply entry below is still
                    ' written when html is empty.
                    If (tipo3 <> "test-telegram") Then
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Send Whatsapp Server Message - " & numero3 & " - " & text_messaje3 & "-" & html)
                    End If
                    If html = "" Then
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Server Message - " & numero3 & " - " & text_messaje3 & "- Sin Respuesta Whatsapp")
                    End If
                End Try

            End If

        Catch ex As Exception
            Err.Clear()
            eventlog_siss.WriteEntry("telegram_rst_emp Send Mesage 2 - " & ex.Message)
            ' Same history text as send_message2's outer handler. The number is what tells the
            ' senders apart.
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message - Penultimo" & numero3 & " - " & text_messaje3 & " - " & ex.Message)
            If verifica_whats_chk = True Then
                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                thread_regis_fault_whats.Start(whats_svr_snd3)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as send_message3, with its own counter and verif field.
    ''' </summary>
    Private Sub send_message4(ByVal text_messaje4 As String, ByVal numero4 As String, ByVal whats_svr_snd4 As String, ByVal tipo4 As String, ByVal path_image4 As String, ByVal whats_svr_verif As String, ByVal whats_svr_verif1 As String, ByVal whats_svr_verif2 As String, ByVal whats_svr_verif3 As String, ByVal whats_svr_verif4 As String, ByVal whats_svr_verif5 As String, ByVal whats_svr_verif6 As String, ByVal whats_svr_verif7 As String)
        Dim html As String = ""
        Try

            If (text_messaje4 <> "") Then
                ' These local names repeat those of send_message3. They are separate locals, and
                ' the endpoint used is whats_svr_snd4.
                Dim clientwhats3 As WebClient = New WebClient()
                Dim postParamswhats3 As NameValueCollection = New NameValueCollection()

                Try
                    System.Net.ServicePointManager.Expect100Continue = True
                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                    postParamswhats3.Add("numero", numero4)
                    postParamswhats3.Add("mensaje", text_messaje4)
                    postParamswhats3.Add("tipo", tipo4)
                    postParamswhats3.Add("path_file", path_image4)
                    Try
                        Dim byteswhats3 As Byte() = clientwhats3.UploadValues(whats_svr_snd4, "POST", postParamswhats3)
                        html = (New UTF8Encoding()).GetString(byteswhats3)
                    Catch ex2 As Exception
                        Err.Clear()
                    End Try

                    ' An empty reply, whether from a failed request or an empty body, goes to the
                    ' no-reply branch below.
                    If (html <> "") Then
                        If (InStr(html, "Test Mensaje") > 0) Then
                            ' verif_whats5 belongs to this sender alone. As elsewhere, a reply
                            ' with no marker leaves it unchanged.
                            verif_whats5 = 1
                        ElseIf (InStr(html, "Mensaje Enviado") > 0) Then
                            verif_whats5 = 1
                        ElseIf (InStr(html, "Falla Envio") > 0) Then
                            verif_whats5 = 1
                            Dim arg_snd_msg_whats5(12) As String

                            arg_snd_msg_whats5(0) = whats_svr_verif
                            arg_snd_msg_whats5(1) = whats_svr_verif1
                            arg_snd_msg_whats5(2) = whats_svr_verif2
                            arg_snd_msg_whats5(3) = whats_svr_verif3
                            arg_snd_msg_whats5(4) = whats_svr_verif4
                            arg_snd_msg_whats5(5) = whats_svr_verif5
                            arg_snd_msg_whats5(6) = whats_svr_verif6
                            arg_snd_msg_whats5(7) = whats_svr_verif7
                            arg_snd_msg_whats5(8) = text_messaje4
                            arg_snd_msg_whats5(9) = numero4
                            arg_snd_msg_whats5(10) = tipo4
                            arg_snd_msg_whats5(11) = path_image4


                            thread_whats_dist = New Thread(AddressOf distribuir_whats)
                            thread_whats_dist.Start(arg_snd_msg_whats5)

                            ' The Finally still runs after this exit and writes the normal history
                            ' entry.
                            Exit Sub

                        End If
                    Else
                        ' Marks this sender as unanswered before the wait and the redistribution.
                        verif_whats5 = 0

                        Dim arg_snd_msg_whats5(12) As String


                        arg_snd_msg_whats5(0) = whats_svr_verif
                        arg_snd_msg_whats5(1) = whats_svr_verif1
                        arg_snd_msg_whats5(2) = whats_svr_verif2
                        arg_snd_msg_whats5(3) = whats_svr_verif3
                        arg_snd_msg_whats5(4) = whats_svr_verif4
                        arg_snd_msg_whats5(5) = whats_svr_verif5
                        arg_snd_msg_whats5(6) = whats_svr_verif6
                        arg_snd_msg_whats5(7) = whats_svr_verif7
                        arg_snd_msg_whats5(8) = text_messaje4
                        arg_snd_msg_whats5(9) = numero4
                        arg_snd_msg_whats5(10) = tipo4
                        arg_snd_msg_whats5(11) = path_image4

                        ' A 30 second block on the calling thread, as in the other two senders.
                        Thread.Sleep(30000)

                        thread_whats_dist = New Thread(AddressOf distribuir_whats)
                        thread_whats_dist.Start(arg_snd_msg_whats5)

                        ' Reset to 0 on the same call by the block below, so it never builds up
                        ' between calls.
                        contador_whats5 += 1

                        ' Always true after the increment, so every unanswered call registers a
                        ' fault when enabled and resets the count.
                        If contador_whats5 > 0 Then
                            If verifica_whats_chk = True Then
                                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                                ' Passes whats_svr_snd4 so the fault is recorded against this
                                ' sender's endpoint.
                                thread_regis_fault_whats.Start(whats_svr_snd4)
                            End If

                            contador_whats5 = 0
                        End If

                    End If
                Catch ex As Exception
                    Err.Clear()
                    eventlog_siss.WriteEntry("telegram_rst_emp Send Mesage 1 - " & ex.Message)
                    ' The entry includes any reply read before the exception, or nothing when
                    ' there was no reply.
                    carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message- Envio - " & numero4 & " - " & text_messaje4 & " - " & html & " - " & ex.Message)
                    If verifica_whats_chk = True Then
                        thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                        thread_regis_fault_whats.Start(whats_svr_snd4)
                    End If
                Finally
                    ' Example: a reply of "Mensaje Enviado" gives False, so only the normal entry
                    ' is written. No reply gives True, so a non-test send writes the normal entry
                    ' and then the no-reply entry.
                    Dim sin_respuesta As Boolean = (html = "")
                    If (tipo4 <> "test-telegram") Then
                        ' html is emptied when the history write returns True, so the no-reply
                        ' check below uses the state taken before it.
                        If carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Send Whatsapp Server Message - " & numero4 & " - " & text_messaje4 & "-" & html) = True Then
                            html = ""
                        End If

                    End If
                    If sin_respuesta Then
                        ' Uses the flag rather than html, so a True return from the first history
                        ' write does not alter this decision.
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Server Message - " & numero4 & " - " & text_messaje4 & "- Sin Respuesta Whatsapp")
                    End If
                End Try

            End If
        Catch ex As Exception
            Err.Clear()
            ' This event log text differs from the other two senders, which matters when filtering
            ' the log by message.
            eventlog_siss.WriteEntry("Error Envio Whatsapp Th Send Mesage 2 - " & ex.Message)
            ' The history text matches the other senders' outer handlers even though the event log
            ' text differs.
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message - Penultimo" & numero4 & " - " & text_messaje4 & " - " & ex.Message)
            If verifica_whats_chk = True Then
                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                thread_regis_fault_whats.Start(whats_svr_snd4)
            End If
        End Try
    End Sub

End Class

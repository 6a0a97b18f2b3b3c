' Posts WhatsApp messages as form fields to an HTTP server and reacts to the reply text, inside
' the ServiceBase-derived Telegram class. send_message and send_message1 follow the same flow, but
' each keeps its own flag and counter pair (verif_whats1/contador_whats1 and
' verif_whats2/contador_whats2). On a "Falla Envio" reply or no reply at all, they hand the
' message and eight whats_svr_verif values to distribuir_whats on a new thread. send_message_emp
' sends the same request but returns True only for a success marker, and it does not call
' distribuir_whats. All three reuse the shared thread_whats_dist and thread_regis_fault_whats
' fields and start registra_falla_Whatsapp only when verifica_whats_chk is True.
Imports System
Imports System.Net
Imports System.Security.Cryptography.X509Certificates
Imports System.ServiceProcess
Imports System.Timers
Imports System.Threading
Imports System.Data
Imports System.Data.OleDb
Imports System.Text
Imports System.Net.Mail
Imports System.Net.Sockets
Imports System.Web
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Security.Cryptography


Partial Public Class Telegram
    Inherits System.ServiceProcess.ServiceBase
#Region "Envio_Whats"
    ''' <summary>
    ''' Judges success by substring search (InStr) on the UTF-8 reply. "Test Mensaje" or "Mensaje
    ''' Enviado" set verif_whats1 to 1, and "Falla Envio" starts distribuir_whats before setting it
    ''' to 1. An empty reply sets it to 0. A non-empty reply with none of these markers leaves
    ''' verif_whats1 unchanged, and an empty text sends nothing.
    ''' </summary>
    Private Sub send_message(text_messaje_msg0 As String, numero_msg0 As String, whats_svr_snd_msg0 As String, tipo_msg0 As String, path_image_msg0 As String, whats_svr_verif As String, whats_svr_verif1 As String, whats_svr_verif2 As String, whats_svr_verif3 As String, whats_svr_verif4 As String, whats_svr_verif5 As String, whats_svr_verif6 As String, whats_svr_verif7 As String)
        ' Stays empty when the upload throws, which is how the later checks tell "no reply" apart
        ' from a reply.
        Dim responseBody_msg_snd0 As String = ""
        'Si el mensaje no esta vacio
        Try

            If text_messaje_msg0 <> "" Then
                Dim webClient As New WebClient
                Dim values As New Specialized.NameValueCollection
                Try

                    ' These ServicePointManager settings are process-wide, so they also apply to
                    ' every later request in the service; TLS 1.2 is forced for an HTTPS URL in
                    ' whats_svr_snd_msg0.
                    ServicePointManager.Expect100Continue = True
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                    ' UploadValues sends these four fields as an application/x-www-form-urlencoded
                    ' POST body.
                    values.Add("numero", numero_msg0)
                    values.Add("mensaje", text_messaje_msg0)
                    values.Add("tipo", tipo_msg0)
                    values.Add("path_file", path_image_msg0)
                    Dim response As Byte()
                    ' Upload errors are swallowed here, so a failed request falls through to the
                    ' empty-reply branch instead of the Catch below.
                    Try
                        response = webClient.UploadValues(whats_svr_snd_msg0, "POST", values)
                        responseBody_msg_snd0 = New UTF8Encoding().GetString(response)
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    If responseBody_msg_snd0 <> "" Then
                        If InStr(responseBody_msg_snd0, "Test Mensaje") > 0 Then
                            verif_whats1 = 1
                        ElseIf InStr(responseBody_msg_snd0, "Mensaje Enviado") > 0 Then
                            verif_whats1 = 1
                        ElseIf InStr(responseBody_msg_snd0, "Falla Envio") > 0 Then
                            ' Element order distribuir_whats receives as its thread parameter: 0-7
                            ' hold the eight whats_svr_verif values, 8 the text, 9 the number, 10
                            ' tipo, 11 the path and 12 Nothing.
                            Dim dato_array_distrib As String() = {whats_svr_verif, whats_svr_verif1, whats_svr_verif2, whats_svr_verif3, whats_svr_verif4, whats_svr_verif5, whats_svr_verif6, whats_svr_verif7, text_messaje_msg0, numero_msg0, tipo_msg0, path_image_msg0, Nothing}

                            ' thread_whats_dist is a shared field; assigning a new thread drops
                            ' the reference to any earlier one, which keeps running on its own.
                            thread_whats_dist = New Thread(AddressOf Me.distribuir_whats)
                            thread_whats_dist.Start(dato_array_distrib)
                            verif_whats1 = 1
                            ' Exit Sub inside the Try still runs the Finally block, so the reply
                            ' is still passed to carga_hst_db and the WebClient is disposed.
                            Exit Sub
                        End If
                    Else
                        verif_whats1 = 0
                        Dim dato_array_distrib As String() = {whats_svr_verif, whats_svr_verif1, whats_svr_verif2, whats_svr_verif3, whats_svr_verif4, whats_svr_verif5, whats_svr_verif6, whats_svr_verif7, text_messaje_msg0, numero_msg0, tipo_msg0, path_image_msg0, Nothing}

                        ' Blocks the calling thread for 30000 ms before redistributing, so every
                        ' empty reply delays the caller by 30 seconds.
                        System.Threading.Thread.Sleep(30000)
                        thread_whats_dist = New Thread(AddressOf Me.distribuir_whats)
                        thread_whats_dist.Start(dato_array_distrib)

                        ' This method resets the counter only once it passes 30. Example: starting
                        ' from 0, the 31st empty reply raises it to 31, starts
                        ' registra_falla_Whatsapp when verifica_whats_chk is True, and sets it
                        ' back to 0.
                        contador_whats1 += 1
                        If contador_whats1 > 30 Then
                            If verifica_whats_chk = True Then
                                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                                thread_regis_fault_whats.Start(whats_svr_snd_msg0)
                            End If
                            contador_whats1 = 0

                        End If
                    End If

                Catch ex As Exception

                    Err.Clear()
                    ' Unlike the empty-reply path, an exception here starts
                    ' registra_falla_Whatsapp at once, without the 30-reply threshold.
                    eventlog_siss.WriteEntry("telegram_rst_emp Send Mesage 1" & ex.Message)

                    ' Now is converted to UTC and back, which yields local time again; the date
                    ' goes in as yyyy-MM-dd with the short time.
                    carga_hst_db(Format(Now().ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message- Envio - " & numero_msg0 & " - " & text_messaje_msg0 & " - " & responseBody_msg_snd0 & " - " & ex.Message)

                    If verifica_whats_chk = True Then
                        thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                        thread_regis_fault_whats.Start(whats_svr_snd_msg0)
                    End If


                Finally
                    ' Captured before the carga_hst_db call below, because the body is cleared
                    ' when that call returns True. Testing the variable afterwards would report
                    ' "Sin Respuesta" for every recorded reply.
                    Dim sin_respuesta_msg0 As Boolean = (responseBody_msg_snd0 = "")
                    ' Replies for tipo "test-telegram" are not passed to carga_hst_db.
                    If tipo_msg0 <> "test-telegram" Then

                        If carga_hst_db(Format(Now().ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Send Whatsapp Server Message - " & numero_msg0 & " - " & text_messaje_msg0 & "-" & responseBody_msg_snd0) Then
                            responseBody_msg_snd0 = ""
                        End If
                    End If
                    ' Added on top of the entry above, so an empty reply for a non-test tipo
                    ' yields two carga_hst_db calls.
                    If sin_respuesta_msg0 Then
                        carga_hst_db(Format(Now().ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Server Message - " & numero_msg0 & " - " & text_messaje_msg0 & "- Sin Respuesta Whatsapp")
                    End If
                    ' Disposing in Finally releases the WebClient on every exit path, including
                    ' Exit Sub and the Catch.
                    webClient.Dispose()
                End Try
            End If
        Catch ex As Exception

            ' Catches what the inner Try does not: exceptions thrown from the inner Catch or
            ' Finally blocks, such as a failing carga_hst_db or event log write.
            Err.Clear()
            eventlog_siss.WriteEntry("telegram_rst_emp Send Mesage 2" & ex.Message)

            carga_hst_db(Format(Now().ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message - Penultimo" & numero_msg0 & " - " & text_messaje_msg0 & " - " & ex.Message)
            If verifica_whats_chk = True Then
                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                thread_regis_fault_whats.Start(whats_svr_snd_msg0)
            End If

        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the reply contains "Test Mensaje" or "Mensaje Enviado". "Falla
    ''' Envio", an empty or unrecognised reply and any exception give False. An empty text leaves
    ''' the function without a Return, so it yields the Boolean default False. No verif_whats or
    ''' contador_whats field is touched.
    ''' </summary>
    Private Function send_message_emp(text_messaje_msg_emp As String, numero_msg_emp As String, whats_svr_snd_msg_emp As String, tipo_msg_emp As String, path_image_msg_emp As String) As Boolean
        Dim responseBody_msg_snd_emp0 As String = ""

        Try
            If text_messaje_msg_emp <> "" Then
                Dim webClient As New WebClient

                Dim values As New Specialized.NameValueCollection
                Try

                    ServicePointManager.Expect100Continue = True
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                    values.Add("numero", numero_msg_emp)

                    values.Add("mensaje", text_messaje_msg_emp)
                    values.Add("tipo", tipo_msg_emp)
                    values.Add("path_file", path_image_msg_emp)

                    Dim response As Byte()
                    Try
                        response = webClient.UploadValues(whats_svr_snd_msg_emp, "POST", values)
                        responseBody_msg_snd_emp0 = New UTF8Encoding().GetString(response)
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    If responseBody_msg_snd_emp0 <> "" Then
                        ' Or evaluates both InStr calls without short-circuiting; either marker
                        ' counts as success.
                        If InStr(responseBody_msg_snd_emp0, "Test Mensaje") > 0 Or InStr(responseBody_msg_snd_emp0, "Mensaje Enviado") > 0 Then
                            If tipo_msg_emp <> "test-telegram" Then
                                ' Clearing the body after a True from carga_hst_db does not affect
                                ' the result, which is True either way.
                                If carga_hst_db(Format(Now().ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Send Whatsapp Server Message - " & numero_msg_emp & " - " & text_messaje_msg_emp & "-" & responseBody_msg_snd_emp0) Then
                                    responseBody_msg_snd_emp0 = ""
                                End If
                            End If
                            Return True
                        ElseIf InStr(responseBody_msg_snd_emp0, "Falla Envio") > 0 Then
                            ' A failure reply is passed to carga_hst_db with an error prefix; the
                            ' caller only sees False.
                            If carga_hst_db(Format(Now().ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Server Message - " & numero_msg_emp & " - " & text_messaje_msg_emp & "-" & responseBody_msg_snd_emp0) Then
                                responseBody_msg_snd_emp0 = ""
                            End If

                            Return False
                        ElseIf responseBody_msg_snd_emp0 = "" Then
                            System.Threading.Thread.Sleep(30000)
                            thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                            thread_regis_fault_whats.Start(whats_svr_snd_msg_emp)
                        End If
                    End If
                    ' Reached for an empty reply after a failed upload and for a non-empty reply
                    ' carrying no known marker.
                    Return False
                Catch ex As Exception

                    Err.Clear()
                    eventlog_siss.WriteEntry(" Error telegram_rst_emp Send Mesage 1" & ex.Message)

                    carga_hst_db(Format(Now().ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message- Envio - " & numero_msg_emp & " - " & text_messaje_msg_emp & " - " & responseBody_msg_snd_emp0 & " - " & ex.Message)

                    Return False
                Finally
                    ' Runs after any Return inside the Try or Catch, so the WebClient is disposed
                    ' before the value reaches the caller.
                    webClient.Dispose()
                End Try
            End If
        Catch ex As Exception

            Err.Clear()
            eventlog_siss.WriteEntry("telegram_rst_emp Send Mesage 2" & ex.Message)

            carga_hst_db(Format(Now().ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message - Penultimo" & numero_msg_emp & " - " & text_messaje_msg_emp & " - " & ex.Message)

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same flow as send_message, but it sets verif_whats2 and counts in contador_whats2. On "Falla
    ''' Envio" the flag is set before distribuir_whats starts. The Finally block ignores the result
    ''' of carga_hst_db and tests the reply afterwards.
    ''' </summary>
    Private Sub send_message1(text_messaje1 As String, numero1 As String, whats_svr_snd1 As String, tipo1 As String, path_image1 As String, whats_svr_verif As String, whats_svr_verif1 As String, whats_svr_verif2 As String, whats_svr_verif3 As String, whats_svr_verif4 As String, whats_svr_verif5 As String, whats_svr_verif6 As String, whats_svr_verif7 As String)
        Dim responseBody_msg_snd1 As String = ""

        'Si el mensaje no esta vacio
        Try

            If text_messaje1 <> "" Then
                Dim webClient As New WebClient
                Dim values As New Specialized.NameValueCollection
                Try
                    ServicePointManager.Expect100Continue = True
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                    values.Add("numero", numero1)
                    values.Add("mensaje", text_messaje1)
                    values.Add("tipo", tipo1)
                    values.Add("path_file", path_image1)


                    Dim response As Byte()
                    Try
                        response = webClient.UploadValues(whats_svr_snd1, "POST", values)
                        responseBody_msg_snd1 = New UTF8Encoding().GetString(response)
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    If responseBody_msg_snd1 <> "" Then
                        If InStr(responseBody_msg_snd1, "Test Mensaje") > 0 Then
                            verif_whats2 = 1
                        ElseIf InStr(responseBody_msg_snd1, "Mensaje Enviado") > 0 Then
                            verif_whats2 = 1
                        ElseIf InStr(responseBody_msg_snd1, "Falla Envio") > 0 Then
                            verif_whats2 = 1
                            ' Same 13-element layout as in send_message, which distribuir_whats
                            ' reads by position.
                            Dim dato_array_distrib As String() = {whats_svr_verif, whats_svr_verif1, whats_svr_verif2, whats_svr_verif3, whats_svr_verif4, whats_svr_verif5, whats_svr_verif6, whats_svr_verif7, text_messaje1, numero1, tipo1, path_image1, Nothing}

                            thread_whats_dist = New Thread(AddressOf Me.distribuir_whats)
                            thread_whats_dist.Start(dato_array_distrib)
                            Exit Sub
                        End If
                    Else
                        verif_whats2 = 0
                        Dim dato_array_distrib As String() = {whats_svr_verif, whats_svr_verif1, whats_svr_verif2, whats_svr_verif3, whats_svr_verif4, whats_svr_verif5, whats_svr_verif6, whats_svr_verif7, text_messaje1, numero1, tipo1, path_image1, Nothing}

                        ' Same 30-second block of the calling thread before the redistribution
                        ' thread starts.
                        System.Threading.Thread.Sleep(30000)
                        thread_whats_dist = New Thread(AddressOf Me.distribuir_whats)
                        thread_whats_dist.Start(dato_array_distrib)

                        contador_whats2 += 1
                        ' Same threshold as contador_whats1: the empty reply that takes the
                        ' counter above 30 starts registra_falla_Whatsapp and resets it to 0.
                        If contador_whats2 > 30 Then
                            If verifica_whats_chk = True Then
                                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                                thread_regis_fault_whats.Start(whats_svr_snd1)
                            End If
                            contador_whats2 = 0

                        End If
                    End If

                Catch ex As Exception

                    Err.Clear()
                    eventlog_siss.WriteEntry("telegram_rst_emp Send Mesage 1" & ex.Message)

                    carga_hst_db(Format(Now().ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message- Envio - " & numero1 & " - " & text_messaje1 & " - " & responseBody_msg_snd1 & " - " & ex.Message)

                    ' As in send_message, an exception starts fault registration immediately
                    ' instead of waiting for the counter.
                    If verifica_whats_chk = True Then
                        thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                        thread_regis_fault_whats.Start(whats_svr_snd1)
                    End If

                Finally
                    ' The return of carga_hst_db is ignored and the body is never cleared, so the
                    ' empty check below sees the real reply.
                    If tipo1 <> "test-telegram" Then

                        carga_hst_db(Format(Now().ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Send Whatsapp Server Message - " & numero1 & " - " & text_messaje1 & "-" & responseBody_msg_snd1)
                    End If
                    ' An empty reply therefore produces a second, "Sin Respuesta" entry after the
                    ' one above.
                    If responseBody_msg_snd1 = "" Then
                        carga_hst_db(Format(Now().ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Server Message - " & numero1 & " - " & text_messaje1 & "- Sin Respuesta Whatsapp")
                    End If
                    webClient.Dispose()
                End Try
            End If
        Catch ex As Exception

            ' Catches exceptions raised from the inner Catch or Finally blocks. It records them
            ' and, when verifica_whats_chk is True, starts registra_falla_Whatsapp with the send
            ' URL.
            Err.Clear()
            eventlog_siss.WriteEntry("telegram_rst_emp Send Mesage 2" & ex.Message)

            carga_hst_db(Format(Now().ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message - Penultimo" & numero1 & " - " & text_messaje1 & " - " & ex.Message)
            If verifica_whats_chk = True Then
                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                thread_regis_fault_whats.Start(whats_svr_snd1)
            End If

        End Try
    End Sub
#End Region

End Class

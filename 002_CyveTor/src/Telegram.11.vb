' Posts outgoing messages as form data to a WhatsApp gateway URL and tracks how often each
' destination number fails. The three falla_envio_msg functions count a number's entries in the
' shared list num_falla_numero and, past ten, clear them and report True. send_message_emp returns
' whether the gateway confirmed the send. send_message1 returns nothing; it sets verif_whats2
' instead, adds failed numbers to num_falla_numero, and on a failure or no reply passes a 12-value
' parameter array to distribuir_whats on a new thread. Both senders write outcomes to
' carga_hst_db, and the shared fields and thread fields persist between calls.
Imports System.Configuration.Install
Imports System.ServiceProcess
Imports System.Net
Imports System.Threading
Imports Newtonsoft.Json
Imports System.Web
Imports System.Collections.Specialized
Imports System.Text
Partial Public Class Telegram
    Inherits System.ServiceProcess.ServiceBase
    ''' <summary>
    ''' Groups num_falla_numero by value and returns True only when numero_mg5 has more than ten
    ''' entries. For example, 11 entries remove all 11 and return True, while 10 entries return
    ''' False. The OrderBy has no effect on the result. If an exception occurs, the Catch clears it
    ''' and execution falls off the end, so the function returns False.
    ''' </summary>
    Private Function falla_envio_msg5(ByVal numero_mg5 As String) As Boolean
        Try
            Dim palabraConteo = (From fruta In num_falla_numero
                                Group fruta By fruta Into Grupo = Group
                                Select Nombre = fruta,
                                Cantidad = Grupo.Count()).OrderBy(Function(e) e.Nombre)
            For Each nombre In palabraConteo
                If nombre.Nombre = numero_mg5 AndAlso nombre.Cantidad > 10 Then
                   
                    ' Purging every entry restarts that number's count at zero. Returning
                    ' immediately afterwards means the deferred query is not enumerated again
                    ' after the list has changed.
                    num_falla_numero.RemoveAll(Function(e) e = numero_mg5)
                    Return True
                    
                End If
            Next

            Return False
        Catch

            Err.Clear()

        End Try
    End Function
    ''' <summary>
    ''' Same count-and-purge rule as falla_envio_msg5: True only after more than ten recorded
    ''' failures for numero_mg6, and False on any exception.
    ''' </summary>
    Private Function falla_envio_msg6(ByVal numero_mg6 As String) As Boolean
        Try
            Dim palabraConteo = (From fruta In num_falla_numero
                                Group fruta By fruta Into Grupo = Group
                                Select Nombre = fruta,
                                Cantidad = Grupo.Count()).OrderBy(Function(e) e.Nombre)
            For Each nombre In palabraConteo

                If nombre.Nombre = numero_mg6 AndAlso nombre.Cantidad > 10 Then
                    
                    num_falla_numero.RemoveAll(Function(e) e = numero_mg6)
                    Return True
                End If
                
            Next

            Return False
        Catch

            Err.Clear()

        End Try
    End Function
    ''' <summary>
    ''' Same count-and-purge rule again, applied to numero_mg7.
    ''' </summary>
    Private Function falla_envio_msg7(ByVal numero_mg7 As String) As Boolean
        Try
            Dim palabraConteo = (From fruta In num_falla_numero
                                Group fruta By fruta Into Grupo = Group
                                Select Nombre = fruta,
                                Cantidad = Grupo.Count()).OrderBy(Function(e) e.Nombre)
            For Each nombre In palabraConteo

                If nombre.Nombre = numero_mg7 AndAlso nombre.Cantidad > 10 Then
                    
                    num_falla_numero.RemoveAll(Function(e) e = numero_mg7)
                    Return True
                End If
                
            Next

            Return False
        Catch

            Err.Clear()

        End Try
    End Function
    ''' <summary>
    ''' Returns True only when the gateway reply contains "Test Mensaje" or "Mensaje Enviado". An
    ''' empty text skips all the work and falls through to the default False.
    ''' </summary>
    Private Function send_message_emp(ByVal text_messaje_msg_emp As String, ByVal numero_msg_emp As String, ByVal whats_svr_snd_msg_emp As String, _
                                   ByVal tipo_msg_emp As String, ByVal path_image_msg_emp As String) As Boolean
        Dim Respuesta4 As String = ""
        Try
            If text_messaje_msg_emp <> "" Then
                Dim wbClient_rst = New System.Net.WebClient()
                Dim parameters_rst = New NameValueCollection()
                Try
                    ' These ServicePointManager settings are process-wide, so they apply to every
                    ' later HTTP connection in the service, not just this call.
                    System.Net.ServicePointManager.Expect100Continue = True
                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

                    ' These four form field names are the ones posted to the gateway. numero and
                    ' mensaje carry the destination and body, and tipo also controls history
                    ' logging below.
                    parameters_rst.Add("numero", numero_msg_emp)
                    parameters_rst.Add("mensaje", text_messaje_msg_emp)
                    parameters_rst.Add("tipo", tipo_msg_emp)
                    parameters_rst.Add("path_file", path_image_msg_emp)


                    ' Network and HTTP errors are swallowed here, which leaves Respuesta4 empty.
                    ' An empty reply skips every branch and returns False at the end without any
                    ' logging.
                    Try
                        Dim response As Byte() = wbClient_rst.UploadValues(whats_svr_snd_msg_emp, "POST", parameters_rst)
                        Respuesta4 = (New UTF8Encoding()).GetString(response)
                    Catch ex As Exception
                        Err.Clear()
                    End Try
                    If Respuesta4 <> "" Then

                        If InStr(Respuesta4, "Test Mensaje") > 0 Or InStr(Respuesta4, "Mensaje Enviado") > 0 Then
                            ' Messages of type "test-telegram" still count as sent, but they are
                            ' not written to the history table.
                            If tipo_msg_emp <> "test-telegram" Then
                                ' Clearing Respuesta4 after a successful log does not change the
                                ' True result.
                                If carga_hst_db(Format((Now.ToUniversalTime).ToLocalTime, "yyyy-MM-dd"), FormatDateTime((Now.ToUniversalTime).ToLocalTime, DateFormat.ShortTime), "Send Whatsapp Server Message - " & numero_msg_emp & " - " & text_messaje_msg_emp & "-" & Respuesta4) Then
                                    Respuesta4 = ""
                                End If
                            End If
                            Return True
                        Else
                            ' A "Falla Envio" reply is logged as an error and returns False. Any
                            ' other non-empty reply also returns False, but without logging.
                            If InStr(Respuesta4, "Falla Envio") > 0 Then
                                If carga_hst_db(Format((Now.ToUniversalTime).ToLocalTime, "yyyy-MM-dd"), FormatDateTime((Now.ToUniversalTime).ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Server Message - " & numero_msg_emp & " - " & text_messaje_msg_emp & "-" & Respuesta4) Then
                                    Respuesta4 = ""
                                End If
                                Return False
                            Else
                                If Respuesta4 = "" Then
                                    Thread.Sleep(30000)
                                    thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                                    thread_regis_fault_whats.Start(whats_svr_snd_msg_emp)
                                End If
                            End If
                        End If
                    End If

                    Return False
                Catch ex As Exception
                    Err.Clear()

                    ' Reached by exceptions outside the upload itself, such as failures in
                    ' parameter setup or logging. The entry includes the gateway reply when one
                    ' was received.
                    eventlog_siss.WriteEntry(" Error telegram_rst_emp Send Mesage 1" & ex.Message)

                    carga_hst_db(Format((Now.ToUniversalTime).ToLocalTime, "yyyy-MM-dd"), FormatDateTime((Now.ToUniversalTime).ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message- Envio - " & numero_msg_emp & " - " & text_messaje_msg_emp & " - " & Respuesta4 & " - " & ex.Message)
                    
                    Return False
                Finally
                    ' Runs on every exit path, including the Return statements above, so the
                    ' client is always disposed.
                    wbClient_rst.Dispose()
                End Try
            End If
        Catch ex As Exception
            ' Catches failures around client construction. It logs to both the event log and
            ' history, then reports False.
            Err.Clear()

            eventlog_siss.WriteEntry("telegram_rst_emp Send Mesage 2" & ex.Message)

            carga_hst_db(Format((Now.ToUniversalTime).ToLocalTime, "yyyy-MM-dd"), FormatDateTime((Now.ToUniversalTime).ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message - Penultimo" & numero_msg_emp & " - " & text_messaje_msg_emp & " - " & ex.Message)

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Has no return value; the outcome is stored in verif_whats2. The eight whats_svr_verif values
    ''' are passed unchanged to distribuir_whats whenever the message is redistributed.
    ''' </summary>
    Private Sub send_message1(ByVal text_messaje1 As String, ByVal numero1 As String, ByVal whats_svr_snd1 As String,
                                   ByVal tipo1 As String, ByVal path_image1 As String, ByVal whats_svr_verif As String,
                                   ByVal whats_svr_verif1 As String, ByVal whats_svr_verif2 As String, ByVal whats_svr_verif3 As String,
                                   ByVal whats_svr_verif4 As String, ByVal whats_svr_verif5 As String, ByVal whats_svr_verif6 As String, ByVal whats_svr_verif7 As String)
        Dim Respuesta2 As String = ""
        Try
            If text_messaje1 <> "" Then
                Dim wbClient_rst = New System.Net.WebClient()
                Dim parameters_rst = New NameValueCollection()
                Try
                    System.Net.ServicePointManager.Expect100Continue = True
                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

                    parameters_rst.Add("numero", numero1)
                    parameters_rst.Add("mensaje", text_messaje1)
                    parameters_rst.Add("tipo", tipo1)
                    parameters_rst.Add("path_file", path_image1)


                    Try
                        Dim response As Byte() = wbClient_rst.UploadValues(whats_svr_snd1, "POST", parameters_rst)
                        Respuesta2 = (New UTF8Encoding()).GetString(response)
                    Catch ex As Exception
                        Err.Clear()
                    End Try
                    If Respuesta2 <> "" Then

                        ' Both "Test Mensaje" and "Mensaje Enviado" set verif_whats2 to 1 and end
                        ' without starting any thread.
                        If InStr(Respuesta2, "Test Mensaje") > 0 Then
                            verif_whats2 = 1
                        Else
                            If InStr(Respuesta2, "Mensaje Enviado") > 0 Then
                                verif_whats2 = 1
                            Else
                                If InStr(Respuesta2, "Falla Envio") > 0 Then

                                    ' Every failure is recorded before falla_envio_msg1 is
                                    ' consulted, so repeated failures for the same number build up
                                    ' in the shared list.
                                    num_falla_numero.Add(numero1)


                                    ' When falla_envio_msg1 returns False, the message is handed
                                    ' to distribuir_whats and verif_whats2 becomes 1. When it
                                    ' returns True, nothing is started and verif_whats2 keeps its
                                    ' previous value.
                                    If falla_envio_msg1(numero1) = False Then
                                        verif_whats2 = 1
                                        ' A size of 12 gives 13 slots (0 to 12). Slots 0–7 hold
                                        ' the verify endpoints, 8 the text, 9 the number, 10 the
                                        ' type and 11 the file path, and slot 12 stays Nothing.
                                        Dim stThreadIParams(12) As String

                                        stThreadIParams(0) = whats_svr_verif
                                        stThreadIParams(1) = whats_svr_verif1
                                        stThreadIParams(2) = whats_svr_verif2
                                        stThreadIParams(3) = whats_svr_verif3
                                        stThreadIParams(4) = whats_svr_verif4
                                        stThreadIParams(5) = whats_svr_verif5
                                        stThreadIParams(6) = whats_svr_verif6
                                        stThreadIParams(7) = whats_svr_verif7
                                        stThreadIParams(8) = text_messaje1
                                        stThreadIParams(9) = numero1
                                        stThreadIParams(10) = tipo1
                                        stThreadIParams(11) = path_image1


                                        thread_whats_dist = New Thread(AddressOf distribuir_whats)
                                        thread_whats_dist.Start(stThreadIParams)
                                    End If
                                    ' Exit Sub still runs the Finally block, so the history entry
                                    ' and the Dispose call happen on this path too.
                                    Exit Sub
                                Else
                                    ' Any other non-empty reply marks the send as failed but
                                    ' triggers no retry and no thread.
                                    verif_whats2 = 0
                                End If
                            End If
                        End If
                    Else
                        ' An empty reply means the upload threw or returned an empty body. The
                        ' same parameter array is built and redistributed after the delay below.
                        verif_whats2 = 0


                        Dim stThreadIParams(12) As String

                        stThreadIParams(0) = whats_svr_verif
                        stThreadIParams(1) = whats_svr_verif1
                        stThreadIParams(2) = whats_svr_verif2
                        stThreadIParams(3) = whats_svr_verif3
                        stThreadIParams(4) = whats_svr_verif4
                        stThreadIParams(5) = whats_svr_verif5
                        stThreadIParams(6) = whats_svr_verif6
                        stThreadIParams(7) = whats_svr_verif7
                        stThreadIParams(8) = text_messaje1
                        stThreadIParams(9) = numero1
                        stThreadIParams(10) = tipo1
                        stThreadIParams(11) = path_image1


                        ' Blocks the calling thread for 30 seconds before starting redistribution.
                        Thread.Sleep(30000)

                        thread_whats_dist = New Thread(AddressOf distribuir_whats)
                        thread_whats_dist.Start(stThreadIParams)
                        ' contador_whats2 counts empty replies across calls. When it goes from 30
                        ' to 31, registra_falla_Whatsapp starts with the send URL, but only if
                        ' verifica_whats_chk is True. The counter resets to 0 either way.
                        contador_whats2 += 1
                        If contador_whats2 > 30 Then
                            If verifica_whats_chk = True Then
                                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                                thread_regis_fault_whats.Start(whats_svr_snd1)
                            End If
                            contador_whats2 = 0
                        End If
                        Exit Sub
                    End If
                Catch ex As Exception
                    Err.Clear()

                    ' Also records the failure in history and, when verifica_whats_chk is True,
                    ' starts registra_falla_Whatsapp for this gateway URL.
                    eventlog_siss.WriteEntry("telegram_rst_emp Send Mesage 1" & ex.Message)

                    carga_hst_db(Format((Now.ToUniversalTime).ToLocalTime, "yyyy-MM-dd"), FormatDateTime((Now.ToUniversalTime).ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message- Envio - " & numero1 & " - " & text_messaje1 & " - " & Respuesta2 & " - " & ex.Message)
                    If verifica_whats_chk = True Then
                        thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                        thread_regis_fault_whats.Start(whats_svr_snd1)
                    End If
                Finally
                    ' Runs on every exit, so each non-test call writes a "Send Whatsapp Server
                    ' Message" entry even when the send failed.
                    If tipo1 <> "test-telegram" Then
                        carga_hst_db(Format((Now.ToUniversalTime).ToLocalTime, "yyyy-MM-dd"), FormatDateTime((Now.ToUniversalTime).ToLocalTime, DateFormat.ShortTime), "Send Whatsapp Server Message - " & numero1 & " - " & text_messaje1 & "-" & Respuesta2)
                    End If

                    ' An empty reply adds a second history entry marked as having no WhatsApp
                    ' response.
                    If Respuesta2 = "" Then
                        carga_hst_db(Format((Now.ToUniversalTime).ToLocalTime, "yyyy-MM-dd"), FormatDateTime((Now.ToUniversalTime).ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Server Message - " & numero1 & " - " & text_messaje1 & "- Sin Respuesta Whatsapp")
                    End If
                    wbClient_rst.Dispose()
                End Try
            End If
        Catch ex As Exception
            ' Handles exceptions raised outside the inner Try, such as during WebClient
            ' construction. The failure is logged and the fault thread starts under the same
            ' verifica_whats_chk condition.
            Err.Clear()

            eventlog_siss.WriteEntry("telegram_rst_emp Send Mesage 2" & ex.Message)

            carga_hst_db(Format((Now.ToUniversalTime).ToLocalTime, "yyyy-MM-dd"), FormatDateTime((Now.ToUniversalTime).ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message - Penultimo" & numero1 & " - " & text_messaje1 & " - " & ex.Message)
            If verifica_whats_chk = True Then
                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                thread_regis_fault_whats.Start(whats_svr_snd1)
            End If
        End Try
    End Sub

End Class

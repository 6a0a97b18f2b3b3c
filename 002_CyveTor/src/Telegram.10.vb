' Posts a message to a WhatsApp-sending HTTP endpoint and acts on the reply text. A reply of "Test
' Mensaje" or "Mensaje Enviado" sets verif_whats1 to 1. A "Falla Envio" reply records the number
' in num_falla_numero and, unless that number now has more than 10 recorded failures, passes the
' message to distribuir_whats on a new thread. An empty reply waits 30 seconds, hands off the same
' way and counts toward registra_falla_Whatsapp. The falla_envio_msg functions share
' num_falla_numero, so a call to any of them can clear a number's failure count.
Imports System.Security.AccessControl
Imports System.Security.Permissions
Imports ADODB
Imports System.Net
Imports System.Text
Imports System.Threading
Imports System.Net.Mail
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports System.Collections.Specialized
Imports System.Security.Cryptography
Imports System.Net.Http
Imports System.Net.Http.Headers


Partial Public Class Telegram
    Inherits System.ServiceProcess.ServiceBase



    ''' <summary>
    ''' whats_svr_snd_msg0 is the URL posted to, and whats_svr_verif through whats_svr_verif7 are
    ''' only passed on to distribuir_whats. No value is returned: the outcome shows in verif_whats1,
    ''' contador_whats1, num_falla_numero and rows written by carga_hst_db.
    ''' </summary>
    Private Sub send_message(ByVal text_messaje_msg0 As String, ByVal numero_msg0 As String, ByVal whats_svr_snd_msg0 As String, ByVal tipo_msg0 As String, ByVal path_image_msg0 As String, ByVal whats_svr_verif As String, ByVal whats_svr_verif1 As String, ByVal whats_svr_verif2 As String, ByVal whats_svr_verif3 As String, ByVal whats_svr_verif4 As String, ByVal whats_svr_verif5 As String, ByVal whats_svr_verif6 As String, ByVal whats_svr_verif7 As String)
        Dim myWebResponse As String = ""

        Try
            If text_messaje_msg0 <> "" Then
                Dim client As WebClient = New WebClient
                Dim reqparm As New Specialized.NameValueCollection
                Dim responsebytes As Byte()

                Try
                    ' ServicePointManager settings are process-wide, so forcing TLS 1.2 here also
                    ' applies to every other connection the service opens afterwards.
                    System.Net.ServicePointManager.Expect100Continue = True

                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

                    ' UploadValues sends these four pairs as a form-encoded POST body, and the
                    ' receiving server must expect exactly these keys.
                    reqparm.Add("numero", numero_msg0)
                    reqparm.Add("mensaje", text_messaje_msg0)
                    reqparm.Add("tipo", tipo_msg0)
                    reqparm.Add("path_file", path_image_msg0)

                    Try
                        ' Any network or HTTP error is swallowed here, leaving myWebResponse empty
                        ' so control falls into the empty-reply branch below.
                        responsebytes = client.UploadValues(whats_svr_snd_msg0, "POST", reqparm)
                        myWebResponse = New System.Text.UTF8Encoding().GetString(responsebytes)
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    ' The markers are checked in order, and a non-empty reply matching none of
                    ' them changes no state and is only logged in Finally.
                    If myWebResponse <> "" Then
                        If InStr(myWebResponse, "Test Mensaje") > 0 Then
                            verif_whats1 = 1
                        ElseIf InStr(myWebResponse, "Mensaje Enviado") > 0 Then
                            verif_whats1 = 1
                        ElseIf InStr(myWebResponse, "Falla Envio") > 0 Then

                            ' The number is added before the check, so this failure is included in
                            ' the count falla_envio_msg0 evaluates.
                            num_falla_numero.Add(numero_msg0)
                            ' True means the number reached 11 or more recorded failures. Its
                            ' entries were just removed and the message is dropped without
                            ' redistribution or setting verif_whats1.
                            If falla_envio_msg0(numero_msg0) = True Then

                            Else
                                ' Declaring (12) gives 13 slots, 0 to 12. Slot 12 stays Nothing,
                                ' and the 0 to 11 layout must match what distribuir_whats reads
                                ' from the array.
                                Dim arguments(12) As String
                                arguments(0) = whats_svr_verif

                                arguments(1) = whats_svr_verif1

                                arguments(2) = whats_svr_verif2

                                arguments(3) = whats_svr_verif3

                                arguments(4) = whats_svr_verif4

                                arguments(5) = whats_svr_verif5

                                arguments(6) = whats_svr_verif6

                                arguments(7) = whats_svr_verif7

                                arguments(8) = text_messaje_msg0
                                arguments(9) = numero_msg0
                                arguments(10) = tipo_msg0
                                arguments(11) = path_image_msg0

                                ' thread_whats_dist is overwritten on each hand-off, and a thread
                                ' started earlier keeps running without being tracked.
                                thread_whats_dist = New Thread(AddressOf distribuir_whats)
                                thread_whats_dist.Start(arguments)
                                verif_whats1 = 1
                            End If

                            ' Exit Sub inside a Try still runs the Finally block, so the history
                            ' row and client disposal happen on this path too.
                            Exit Sub

                        End If


                    Else

                        verif_whats1 = 0

                        Dim arguments(12) As String
                        arguments(0) = whats_svr_verif

                        arguments(1) = whats_svr_verif1

                        arguments(2) = whats_svr_verif2

                        arguments(3) = whats_svr_verif3

                        arguments(4) = whats_svr_verif4

                        arguments(5) = whats_svr_verif5

                        arguments(6) = whats_svr_verif6

                        arguments(7) = whats_svr_verif7

                        arguments(8) = text_messaje_msg0
                        arguments(9) = numero_msg0
                        arguments(10) = tipo_msg0
                        arguments(11) = path_image_msg0

                        ' This blocks the calling thread for 30 seconds before redistributing the
                        ' message.
                        Thread.Sleep(30000)

                        thread_whats_dist = New Thread(AddressOf distribuir_whats)
                        thread_whats_dist.Start(arguments)
                        ' contador_whats1 persists across calls and counts empty replies. At 30
                        ' the next empty reply makes it 31, which triggers fault registration when
                        ' verifica_whats_chk is set, then resets it to 0.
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
                    ' Reached for exceptions in parameter building, reply handling or thread
                    ' start, since the upload's own errors are caught above.
                    eventlog_siss.WriteEntry("telegram_rst_emp Send Mesage 1" & -Err.Number)
                    Err.Clear()


                    ' ToUniversalTime followed by ToLocalTime yields local time again, logged as
                    ' yyyy-MM-dd plus the short time format.
                    carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message- Envio - " & numero_msg0 & " - " & text_messaje_msg0 & " - " & myWebResponse & " - " & ex.Message)


                    If verifica_whats_chk = True Then
                        thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                        thread_regis_fault_whats.Start(whats_svr_snd_msg0)
                    End If
                Finally
                    ' Runs on every path through the inner Try. Test sends are excluded from the
                    ' history log, and the carga_hst_db result is ignored.
                    If tipo_msg0 <> "test-telegram" Then
                        If carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Send Whatsapp Server Message - " & numero_msg0 & " - " & text_messaje_msg0 & "-" & myWebResponse) = True Then

                        End If
                    End If

                    ' An empty reply covers both a failed upload and a server that returned no
                    ' body, and it gets a second, error-marked history row.
                    If myWebResponse = "" Then


                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Server Message - " & numero_msg0 & " - " & text_messaje_msg0 & "- Sin Respuesta Whatsapp")
                    End If
                    client.Dispose()

                End Try


            End If
        Catch ex As Exception
            ' Catches failures outside the inner Try, such as creating the WebClient, and
            ' exceptions thrown from the inner Catch or Finally blocks.
            Err.Clear()
            eventlog_siss.WriteEntry("telegram_rst_emp Send Mesage 2" & ex.Message)

            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Send Whatsapp Message - Penultimo" & numero_msg0 & " - " & text_messaje_msg0 & " - " & ex.Message)


            If verifica_whats_chk = True Then
                thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                thread_regis_fault_whats.Start(whats_svr_snd_msg0)
            End If
        End Try


    End Sub


    ''' <summary>
    ''' Groups num_falla_numero by value and counts each number. If the given number appears more
    ''' than 10 times, all its entries are removed and True is returned. For example, 11 entries
    ''' give True and an emptied count, while 10 entries give False. If an exception occurs, the
    ''' function returns its default, False.
    ''' </summary>
    Private Function falla_envio_msg0(ByVal numero_mg0 As String) As Boolean

        Try

            ' Order By does not affect the result, because only the row matching numero_mg0
            ' matters.
            Dim vegetables0 = From fruta In num_falla_numero
                             Group By fruta Into Grupo = Group
                             Select Nombre = fruta, Cantidad = Grupo.Count()
                             Order By Nombre

            For Each row In vegetables0


                If row.Nombre = numero_mg0 Then

                    If row.Cantidad > 10 Then
                        ' Removing every entry resets the count, so the number must fail 11 more
                        ' times before this returns True again.
                        num_falla_numero.RemoveAll(Function(n) n = numero_mg0)
                        falla_envio_msg0 = True
                        Exit Function
                    End If
                End If

            Next

            ' Reached when the number is absent or has 10 or fewer entries.
            falla_envio_msg0 = False


        Catch ex As Exception
            Err.Clear()
        End Try


    End Function

    ''' <summary>
    ''' Behaves exactly like falla_envio_msg0 on the same shared list.
    ''' </summary>
    Private Function falla_envio_msg1(ByVal numero_mg1 As String) As Boolean

        Try

            Dim vegetables0 = From fruta In num_falla_numero
                             Group By fruta Into Grupo = Group
                             Select Nombre = fruta, Cantidad = Grupo.Count()
                             Order By Nombre

            For Each row In vegetables0


                If row.Nombre = numero_mg1 Then

                    If row.Cantidad > 10 Then
                        num_falla_numero.RemoveAll(Function(n) n = numero_mg1)
                        falla_envio_msg1 = True
                        Exit Function
                    End If
                End If

            Next

            falla_envio_msg1 = False


        Catch ex As Exception
            Err.Clear()
        End Try


    End Function

    ''' <summary>
    ''' Behaves exactly like falla_envio_msg0 on the same shared list.
    ''' </summary>
    Private Function falla_envio_msg2(ByVal numero_mg2 As String) As Boolean

        Try

            Dim vegetables0 = From fruta In num_falla_numero
                             Group By fruta Into Grupo = Group
                             Select Nombre = fruta, Cantidad = Grupo.Count()
                             Order By Nombre

            For Each row In vegetables0


                If row.Nombre = numero_mg2 Then

                    If row.Cantidad > 10 Then
                        num_falla_numero.RemoveAll(Function(n) n = numero_mg2)
                        falla_envio_msg2 = True
                        Exit Function
                    End If
                End If

            Next

            falla_envio_msg2 = False


        Catch ex As Exception
            Err.Clear()
        End Try


    End Function

    ''' <summary>
    ''' Behaves exactly like falla_envio_msg0 on the same shared list.
    ''' </summary>
    Private Function falla_envio_msg3(ByVal numero_mg3 As String) As Boolean

        Try

            Dim vegetables0 = From fruta In num_falla_numero
                             Group By fruta Into Grupo = Group
                             Select Nombre = fruta, Cantidad = Grupo.Count()
                             Order By Nombre

            For Each row In vegetables0


                If row.Nombre = numero_mg3 Then

                    If row.Cantidad > 10 Then
                        num_falla_numero.RemoveAll(Function(n) n = numero_mg3)
                        falla_envio_msg3 = True
                        Exit Function
                    End If
                End If

            Next

            falla_envio_msg3 = False


        Catch ex As Exception
            Err.Clear()
        End Try


    End Function

    ''' <summary>
    ''' Behaves exactly like falla_envio_msg0, so a True from any of these functions clears the
    ''' number's entries for all of them.
    ''' </summary>
    Private Function falla_envio_msg4(ByVal numero_mg4 As String) As Boolean

        Try

            Dim vegetables0 = From fruta In num_falla_numero
                            Group By fruta Into Grupo = Group
                            Select Nombre = fruta, Cantidad = Grupo.Count()
                            Order By Nombre

            For Each row In vegetables0


                If row.Nombre = numero_mg4 Then

                    If row.Cantidad > 10 Then
                        num_falla_numero.RemoveAll(Function(n) n = numero_mg4)
                        falla_envio_msg4 = True
                        Exit Function
                    End If
                End If

            Next

            falla_envio_msg4 = False


        Catch ex As Exception
            Err.Clear()
        End Try


    End Function

End Class

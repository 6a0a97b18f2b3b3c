' Sends one message through an HTTP form-post service and reacts to the text it gets back, in
' three near-identical methods that differ mainly in which status flag and empty-reply counter
' fields they update. Each one posts numero, mensaje, tipo and path_file, then checks the reply. A
' recognized reply sets its flag to 1. A "Falla Envio" reply or an empty reply passes the message
' and eight verification addresses to distribuir_whats on a new thread, and enough empty replies
' start registra_falla_Whatsapp. Attempts with non-empty text are written to history through
' carga_hst_db, and errors also go to eventlog_siss. The fields thread_whats_dist and
' thread_regis_fault_whats are shared by all three methods and overwritten on each start.
Imports System.Collections.Specialized
Imports System.Data.SqlClient
Imports System.Data.Sql
Imports System.Threading
Imports System.Security.Cryptography
Imports System.Text
Imports System.Net.Mail
Imports System.Net
Imports Microsoft.VisualBasic.FileIO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Web


Partial Public Class Telegram
    Inherits System.ServiceProcess.ServiceBase


    ''' <summary>
    ''' Takes the text, the destination number, the send URL, a type tag, a file path and eight
    ''' further addresses. The addresses are used only as data forwarded to distribuir_whats.
    ''' Results show only through verif_whats6, contador_whats6, history rows and any threads
    ''' started.
    ''' </summary>
    Private Sub send_message5(ByVal text_messaje5 As String, ByVal numero5 As String, ByVal whats_svr_snd5 As String,
                              ByVal tipo5 As String, ByVal path_image5 As String, ByVal whats_svr_verif As String, ByVal whats_svr_verif1 As String, ByVal whats_svr_verif2 As String, ByVal whats_svr_verif3 As String, ByVal whats_svr_verif4 As String,
                              ByVal whats_svr_verif5 As String, ByVal whats_svr_verif6 As String, ByVal whats_svr_verif7 As String)

        Try

            ' Empty text skips everything, including the history rows, so a blank message leaves
            ' no trace.
            If text_messaje5 <> "" Then

                '------------------------Envio message desde webservice Telegram---------------------------

                Dim wc2 As WebClient = New WebClient()
                ' UploadValues sends these four keys as a urlencoded form body; the key names are
                ' the contract with the remote service.
                Dim wcnv As NameValueCollection = New NameValueCollection()
                Dim responsebytes As Byte()
                ' Starts as "" so that a failed upload, which never assigns it, reads as no reply
                ' both in the checks and in the Finally block.
                Dim responsebody As String = ""


                Try

                    Try

                        ' ServicePointManager settings are process-wide, so they also apply to
                        ' every later HTTPS connection in the service, not just this one.
                        System.Net.ServicePointManager.Expect100Continue = True
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12


                        wcnv.Add("numero", numero5)
                        wcnv.Add("mensaje", text_messaje5)
                        wcnv.Add("tipo", tipo5)
                        wcnv.Add("path_file", path_image5)

                        Try
                            ' An unreachable host, a timeout or an HTTP error status is swallowed
                            ' here. That leaves responsebody empty, so the failure takes the
                            ' empty-reply retry path below instead of the outer Catch.
                            responsebytes = wc2.UploadValues(whats_svr_snd5, "POST", wcnv)
                            ' The reply bytes are decoded as UTF-8, whatever charset the server
                            ' declares.
                            responsebody = (New UTF8Encoding).GetString(responsebytes)
                        Catch ex3 As Exception
                            Err.Clear()
                        End Try

                        If responsebody <> "" Then

                            ' InStr is 1-based and returns 0 when the phrase is absent, so > 0
                            ' means it appears anywhere in the body. The first matching phrase
                            ' wins, so a body containing both "Test Mensaje" and "Falla Envio" is
                            ' not redistributed. A non-empty body matching none of the three
                            ' leaves verif_whats6 unchanged and starts nothing.
                            If InStr(responsebody, "Test Mensaje") > 0 Then
                                verif_whats6 = 1

                            ElseIf InStr(responsebody, "Mensaje Enviado") > 0 Then
                                verif_whats6 = 1

                            ElseIf InStr(responsebody, "Falla Envio") > 0 Then
                                ' A reported failure still sets the flag to 1 because the server
                                ' did answer; the message is then passed on for redistribution.
                                verif_whats6 = 1

                                ' Dim r_msj(12) gives 13 slots, 0 to 12. Slots 0-7 hold the
                                ' verification addresses, 8-11 the original message fields, and
                                ' slot 12 stays Nothing. distribuir_whats receives this array as
                                ' its single Object argument, so the slot order is the contract
                                ' between the two methods.
                                Dim r_msj(12) As String
                                r_msj(0) = whats_svr_verif
                                r_msj(1) = whats_svr_verif1
                                r_msj(2) = whats_svr_verif2
                                r_msj(3) = whats_svr_verif3
                                r_msj(4) = whats_svr_verif4
                                r_msj(5) = whats_svr_verif5
                                r_msj(6) = whats_svr_verif6
                                r_msj(7) = whats_svr_verif7
                                r_msj(8) = text_messaje5
                                r_msj(9) = numero5
                                r_msj(10) = tipo5
                                r_msj(11) = path_image5


                                ' Runs the redistribution on its own thread so this method does
                                ' not wait for it; the shared field then points only to the newest
                                ' such thread.
                                thread_whats_dist = New Threading.Thread(AddressOf distribuir_whats)
                                thread_whats_dist.Start(r_msj)

                                ' Exit Sub inside the Try still runs the Finally block below, so
                                ' the history row is written for the failure reply too.
                                Exit Sub
                            End If

                        Else
                            ' An empty body means either no reply or a swallowed upload error; the
                            ' flag drops to 0 before the retry.
                            verif_whats6 = 0
                            Dim r_msj(12) As String
                            r_msj(0) = whats_svr_verif
                            r_msj(1) = whats_svr_verif1
                            r_msj(2) = whats_svr_verif2
                            r_msj(3) = whats_svr_verif3
                            r_msj(4) = whats_svr_verif4
                            r_msj(5) = whats_svr_verif5
                            r_msj(6) = whats_svr_verif6
                            r_msj(7) = whats_svr_verif7
                            r_msj(8) = text_messaje5
                            r_msj(9) = numero5
                            r_msj(10) = tipo5
                            r_msj(11) = path_image5

                            ' Blocks the calling thread for 30 seconds before redistributing, so
                            ' each empty reply delays the caller by at least that long.
                            Thread.Sleep(30000)

                            thread_whats_dist = New Threading.Thread(AddressOf distribuir_whats)
                            thread_whats_dist.Start(r_msj)

                            ' Counts empty replies, and only reaching the threshold resets it
                            ' here, so non-empty replies in between do not clear it. Example: at
                            ' 30, the next empty reply makes it 31, which is > 30. The fault is
                            ' then registered when verifica_whats_chk is on, and the count returns
                            ' to 0.
                            contador_whats6 += 1
                            If contador_whats6 > 30 Then
                                If verifica_whats_chk = True Then
                                    '-- registra falla del servidor whatsapp
                                    thread_regis_fault_whats = New Threading.Thread(AddressOf registra_falla_Whatsapp)
                                    ' The send URL is the thread argument, so
                                    ' registra_falla_Whatsapp receives the server that failed.
                                    thread_regis_fault_whats.Start(whats_svr_snd5)
                                End If
                                contador_whats6 = 0
                            End If

                        End If

                    Catch ex As Exception
                        ' Reached by errors after the upload, such as from starting threads or
                        ' from Thread.Sleep. responsebody may already hold a reply here, and it is
                        ' included in the history text.
                        Err.Clear()
                        eventlog_siss.WriteEntry("Error Envio Whatsapp Th Send Mesage 1" & "-" & ex.Message)

                        ' Now.ToUniversalTime.ToLocalTime gives local time again; the date is
                        ' written as yyyy-MM-dd and the time in the system's short time format.
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime),
                                                     "Error Send Whatsapp Message- Envio - " & numero5 & " - " & text_messaje5 & " - " & responsebody & " - " & ex.Message)

                        If verifica_whats_chk = True Then
                            '-- registra falla del servidor whatsapp
                            thread_regis_fault_whats = New Threading.Thread(AddressOf registra_falla_Whatsapp)
                            thread_regis_fault_whats.Start(whats_svr_snd5)
                        End If

                    End Try

                Finally
                    ' Captured before the history write because a True return from carga_hst_db
                    ' clears responsebody; without this snapshot, a successful log would hide the
                    ' no-reply case.
                    Dim sin_respuesta As Boolean = (responsebody = "")
                    ' Messages tagged test-telegram skip the normal history row, but the no-reply
                    ' error row below is still written for them.
                    If tipo5 <> "test-telegram" Then
                        If carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime),
                                                 "Send Whatsapp Server Message - " & numero5 & " - " & text_messaje5 & "-" & responsebody) Then
                            responsebody = ""
                        End If
                    End If

                    ' Runs in addition to the row above, so a non-test send with no reply produces
                    ' two history rows.
                    If sin_respuesta Then
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime),
                                "Error Send Whatsapp Server Message - " & numero5 & " - " & text_messaje5 & "- Sin Respuesta Whatsapp")
                    End If

                End Try

            End If

        Catch ex As Exception
            ' Catches failures outside the inner handler, including any exception thrown by
            ' carga_hst_db inside the Finally block or while creating the WebClient.
            Err.Clear()
            eventlog_siss.WriteEntry("Error Envio Whatsapp Th Send Mesage 2" & "-" & ex.Message)

            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime),
                                         "Error Send Whatsapp Message - Penultimo" & numero5 & " - " & text_messaje5 & " - " & ex.Message)

            If verifica_whats_chk = True Then
                '-- registra falla del servidor whatsapp
                thread_regis_fault_whats = New Threading.Thread(AddressOf registra_falla_Whatsapp)
                thread_regis_fault_whats.Start(whats_svr_snd5)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Same flow as send_message5 but updates verif_whats7 and contador_whats7. Each method keeps
    ''' its own status and count while sharing the thread fields and verifica_whats_chk.
    ''' </summary>
    Private Sub send_message6(ByVal text_messaje6 As String, ByVal numero6 As String, ByVal whats_svr_snd6 As String,
                              ByVal tipo6 As String, ByVal path_image6 As String, ByVal whats_svr_verif As String, ByVal whats_svr_verif1 As String, ByVal whats_svr_verif2 As String, ByVal whats_svr_verif3 As String, ByVal whats_svr_verif4 As String,
                              ByVal whats_svr_verif5 As String, ByVal whats_svr_verif6 As String, ByVal whats_svr_verif7 As String)

        Try

            If text_messaje6 <> "" Then

                '------------------------Envio message desde webservice Telegram---------------------------

                Dim wc22 As WebClient = New WebClient()
                Dim wcnv2 As NameValueCollection = New NameValueCollection()
                Dim responsebytes2 As Byte()
                ' Must start empty: the Finally block reads it even when the upload threw before
                ' assigning it.
                Dim responsebody2 As String = ""


                Try

                    Try

                        System.Net.ServicePointManager.Expect100Continue = True
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

                        wcnv2.Add("numero", numero6)
                        wcnv2.Add("mensaje", text_messaje6)
                        wcnv2.Add("tipo", tipo6)
                        wcnv2.Add("path_file", path_image6)

                        Try
                            ' As in send_message5, an upload exception is swallowed and leaves
                            ' responsebody2 empty, which routes the attempt to the 30-second wait
                            ' and redistribution.
                            responsebytes2 = wc22.UploadValues(whats_svr_snd6, "POST", wcnv2)
                            responsebody2 = (New UTF8Encoding).GetString(responsebytes2)
                        Catch ex3 As Exception
                            Err.Clear()
                        End Try

                        If responsebody2 <> "" Then

                            ' The first matching phrase wins, and a non-empty body matching none
                            ' of them leaves verif_whats7 as it was.
                            If InStr(responsebody2, "Test Mensaje") > 0 Then
                                verif_whats7 = 1
                            ElseIf InStr(responsebody2, "Mensaje Enviado") > 0 Then
                                verif_whats7 = 1

                            ElseIf InStr(responsebody2, "Falla Envio") > 0 Then
                                verif_whats7 = 1
                                ' Same 13-slot layout as send_message5: addresses in 0-7; text,
                                ' number, type and path in 8-11; slot 12 unset.
                                Dim r_msj(12) As String
                                r_msj(0) = whats_svr_verif
                                r_msj(1) = whats_svr_verif1
                                r_msj(2) = whats_svr_verif2
                                r_msj(3) = whats_svr_verif3
                                r_msj(4) = whats_svr_verif4
                                r_msj(5) = whats_svr_verif5
                                r_msj(6) = whats_svr_verif6
                                r_msj(7) = whats_svr_verif7
                                r_msj(8) = text_messaje6
                                r_msj(9) = numero6
                                r_msj(10) = tipo6
                                r_msj(11) = path_image6

                                thread_whats_dist = New Threading.Thread(AddressOf distribuir_whats)
                                thread_whats_dist.Start(r_msj)

                                ' The Finally block still runs after this exit, logging the
                                ' failure reply.
                                Exit Sub

                            End If
                        Else
                            verif_whats7 = 0
                            Dim r_msj(12) As String
                            r_msj(0) = whats_svr_verif
                            r_msj(1) = whats_svr_verif1
                            r_msj(2) = whats_svr_verif2
                            r_msj(3) = whats_svr_verif3
                            r_msj(4) = whats_svr_verif4
                            r_msj(5) = whats_svr_verif5
                            r_msj(6) = whats_svr_verif6
                            r_msj(7) = whats_svr_verif7
                            r_msj(8) = text_messaje6
                            r_msj(9) = numero6
                            r_msj(10) = tipo6
                            r_msj(11) = path_image6

                            ' Sleeps on the calling thread; the redistribution thread starts only
                            ' after the wait.
                            Thread.Sleep(30000)
                            thread_whats_dist = New Threading.Thread(AddressOf distribuir_whats)
                            thread_whats_dist.Start(r_msj)

                            contador_whats7 += 1
                            ' Same threshold as send_message5: the 31st counted empty reply
                            ' registers the fault and resets contador_whats7 to 0.
                            If contador_whats7 > 30 Then
                                If verifica_whats_chk = True Then
                                    '-- registra falla del servidor whatsapp
                                    thread_regis_fault_whats = New Threading.Thread(AddressOf registra_falla_Whatsapp)
                                    thread_regis_fault_whats.Start(whats_svr_snd6)
                                End If
                                contador_whats7 = 0
                            End If

                        End If

                    Catch ex As Exception
                        Err.Clear()
                        eventlog_siss.WriteEntry("Error Envio Whatsapp Th Send Mesage 1" & "-" & ex.Message)
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime),
                    "Error Send Whatsapp Message- Envio - " & numero6 & " - " & text_messaje6 & " - " & responsebody2 & " - " & ex.Message)

                        If verifica_whats_chk = True Then
                            '-- registra falla del servidor whatsapp
                            thread_regis_fault_whats = New Threading.Thread(AddressOf registra_falla_Whatsapp)
                            thread_regis_fault_whats.Start(whats_svr_snd6)

                        End If

                    End Try

                Finally
                    ' Here the history write's return value is ignored and responsebody2 is not
                    ' cleared, so the check below reads the reply directly without a snapshot.
                    If tipo6 <> "test-telegram" Then

                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime),
                "Send Whatsapp Server Message - " & numero6 & " - " & text_messaje6 & "-" & responsebody2)

                    End If

                    ' For a non-test send with no reply, both this row and the one above are
                    ' written.
                    If responsebody2 = "" Then
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime),
                                "Error Send Whatsapp Server Message - " & numero6 & " - " & text_messaje6 & "- Sin Respuesta Whatsapp")
                    End If

                End Try

            End If

        Catch ex As Exception
            ' Outermost handler; it writes the same event text as send_message5, so the event log
            ' alone does not show which method failed.
            Err.Clear()
            eventlog_siss.WriteEntry("Error Envio Whatsapp Th Send Mesage 2" & "-" & ex.Message)
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime),
            "Error Send Whatsapp Message - Penultimo" & numero6 & " - " & text_messaje6 & " - " & ex.Message)

            If verifica_whats_chk = True Then
                '-- registra falla del servidor whatsapp
                thread_regis_fault_whats = New Threading.Thread(AddressOf registra_falla_Whatsapp)
                thread_regis_fault_whats.Start(whats_svr_snd6)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Third copy of the flow, tied to verif_whats8 and contador_whats8; its Finally block
    ''' snapshots the no-reply state the same way send_message5 does.
    ''' </summary>
    Private Sub send_message7(ByVal text_messaje7 As String, ByVal numero7 As String, ByVal whats_svr_snd7 As String,
                              ByVal tipo7 As String, ByVal path_image7 As String, ByVal whats_svr_verif As String, ByVal whats_svr_verif1 As String, ByVal whats_svr_verif2 As String, ByVal whats_svr_verif3 As String, ByVal whats_svr_verif4 As String,
                              ByVal whats_svr_verif5 As String, ByVal whats_svr_verif6 As String, ByVal whats_svr_verif7 As String)

        Try

            If text_messaje7 <> "" Then

                '------------------------Envio message desde webservice Telegram---------------------------

                Dim wc23 As WebClient = New WebClient()
                Dim wcnv23 As NameValueCollection = New NameValueCollection()
                Dim responsebytes23 As Byte()
                Dim responsebody23 As String = ""

                Try

                    Try

                        System.Net.ServicePointManager.Expect100Continue = True
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

                        wcnv23.Add("numero", numero7)
                        wcnv23.Add("mensaje", text_messaje7)
                        wcnv23.Add("tipo", tipo7)
                        wcnv23.Add("path_file", path_image7)

                        Try
                            ' A failure posting to whats_svr_snd7 is swallowed and leaves
                            ' responsebody23 empty, which leads to the delayed retry.
                            responsebytes23 = wc23.UploadValues(whats_svr_snd7, "POST", wcnv23)
                            responsebody23 = (New UTF8Encoding).GetString(responsebytes23)

                        Catch ex3 As Exception
                            Err.Clear()
                        End Try

                        If responsebody23 <> "" Then

                            ' "Test Mensaje", "Mensaje Enviado" and "Falla Envio" all set
                            ' verif_whats8 to 1, but only the last one redistributes the message.
                            If InStr(responsebody23, "Test Mensaje") > 0 Then
                                verif_whats8 = 1
                            ElseIf InStr(responsebody23, "Mensaje Enviado") > 0 Then
                                verif_whats8 = 1

                            ElseIf InStr(responsebody23, "Falla Envio") > 0 Then
                                verif_whats8 = 1
                                Dim r_msj(12) As String
                                r_msj(0) = whats_svr_verif
                                r_msj(1) = whats_svr_verif1
                                r_msj(2) = whats_svr_verif2
                                r_msj(3) = whats_svr_verif3
                                r_msj(4) = whats_svr_verif4
                                r_msj(5) = whats_svr_verif5
                                r_msj(6) = whats_svr_verif6
                                r_msj(7) = whats_svr_verif7
                                r_msj(8) = text_messaje7
                                r_msj(9) = numero7
                                r_msj(10) = tipo7
                                r_msj(11) = path_image7


                                thread_whats_dist = New Threading.Thread(AddressOf distribuir_whats)
                                thread_whats_dist.Start(r_msj)

                                ' Leaves through the Finally block, so the history row still
                                ' records the failure reply.
                                Exit Sub

                            End If
                        Else
                            verif_whats8 = 0
                            Dim r_msj(12) As String
                            r_msj(0) = whats_svr_verif
                            r_msj(1) = whats_svr_verif1
                            r_msj(2) = whats_svr_verif2
                            r_msj(3) = whats_svr_verif3
                            r_msj(4) = whats_svr_verif4
                            r_msj(5) = whats_svr_verif5
                            r_msj(6) = whats_svr_verif6
                            r_msj(7) = whats_svr_verif7
                            r_msj(8) = text_messaje7
                            r_msj(9) = numero7
                            r_msj(10) = tipo7
                            r_msj(11) = path_image7

                            ' The 30-second pause comes before the retry thread starts, holding
                            ' this caller for that time.
                            Thread.Sleep(30000)
                            thread_whats_dist = New Threading.Thread(AddressOf distribuir_whats)
                            thread_whats_dist.Start(r_msj)

                            contador_whats8 += 1
                            ' Same rule as the other two methods: a count of 31 triggers
                            ' registration when verifica_whats_chk is on and resets the count to
                            ' 0.
                            If contador_whats8 > 30 Then
                                If verifica_whats_chk = True Then
                                    '-- registra falla del servidor whatsapp
                                    thread_regis_fault_whats = New Threading.Thread(AddressOf registra_falla_Whatsapp)
                                    thread_regis_fault_whats.Start(whats_svr_snd7)
                                End If
                                contador_whats8 = 0
                            End If

                        End If


                    Catch ex As Exception
                        Err.Clear()
                        eventlog_siss.WriteEntry("Error Envio Whatsapp Th Send Mesage 1" & "-" & ex.Message)
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime),
                    "Error Send Whatsapp Message- Envio - " & numero7 & " - " & text_messaje7 & " - " & responsebody23 & " - " & ex.Message)

                        If verifica_whats_chk = True Then
                            '-- registra falla del servidor whatsapp
                            thread_regis_fault_whats = New Threading.Thread(AddressOf registra_falla_Whatsapp)
                            thread_regis_fault_whats.Start(whats_svr_snd7)

                        End If

                    End Try

                Finally
                    ' Taken before carga_hst_db may clear responsebody23, so the no-reply row
                    ' reflects the reply actually received.
                    Dim sin_respuesta As Boolean = (responsebody23 = "")
                    If tipo7 <> "test-telegram" Then

                        If carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime),
                "Send Whatsapp Server Message - " & numero7 & " - " & text_messaje7 & "-" & responsebody23) Then
                            responsebody23 = ""
                        End If
                    End If

                    If sin_respuesta Then
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime),
                                "Error Send Whatsapp Server Message - " & numero7 & " - " & text_messaje7 & "- Sin Respuesta Whatsapp")
                    End If

                End Try

            End If

        Catch ex As Exception
            Err.Clear()
            ' This event text joins the label and the exception message directly, with no dash
            ' between them as in the other two methods.
            eventlog_siss.WriteEntry("Error Envio Whatsapp Th Send Mesage 2" & ex.Message)
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime),
            "Error Send Whatsapp Message - Penultimo" & numero7 & " - " & text_messaje7 & " - " & ex.Message)

            If verifica_whats_chk = True Then
                '-- registra falla del servidor whatsapp
                thread_regis_fault_whats = New Threading.Thread(AddressOf registra_falla_Whatsapp)
                thread_regis_fault_whats.Start(whats_svr_snd7)
            End If
        End Try

    End Sub

End Class

' Runs two jobs for the service. The first is a loop that sends a test message through each filled
' whats_svr slot in turn. The second turns an event record into a text or media message and hands
' it to distribuir_whats on its own thread. inicia_verifica_whats starts the loop, and the loop
' calls it again from its own error handler, so a failed loop is replaced by a fresh thread. The
' loop shares count_whats_verif and the whats_svr fields with the rest of the class. Errors from
' both paths are written to eventlog_siss and to carga_hst_db.
Imports System.ServiceProcess
Imports System.IO.Ports
Imports System.Threading
Imports System.IO


Imports ADODB
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Imports System.IO.StreamWriter


Imports System.Net.Http

Imports System.Security.Cryptography
Imports System.Web.Script.Serialization
Imports System.IO.File
Imports System.Management
Partial Public Class Telegram
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Endless loop that runs once per second. Each tick picks the Case that matches how many
    ''' server slots are filled, sends one test through the slot chosen by count_whats_verif, and
    ''' moves that counter on. It returns only when an exception escapes, and its handler then
    ''' restarts it on a new thread.
    ''' </summary>
    Private Sub verifica_whats()
        ' Any exception thrown here, including one raised inside a send_messageN call, ends the Do
        ' loop and lands in the Catch below.
        Try
            Do
                ' Select Case True runs the first Case whose condition is True. Each condition
                ' needs the slots to be filled as an unbroken run starting at whats_svr. If
                ' whats_svr is empty, or there is a gap (whats_svr and whats_svr2 set but
                ' whats_svr1 empty), no Case matches and that tick sends nothing. And does not
                ' short-circuit, so all eight comparisons run every time.
                Select Case True

                    ' Only whats_svr is set, so every tick sends through send_message and
                    ' count_whats_verif is left as it is.
                    Case (whats_svr <> "" And whats_svr1 = "" And whats_svr2 = "" And whats_svr3 = "" And whats_svr4 = "" And whats_svr5 = "" And whats_svr6 = "" And whats_svr7 = "")
                        ' Every send_messageN call passes the same test arguments and the full
                        ' list of eight slots. Only the method and the third argument, the slot
                        ' that receives this test, change from branch to branch.
                        send_message("test-telegram", "12345678987956421", whats_svr, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)

                    Case (whats_svr <> "" And whats_svr1 <> "" And whats_svr2 = "" And whats_svr3 = "" And whats_svr4 = "" And whats_svr5 = "" And whats_svr6 = "" And whats_svr7 = "")
                        ' Round-robin: the counter picks the slot for this tick and is then
                        ' incremented, and the branch for the last filled slot sets it back to 0.
                        ' With two slots the sends alternate whats_svr, whats_svr1, whats_svr, and
                        ' so on, one per second. The If chain has no Else, so a counter value
                        ' outside the range of this Case sends nothing.
                        If count_whats_verif = 0 Then
                            send_message("test-telegram", "12345678987956421", whats_svr, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 1 Then
                            send_message1("test-telegram", "12345678987956421", whats_svr1, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif = 0
                        End If

                    ' Three slots: the counter runs 0, 1, 2 and then wraps, so each server gets
                    ' one test about every three seconds.
                    Case (whats_svr <> "" And whats_svr1 <> "" And whats_svr2 <> "" And whats_svr3 = "" And whats_svr4 = "" And whats_svr5 = "" And whats_svr6 = "" And whats_svr7 = "")
                        If count_whats_verif = 0 Then
                            send_message("test-telegram", "12345678987956421", whats_svr, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 1 Then
                            send_message1("test-telegram", "12345678987956421", whats_svr1, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 2 Then
                            send_message2("test-telegram", "12345678987956421", whats_svr2, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif = 0
                        End If

                    ' Four slots: the counter runs 0 to 3, so each server is tested once every
                    ' four ticks.
                    Case (whats_svr <> "" And whats_svr1 <> "" And whats_svr2 <> "" And whats_svr3 <> "" And whats_svr4 = "" And whats_svr5 = "" And whats_svr6 = "" And whats_svr7 = "")
                        If count_whats_verif = 0 Then
                            send_message("test-telegram", "12345678987956421", whats_svr, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 1 Then
                            send_message1("test-telegram", "12345678987956421", whats_svr1, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 2 Then
                            send_message2("test-telegram", "12345678987956421", whats_svr2, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 3 Then
                            send_message3("test-telegram", "12345678987956421", whats_svr3, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif = 0
                        End If

                    ' Five slots: the counter runs 0 to 4, and send_message4 resets it after the
                    ' fifth server.
                    Case (whats_svr <> "" And whats_svr1 <> "" And whats_svr2 <> "" And whats_svr3 <> "" And whats_svr4 <> "" And whats_svr5 = "" And whats_svr6 = "" And whats_svr7 = "")
                        If count_whats_verif = 0 Then
                            send_message("test-telegram", "12345678987956421", whats_svr, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 1 Then
                            send_message1("test-telegram", "12345678987956421", whats_svr1, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 2 Then
                            send_message2("test-telegram", "12345678987956421", whats_svr2, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 3 Then
                            send_message3("test-telegram", "12345678987956421", whats_svr3, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 4 Then
                            send_message4("test-telegram", "12345678987956421", whats_svr4, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif = 0
                        End If

                    ' Six slots: the counter runs 0 to 5, and send_message5 resets it.
                    Case (whats_svr <> "" And whats_svr1 <> "" And whats_svr2 <> "" And whats_svr3 <> "" And whats_svr4 <> "" And whats_svr5 <> "" And whats_svr6 = "" And whats_svr7 = "")
                        If count_whats_verif = 0 Then
                            send_message("test-telegram", "12345678987956421", whats_svr, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 1 Then
                            send_message1("test-telegram", "12345678987956421", whats_svr1, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 2 Then
                            send_message2("test-telegram", "12345678987956421", whats_svr2, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 3 Then
                            send_message3("test-telegram", "12345678987956421", whats_svr3, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 4 Then
                            send_message4("test-telegram", "12345678987956421", whats_svr4, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 5 Then
                            send_message5("test-telegram", "12345678987956421", whats_svr5, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif = 0
                        End If

                    ' Seven slots: the counter runs 0 to 6, and send_message6 closes the round.
                    Case (whats_svr <> "" And whats_svr1 <> "" And whats_svr2 <> "" And whats_svr3 <> "" And whats_svr4 <> "" And whats_svr5 <> "" And whats_svr6 <> "" And whats_svr7 = "")
                        If count_whats_verif = 0 Then
                            send_message("test-telegram", "12345678987956421", whats_svr, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 1 Then
                            send_message1("test-telegram", "12345678987956421", whats_svr1, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 2 Then
                            send_message2("test-telegram", "12345678987956421", whats_svr2, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 3 Then
                            send_message3("test-telegram", "12345678987956421", whats_svr3, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 4 Then
                            send_message4("test-telegram", "12345678987956421", whats_svr4, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 5 Then
                            send_message5("test-telegram", "12345678987956421", whats_svr5, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 6 Then
                            send_message6("test-telegram", "12345678987956421", whats_svr6, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif = 0
                        End If


                    ' All eight slots are filled: the counter cycles 0 to 7, so a full round takes
                    ' at least eight seconds because of the pause below.
                    Case (whats_svr <> "" And whats_svr1 <> "" And whats_svr2 <> "" And whats_svr3 <> "" And whats_svr4 <> "" And whats_svr5 <> "" And whats_svr6 <> "" And whats_svr7 <> "")
                        If count_whats_verif = 0 Then
                            send_message("test-telegram", "12345678987956421", whats_svr, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 1 Then
                            send_message1("test-telegram", "12345678987956421", whats_svr1, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 2 Then
                            send_message2("test-telegram", "12345678987956421", whats_svr2, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 3 Then
                            send_message3("test-telegram", "12345678987956421", whats_svr3, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 4 Then
                            send_message4("test-telegram", "12345678987956421", whats_svr4, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 5 Then
                            send_message5("test-telegram", "12345678987956421", whats_svr5, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 6 Then
                            send_message6("test-telegram", "12345678987956421", whats_svr6, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 7 Then
                            send_message7("test-telegram", "12345678987956421", whats_svr7, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif = 0
                        End If


                End Select
                ' This one-second pause sets the test rate. Without it the loop would send again
                ' as soon as each call returned.
                Thread.Sleep(1000)
            Loop
        Catch ex As Exception
            ' The error goes to the event log and to the history table, with the local date as
            ' yyyy-MM-dd and the time in short format.
            eventlog_siss.WriteEntry("Error Verifica Whats - " & ex.Message)
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime(), DateFormat.ShortTime), "Error Verifica Whats  - " & ex.Message)
            ' Starts a replacement loop on a new thread, and this thread then ends as it leaves
            ' the Catch. count_whats_verif is not reset, so the new loop carries on from the slot
            ' where the old one stopped.
            inicia_verifica_whats()

        End Try
    End Sub

    ''' <summary>
    ''' Creates the loop thread, starts it and stores it in thread_test_whats, replacing any earlier
    ''' reference. If creating or starting it throws, Err is cleared and one more attempt is made.
    ''' An exception from that second attempt is not caught here and goes to the caller.
    ''' </summary>
    Private Sub inicia_verifica_whats()
        Try
            thread_test_whats = New Thread(AddressOf verifica_whats)
            thread_test_whats.Start()
        Catch ex As Exception
            Err.Clear()
            thread_test_whats = New Thread(AddressOf verifica_whats)
            thread_test_whats.Start()

        End Try
    End Sub
    ''' <summary>
    ''' Builds one outgoing message from an event record and queues it for sending. mensaje_whats
    ''' must hold at least 20 elements, none of them Nothing, because each is read with ToString; a
    ''' short array or a Nothing element sends control to the Catch. It returns True once a sender
    ''' thread has started, which does not confirm delivery. It returns False when no text can be
    ''' built or an error occurs.
    ''' </summary>
    Private Function envia_msg_whatsapp_svr(ByVal mensaje_whats() As Object) As Boolean
        Try


            ' Indexes 0 to 9 and 11 hold event data, 13 holds the number, and 12 and 14 to 19 hold
            ' CustomField1 to CustomField7, which are copied unchanged into the outgoing array.
            Dim account As String = mensaje_whats(0).ToString()
            Dim account_name As String = mensaje_whats(1).ToString()

            Dim zone_partition As String = mensaje_whats(2).ToString()
            Dim zone_no As String = mensaje_whats(3).ToString()
            Dim partition_no As String = mensaje_whats(4).ToString()
            Dim partition_name As String = mensaje_whats(5).ToString()
            Dim event_type As String = mensaje_whats(6).ToString()

            Dim event_name As String = mensaje_whats(7).ToString()
            Dim event_date As String = mensaje_whats(8).ToString()
            Dim event_time As String = mensaje_whats(9).ToString()
            Dim cual_gg As String = mensaje_whats(10).ToString()

            Dim image_path As String = mensaje_whats(11).ToString()
            Dim CustomField1 As String = mensaje_whats(12).ToString()
            Dim numero As String = mensaje_whats(13).ToString()

            Dim CustomField2 As String = mensaje_whats(14).ToString()
            Dim CustomField3 As String = mensaje_whats(15).ToString()
            Dim CustomField4 As String = mensaje_whats(16).ToString()
            Dim CustomField5 As String = mensaje_whats(17).ToString()
            Dim CustomField6 As String = mensaje_whats(18).ToString()
            Dim CustomField7 As String = mensaje_whats(19).ToString()

            ' mensaje_diferente gets the camera path second and the event link (slot 9) last. A
            ' non-empty result is used as the message text.
            Dim mensaje_whats1 As String = mensaje_diferente(event_date, image_path, account, event_type, event_name, account_name, zone_partition, zone_no, partition_no, partition_name, _
                                                        event_time)

            ' Dim envio_whats(12) makes 13 elements, 0 to 12. The layout is: 0 CustomField1, 1
            ' numero, 2 to 7 CustomField2 to CustomField7, 8 the text, 9 event_date, 10 the send
            ' mode and 11 the file path; element 12 stays Nothing. Both places that build this
            ' array must keep the same order.
            If mensaje_whats1 <> "" Then
                Dim envio_whats(12) As String
                envio_whats(0) = CustomField1
                envio_whats(1) = numero
                envio_whats(2) = CustomField2
                envio_whats(3) = CustomField3
                envio_whats(4) = CustomField4
                envio_whats(5) = CustomField5
                envio_whats(6) = CustomField6

                envio_whats(7) = CustomField7

                envio_whats(8) = mensaje_whats1
                envio_whats(9) = event_date

                ' The path is the system drive, the fixed folder and image_path joined as is. For
                ' example "C:" & "/sitios/tellatra" & "/img/a.jpg" gives
                ' "C:/sitios/tellatra/img/a.jpg", so image_path needs its own leading separator.
                If System.IO.File.Exists(Environ("systemdrive") & "/sitios/tellatra" & image_path) = True Then
                    ' If the image exists on disk, the mode is send-media and the full path is
                    ' passed. Otherwise the mode is msg-text with an empty path, so the text is
                    ' still sent. An empty image_path names the folder itself, for which
                    ' File.Exists returns False.
                    envio_whats(10) = "send-media"
                    envio_whats(11) = Environ("systemdrive") & "/sitios/tellatra" & image_path

                Else
                    envio_whats(10) = "msg-text"
                    envio_whats(11) = ""

                End If

                ' distribuir_whats gets the array on its own thread, so the caller does not wait
                ' for the send. thread_whats_dist is overwritten on each call and holds only the
                ' newest sender.
                thread_whats_dist = New Thread(AddressOf distribuir_whats)
                thread_whats_dist.Start(envio_whats)
                envia_msg_whatsapp_svr = True

            Else
                Dim account2 As String
                Dim date2 As String
                Dim time2 As String
                Dim account_name2 As String
                Dim partition_name2 As String
                Dim partition_no2 As String
                Dim event_type2 As String
                Dim descripcion2 As String
                Dim event_name2 As String

                ' Fallback used when mensaje_diferente returns an empty string. English labels are
                ' used only when idioma is exactly "English"; any other value gives the Spanish
                ' labels.
                If idioma = "English" Then
                    event_name2 = "Event "
                    account2 = " Account "
                    date2 = " Date "
                    time2 = " Time "
                    account_name2 = " Account Name "
                    partition_name2 = " Partition "
                    partition_no2 = "Partition No "
                    event_type2 = " Event TyPe  "
                    descripcion2 = " Description "
                Else
                    event_name2 = "evento "
                    account2 = " cuenta "
                    date2 = " Fecha "
                    time2 = " Hora "
                    account_name2 = " Nombre de cuenta "
                    partition_name2 = " Partición "
                    partition_no2 = " No de Partición "
                    event_type2 = " tipo de evento  "
                    descripcion2 = "Descripción  "

                End If


                ' Without an event_date nothing is built or sent, and the function returns its
                ' default False.
                If event_date <> "" Then
                    ' The two layouts differ only in separators. With an image path the parts are
                    ' joined by spaces and zone_no is lowercased; without one they are joined by
                    ' "; " and zone_no keeps its case. Labels and fields are joined in the fixed
                    ' order written, so date2 is followed by event_type and time2 by event_name.
                    ' Changing either the labels or the fields means checking that pairing again.
                    If image_path <> "" Then
                        Dim imagen_url As String = "http" & "//" & server_url & image_path
                        mensaje_whats1 = empresa & " Clase: " &
                        event_name2 & account.ToLower() & " " & date2 & event_type & time2 & event_name & " " & account2 & account_name & account_name2 & zone_partition.ToLower() & " " & partition_no2 & zone_no.ToLower() & partition_name2 & partition_no.ToLower() & " " & event_type2 & account.ToLower() & " " & descripcion2 & partition_name.ToLower() & " - " & event_time
                    Else
                        mensaje_whats1 = empresa & " Clase: " &
                        event_name2 & account.ToLower() & "; " & date2 & event_type & time2 & event_name & "; " & account2 & account_name & account_name2 & zone_partition.ToLower() & "; " & partition_no2 & zone_no & partition_name2 & partition_no.ToLower() & "; " & event_type2 & account.ToLower() & "; " & descripcion2 & partition_name.ToLower() & " - " & event_time

                    End If

                    ' Same 13-element layout as the first branch, with the fallback text in
                    ' element 8.
                    Dim envio_whats(12) As String
                    envio_whats(0) = CustomField1
                    envio_whats(1) = numero
                    envio_whats(2) = CustomField2
                    envio_whats(3) = CustomField3
                    envio_whats(4) = CustomField4
                    envio_whats(5) = CustomField5
                    envio_whats(6) = CustomField6
                    envio_whats(7) = CustomField7
                    envio_whats(8) = mensaje_whats1
                    envio_whats(9) = event_date
                    ' As in the first branch, whether the file exists on disk sets the mode,
                    ' regardless of which message layout was chosen above.
                    If System.IO.File.Exists(Environ("systemdrive") & "/sitios/tellatra" & image_path) = True Then
                        envio_whats(10) = "send-media"
                        envio_whats(11) = Environ("systemdrive") & "/sitios/tellatra" & image_path
                    Else
                        envio_whats(10) = "msg-text"
                        envio_whats(11) = ""
                    End If
                    ' Queues the fallback message on a new sender thread, just as the first branch
                    ' does, and reports True.
                    thread_whats_dist = New Thread(AddressOf distribuir_whats)
                    thread_whats_dist.Start(envio_whats)
                    envia_msg_whatsapp_svr = True
                End If

            End If

        Catch ex As Exception
            ' Send errors are logged under their own prefix in both the event log and the history
            ' table, so they can be told apart from loop errors.
            eventlog_siss.WriteEntry("Error Envio Whatsapp Th - " & ex.Message)
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime(), DateFormat.ShortTime), "Error de envio de mensaje_whats - Total - " & ex.Message)

            ' Err.Clear resets the legacy Err object. The function then returns False, because the
            ' result is set to True only as the last step of a successful path.
            Err.Clear()
        End Try
    End Function


End Class

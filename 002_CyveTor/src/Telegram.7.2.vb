' Runs two outbound paths for this Telegram service. A background loop wakes once a second and
' sends a fixed test message to one configured server. A shared counter advances on each pass, so
' successive passes rotate through whichever of the eight whats_svr fields are filled in.
' envia_msg_whatsapp_svr turns a twenty-field event record into a localized report text and
' decides whether a matching file goes out as media or the report as plain text. It then hands a
' thirteen-slot array to distribuir_whats on a new thread. Failures in either path go to the event
' log and to carga_hst_db rather than being raised.
Imports System.ServiceProcess
Imports System.IO 'libreria para archivos
Imports ADODB ' libreria de base de datos
Imports System.Threading
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json


Partial Public Class Telegram
    Inherits System.ServiceProcess.ServiceBase





    ''' <summary>
    ''' Test loop run on thread_test_whats. Each pass picks one server from the filled whats_svr
    ''' fields and calls the numbered sender that pairs with it. It then sleeps one second. The loop
    ''' only ends through an exception, which the Catch turns into a restart on a new thread.
    ''' </summary>
    Private Sub verifica_whats()
        Try
            ' While (1) is always true, so this thread never leaves the loop normally.
            While (1)
                ' Select Case True runs the first Case whose condition is true. The conditions
                ' only recognize servers filled from whats_svr upward with no gaps. For example,
                ' if whats_svr is empty but whats_svr1 is set, no Case matches, and that pass
                ' sends nothing and only sleeps.
                Select Case True

                    'UN SOLO SERVIDOR EN EL SERVICIO
                    Case whats_svr <> "" And whats_svr1 = "" And whats_svr2 = "" And whats_svr3 = "" And whats_svr4 = "" And whats_svr5 = "" And whats_svr6 = "" And whats_svr7 = ""
                        ' With a single server the counter is neither read nor changed, so every
                        ' pass tests whats_svr.
                        send_message("test-telegram", "12345678987956421", whats_svr, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)

                    'DOS SERVIDORES EN EL SERVICIO
                    Case whats_svr <> "" And whats_svr1 <> "" And whats_svr2 = "" And whats_svr3 = "" And whats_svr4 = "" And whats_svr5 = "" And whats_svr6 = "" And whats_svr7 = ""
                        ' count_whats_verif is a class field, not a local, so its value carries
                        ' from one pass to the next and survives a restart of the loop. With two
                        ' servers it goes 0, 1, 0, 1, and each server is tested every second pass.
                        If count_whats_verif = 0 Then
                            send_message("test-telegram", "12345678987956421", whats_svr, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif += 1
                        ElseIf count_whats_verif = 1 Then
                            ' Each numbered sender gets its own server as the third argument and
                            ' the full list of eight fields after that. send_message1 is given
                            ' whats_svr1 here.
                            send_message1("test-telegram", "12345678987956421", whats_svr1, "test-telegram", "", whats_svr, whats_svr1, whats_svr2, whats_svr3, whats_svr4, whats_svr5, whats_svr6, whats_svr7)
                            count_whats_verif = 0
                        End If

                    ' tres servidores en el servicio
                    Case whats_svr <> "" And whats_svr1 <> "" And whats_svr2 <> "" And whats_svr3 = "" And whats_svr4 = "" And whats_svr5 = "" And whats_svr6 = "" And whats_svr7 = ""
                        ' With three servers the counter cycles 0, 1, 2 and resets to 0 after
                        ' send_message2, so each server is tested every three seconds.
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

                    ' cuatro servidores en el servicio
                    Case whats_svr <> "" And whats_svr1 <> "" And whats_svr2 <> "" And whats_svr3 <> "" And whats_svr4 = "" And whats_svr5 = "" And whats_svr6 = "" And whats_svr7 = ""
                        ' With four servers the cycle is 0 to 3, and the reset comes after
                        ' send_message3 tests whats_svr3.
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

                    ' cinco servidores en el servicio
                    Case whats_svr <> "" And whats_svr1 <> "" And whats_svr2 <> "" And whats_svr3 <> "" And whats_svr4 <> "" And whats_svr5 = "" And whats_svr6 = "" And whats_svr7 = ""
                        ' With five servers the cycle is 0 to 4, and the reset comes after
                        ' send_message4.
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


                    ' seis servidores en el servicio
                    Case whats_svr <> "" And whats_svr1 <> "" And whats_svr2 <> "" And whats_svr3 <> "" And whats_svr4 <> "" And whats_svr5 <> "" And whats_svr6 = "" And whats_svr7 = ""
                        ' With six servers the cycle is 0 to 5. Each step increments the counter,
                        ' and only the branch for 5 sets it back to 0.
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

                    ' SIETE servidores en el servicio
                    Case whats_svr <> "" And whats_svr1 <> "" And whats_svr2 <> "" And whats_svr3 <> "" And whats_svr4 <> "" And whats_svr5 <> "" And whats_svr6 <> "" And whats_svr7 = ""
                        ' Here whats_svr through whats_svr6 are filled and only whats_svr7 is
                        ' empty, which is seven servers. The counter cycles 0 to 6.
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

                    ' ocho servidores en el servicio
                    Case whats_svr <> "" And whats_svr1 <> "" And whats_svr2 <> "" And whats_svr3 <> "" And whats_svr4 <> "" And whats_svr5 <> "" And whats_svr6 <> "" And whats_svr7 <> ""
                        ' All eight fields are filled, so the counter cycles 0 to 7, and
                        ' send_message7 testing whats_svr7 closes the cycle.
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
                ' The one-second pause sets the pace. One server is tested per pass, so with N
                ' servers filled each one sees a test message roughly every N seconds.
                System.Threading.Thread.Sleep(1000)
            End While
        Catch ex As Exception
            ' Any exception thrown by a sender ends the loop here. The message text goes to the
            ' service's event log.
            eventlog_siss.WriteEntry("Error Verifica Whats - " & ex.Message)

            ' Now.ToUniversalTime.ToLocalTime gives local time again. The history row gets the
            ' date as yyyy-MM-dd and the time in the short time format.
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Verifica Whats  - " & ex.Message)

            ' Starts a fresh thread running verifica_whats. This thread then returns and ends, so
            ' only the new thread keeps looping. The counter field keeps its value, and the
            ' rotation continues where it stopped.
            inicia_verifica_whats()
        End Try
    End Sub


    ''' <summary>
    ''' Starts the test loop on a new thread and stores it in thread_test_whats. verifica_whats also
    ''' calls it to restart itself after an error.
    ''' </summary>
    Private Sub inicia_verifica_whats()
        Try

            ' Overwrites the field, so it refers only to the most recently started loop thread.
            thread_test_whats = New Thread(AddressOf verifica_whats)
            thread_test_whats.Start()
        Catch ex As Exception
            ' If creating or starting the thread throws, the attempt is repeated once. An
            ' exception on the second attempt is not caught here and goes to the caller.
            Err.Clear()

            thread_test_whats = New Thread(AddressOf verifica_whats)
            thread_test_whats.Start()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a report from one event record and hands it off for delivery. mensaje_whats must have
    ''' at least twenty elements, and every element from 0 to 19 must be non-Nothing. Returns True
    ''' once a distribution thread has started. Returns False when nro_recep_w is empty or when
    ''' anything throws.
    ''' </summary>
    Private Function envia_msg_whatsapp_svr(ByVal mensaje_whats() As Object) As Boolean
        Try

            Dim nro_event_w As String
            Dim nro_cuenta_w As String
            Dim nom_cuenta_w As String
            Dim nro_particion_w As String
            Dim nro_zona_w As String
            Dim genero As String
            Dim fecha_rcv_w As String
            Dim hora_rcv_w As String
            Dim nro_recep_w As String
            Dim nro_linea_w As String
            Dim identificador_w As String
            Dim protocolo_w As String
            Dim Cod_evento_w As String
            Dim prioridad_w As String
            Dim texto_ingreso_w As String
            Dim nombre_caja_w As String
            Dim grupo_w As String
            ' agregado
            Dim clave_w As String
            Dim zona_imagen_w As String
            Dim wave_w As String

            ' Each element is converted with ToString. A Nothing element raises a
            ' NullReferenceException and an array shorter than twenty raises an index error. The
            ' Catch block handles both, and the function returns False.
            nro_event_w = mensaje_whats(0).ToString
            nro_cuenta_w = mensaje_whats(1).ToString
            nom_cuenta_w = mensaje_whats(2).ToString
            nro_particion_w = mensaje_whats(3).ToString
            nro_zona_w = mensaje_whats(4).ToString
            genero = mensaje_whats(5).ToString
            fecha_rcv_w = mensaje_whats(6).ToString
            hora_rcv_w = mensaje_whats(7).ToString
            nro_recep_w = mensaje_whats(8).ToString
            nro_linea_w = mensaje_whats(9).ToString
            identificador_w = mensaje_whats(10).ToString
            protocolo_w = mensaje_whats(11).ToString
            Cod_evento_w = mensaje_whats(12).ToString
            prioridad_w = mensaje_whats(13).ToString
            texto_ingreso_w = mensaje_whats(14).ToString
            nombre_caja_w = mensaje_whats(15).ToString
            grupo_w = mensaje_whats(16).ToString
            clave_w = mensaje_whats(17).ToString
            zona_imagen_w = mensaje_whats(18).ToString
            wave_w = mensaje_whats(19).ToString

            Dim evento1 As String
            Dim cuenta1 As String
            Dim fecha1 As String
            Dim hora1 As String
            Dim nom_cuenta1 As String
            Dim particion1 As String
            Dim Nro_particion1 As String
            Dim particion11 As String
            Dim usuario1 As String

            ' Only the value "English" selects English labels. Any other value, including an empty
            ' one, selects the Spanish labels. The word "Reporte" in the text below stays Spanish
            ' in both cases.
            If idioma = "English" Then
                evento1 = "Event "
                cuenta1 = " Account "
                fecha1 = " Date "
                hora1 = " Time "
                nom_cuenta1 = " Account Name "
                particion1 = " Partition "
                Nro_particion1 = "Partition Number "
                particion11 = " Event TyPe "
                usuario1 = "Zone Description And / Or User "
            Else
                evento1 = "evento "
                cuenta1 = " cuenta "
                fecha1 = " Fecha "
                hora1 = " Hora "
                nom_cuenta1 = " Nombre de cuenta "
                particion1 = " Partición "
                Nro_particion1 = " Número de Partición "
                particion11 = " tipo de evento "
                usuario1 = "Descripción de Zona y/o Usuario "
            End If

            ' Stays empty only when nro_recep_w is empty, and in that case it is never used.
            Dim mensaje As String = ""

            ' An empty nro_recep_w skips building and dispatch entirely. The function then returns
            ' its default False without logging anything.
            If nro_recep_w <> "" Then
                Dim URL As String
                ' Trace with idioma "English", empresa "X" and nro_event_w "ALARM". With
                ' protocolo_w set, the text starts "X Reporte Event alarm  Date ". With
                ' protocolo_w empty, it starts "X Reporte ; Event alarm;  Date ". Both end with "
                ' - " and nro_linea_w, for example " - 3".
                If protocolo_w <> "" Then
                    URL = "http//" & server_url & protocolo_w

                    'Funcion 4
                    mensaje = empresa & " Reporte " & evento1 & nro_event_w.ToLower & " " & fecha1 & fecha_rcv_w & hora1 & hora_rcv_w & " " & cuenta1 &
                    nro_cuenta_w & nom_cuenta1 & nom_cuenta_w.ToLower & " " & Nro_particion1 & nro_particion_w.ToLower & particion1 & nro_zona_w.ToLower & " " &
                    particion11 & nro_event_w.ToLower & " " & usuario1 & genero.ToLower & " - " & nro_linea_w

                Else
                    'Funcion 6
                    mensaje = empresa & " Reporte ; " & evento1 & nro_event_w.ToLower & "; " & fecha1 & fecha_rcv_w & hora1 & hora_rcv_w & "; " & cuenta1 &
                    nro_cuenta_w & nom_cuenta1 & nom_cuenta_w.ToLower & "; " & Nro_particion1 & nro_particion_w & particion1 & nro_zona_w.ToLower & "; " &
                    particion11 & nro_event_w.ToLower & "; " & usuario1 & genero.ToLower & " - " & nro_linea_w
                End If

                ' VB array bounds are inclusive, so this gives thirteen slots, 0 to 12. Slot 12 is
                ' never assigned and stays Nothing.
                Dim mensaje_val(12) As String

                ' Slots 0 to 7 copy input fields 12 to 19 in order. Slot 8 holds the built text
                ' and slot 9 the receptor number. Slots 10 and 11 are filled below.
                mensaje_val(0) = Cod_evento_w
                mensaje_val(1) = prioridad_w
                mensaje_val(2) = texto_ingreso_w
                mensaje_val(3) = nombre_caja_w
                mensaje_val(4) = grupo_w
                mensaje_val(5) = clave_w
                mensaje_val(6) = zona_imagen_w
                mensaje_val(7) = wave_w
                mensaje_val(8) = mensaje
                mensaje_val(9) = nro_recep_w
                ' protocolo_w is appended with no separator, so it must carry its own leading "/".
                ' With systemdrive C: and protocolo_w "/123.jpg", the path is
                ' C:/sitios/tellatra/123.jpg. With protocolo_w empty, the path names the folder
                ' itself; File.Exists returns False for a directory, so plain text is sent.
                If File.Exists(Environ("systemdrive") & "/sitios/tellatra" & protocolo_w) = True Then
                    ' When the file exists, slot 10 marks the send as media and slot 11 carries
                    ' the full path, with the same concatenation as the check above.
                    mensaje_val(10) = "send-media"
                    mensaje_val(11) = Environ("systemdrive") & "/sitios/tellatra" & protocolo_w
                Else
                    ' Otherwise the send is plain text, and slot 11 is left empty, so no path is
                    ' passed on.
                    mensaje_val(10) = "msg-text"
                    mensaje_val(11) = ""
                End If

                ' Each call starts its own thread and replaces thread_whats_dist, so the field
                ' refers only to the latest dispatch while earlier threads keep running. Start
                ' with an argument needs distribuir_whats to take a single Object parameter, and
                ' the array arrives in that parameter.
                thread_whats_dist = New Thread(AddressOf distribuir_whats)
                thread_whats_dist.Start(mensaje_val)
                ' True only means the distribution thread was started. The function does not wait
                ' for distribuir_whats, so a later delivery failure is not reflected here.
                envia_msg_whatsapp_svr = True
            End If


        Catch ex As Exception
            ' Errors are logged to the event log and the history table and are not rethrown.
            ' Callers see only the False return value.
            eventlog_siss.WriteEntry("Error Envio Whatsapp Th - " & ex.Message)
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error de envio de mensaje_whats - Total - " & ex.Message)

            ' Resets the Visual Basic Err object so no error state from this call remains in it.
            Err.Clear()
        End Try

    End Function

End Class

' Receives datagrams on a configured UDP port, relays each one to a receiver endpoint and sends
' that receiver's reply back to the sender, while also parsing the datagram into a frame that is
' inserted into the receiber_serial table and written to a log. conecte_DSC reads the first
' puerto_ip row to set the relay endpoint, the frame prefix, the zero-conversion flag and the
' listening port, then starts ReceiveMessages on a background thread. For each datagram,
' ReceiveMessages starts enviaDSC_evt, which forwards the bytes and replies through the listening
' client it is handed. It also starts procesa_evt_DSC, which cleans the text with limpiar, builds
' the frame and passes it to registra_fich on another thread. The module fields ep_tmp,
' udpServer_dsc, dsc_tram_ini and dsc_tram_conv_0 are shared by all of these threads; until
' conecte_DSC loads database values, the field defaults and the configuration-file relay endpoint
' apply.
Imports System.Text
Imports System.Threading
Imports System.Net
Imports System.Net.Sockets

Module DSC_Receiver

    Dim local_port_EP_dsc As IPEndPoint
    Dim thread_box1, threaf_reg_arch, thread_verif_resp, thread_procesa_evt_DSC As Thread
    Dim thread_receiver_dsc As Thread
    Dim id_ws As Integer
    Dim cuenta_tmp As String
    Dim ip_host_tmp As String
    Dim SocketNO_dsc As Integer
    Public fecha, hora As Object
    Dim Respuesta As String

    ''' <summary>
    ''' Listening client for the current receive pass; it is replaced on every pass of
    ''' ReceiveMessages and is closed there, by reiniciar_conexion_rcb_DSC, or by the outer error
    ''' handler.
    ''' </summary>
    Dim udpServer_dsc As UdpClient
    Private Const tram_blank As String = "@    " & Chr(20)

    ''' <summary>
    ''' Relay endpoint that incoming bytes are forwarded to, first built from the dsc_relay_ip and
    ''' dsc_relay_puerto application settings; conecte_DSC replaces it when the database holds an
    ''' address that valida_ip_address accepts.
    ''' </summary>
    Dim ep_tmp As New IPEndPoint(Net.IPAddress.Parse(System.Configuration.ConfigurationManager.AppSettings("dsc_relay_ip")), System.Configuration.ConfigurationManager.AppSettings("dsc_relay_puerto"))
    Dim id_registro_DSC As Double = 0

    ''' <summary>
    ''' Prefix placed after "S" in frames built from "Nri" messages; it is overwritten by
    ''' tram_ini_dsc_ck when that column is non-empty.
    ''' </summary>
    Dim dsc_tram_ini As String = "01001"
    ''' <summary>
    ''' When True, every lowercase "i" in an "Nri" frame becomes "0"; it is set from
    ''' conv_zero_dsc_ck.
    ''' </summary>
    Dim dsc_tram_conv_0 As Boolean = True

    Dim rst_tmp_DSC As New ADODB.Recordset

    ''' <summary>
    ''' Permanece a la escucha para recibir eventos y los envia a funcipon para proceso
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReceiveMessages()

        Try

            Do

                Try

                    ' A new client is bound to SocketNO_dsc for each datagram and kept open until
                    ' the sleep below ends, because the forwarding thread sends the relay's reply
                    ' through this same client and local port.
                    udpServer_dsc = New UdpClient(SocketNO_dsc)
                    ' Receive blocks until a datagram arrives and fills this endpoint with the
                    ' sender's address and port, which becomes the reply destination.
                    Dim android_sender = New IPEndPoint(IPAddress.Any, 0)
                    Dim full_data As Byte() = udpServer_dsc.Receive(android_sender)

                    Dim hilo As New ContenedorHilo
                    hilo.EndPoint = android_sender
                    hilo.Buffer = full_data
                    hilo.Cliente = udpServer_dsc

                    ' Forwarding starts before any decoding, so the relay round trip does not wait
                    ' on parsing; it runs even for a zero-length datagram.
                    thread_procesa_evt_DSC = New Thread(AddressOf enviaDSC_evt) With {.IsBackground = True}
                    thread_procesa_evt_DSC.Start(hilo)

                    Dim data As String = Encoding.UTF8.GetString(full_data)

                    ' A zero-length datagram decodes to an empty string, so it is forwarded but
                    ' never parsed or stored.
                    If data.Length > 0 Then

                        Try

                            Dim prama_hilo As String = data.ToString
                            thread_verif_resp = New Thread(AddressOf procesa_evt_DSC)
                            thread_verif_resp.Start(prama_hilo)

                        Catch ex As Exception
                            Err.Clear()
                        End Try

                    End If

                    Thread.Sleep(500)

                    If udpServer_dsc IsNot Nothing Then
                        udpServer_dsc.Close()
                        udpServer_dsc = Nothing
                    End If

                Catch ex As Exception
                    Err.Clear()
                    eventlog_receiber.WriteEntry("Error Receiver DSC Loop- " & ex.Message)
                End Try


            Loop
        Catch ex As Exception
            ' Reached only if an exception escapes the inner handler; the client is released, the
            ' error is logged and NewInitialize starts a new loop on the same SocketNO_dsc.
            Thread.Sleep(500)
            Err.Clear()
            If udpServer_dsc IsNot Nothing Then
                udpServer_dsc.Close()
                udpServer_dsc = Nothing
            End If

            errors_log(ex.Message, "Receiber - frm_rec_DSC - IncomingData")

            NewInitialize()
        End Try

    End Sub

    ''' <summary>
    ''' Keeps only ASCII letters, Ñ and ñ, digits, slash, backslash, "@" and "#", dropping spaces,
    ''' control characters and other punctuation; for example "#12 34-Nri@" becomes "#1234Nri@". On
    ''' an exception it logs and, with no Return on that path, yields Nothing.
    ''' </summary>
    Private Function limpiar(ByVal codigo_dsc As String) As String

        Try
            Dim reporte_temp As String = ""
            Dim caracater_val As String = "ABCDEFGHIJKLMNÑOPQRSTUVWXYZabcdefghijklmnñopqrstuvwxyz0123456789/\\@#"
            Dim counter As Integer = 0

            For counter = 0 To codigo_dsc.Length - 1

                If caracater_val.Contains(codigo_dsc.Substring(counter, 1)) Then
                    reporte_temp = reporte_temp & codigo_dsc.Substring(counter, 1)
                End If
            Next

            Return (reporte_temp)
        Catch ex As Exception
            Err.Clear()
            eventlog_receiber.WriteEntry("Error Limpiar DSC - " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Inicializacion de receiber DSC
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub NewInitialize()
        ' Only starts another receive loop; it does not re-read the database, so the port, relay
        ' endpoint and frame settings stay as last loaded.
        thread_receiver_dsc = New Thread(AddressOf ReceiveMessages) With {.IsBackground = True}
        thread_receiver_dsc.Start()
    End Sub

    Friend Sub reiniciar_conexion_rcb_DSC()

        Try

            ' The shared listening client is closed before reconnecting so that conecte_DSC can
            ' start a loop that binds the port again.
            If udpServer_dsc IsNot Nothing Then
                Try
                    udpServer_dsc.Close()
                Catch ex As Exception
                    Err.Clear()
                Finally
                    udpServer_dsc = Nothing
                End Try
            End If

            conecte_DSC()

        Catch ex As Exception
            errors_log(ex.Message, "Servicio Receiber - receiber_DSC - reiniciar_conexion_internet")
            Err.Clear()
        End Try

    End Sub
    ''' <summary>
    ''' Conecte al receiber para pruebas
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub conecte_DSC()

        Dim rs_tmp As ADODB.Recordset

        Try
            ' Nothing is read or started while no network is available.
            If My.Computer.Network.IsAvailable Then


                rs_tmp = New ADODB.Recordset
                rs_tmp.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs_tmp.EOF Then
                    rs_tmp.MoveFirst()
                    ' The listening port column gates everything: without it no receive thread
                    ' starts. The relay address is optional; when it is missing or rejected by
                    ' valida_ip_address, ep_tmp and the frame settings keep their current values.
                    If IsDBNull(rs_tmp.Fields("puerto_dsc_ck").Value) = False And rs_tmp.Fields("puerto_dsc_ck").Value.ToString <> "" Then

                        If Not IsDBNull(rs_tmp.Fields("ip_add_dsc_ck").Value) Then
                            If rs_tmp.Fields("ip_add_dsc_ck").Value.ToString <> "" Then
                                If valida_ip_address(rs_tmp.Fields("ip_add_dsc_ck").Value.ToString) Then

                                    ' When puerto_rec_dsc_ck is NULL the relay port defaults to
                                    ' 3061 and the prefix and zero-conversion columns are not
                                    ' read; when it is an empty string those columns are read but
                                    ' ep_tmp is left unchanged.
                                    If Not IsDBNull(rs_tmp.Fields("puerto_rec_dsc_ck").Value) Then

                                        'Tram_ini

                                        If Not IsDBNull(rs_tmp.Fields("tram_ini_dsc_ck").Value) Then
                                            If rs_tmp.Fields("tram_ini_dsc_ck").Value.ToString <> "" Then
                                                dsc_tram_ini = rs_tmp.Fields("tram_ini_dsc_ck").Value.ToString
                                            End If
                                        End If

                                        'conv_zero
                                        If Not IsDBNull(rs_tmp.Fields("conv_zero_dsc_ck").Value) Then
                                            If rs_tmp.Fields("conv_zero_dsc_ck").Value.ToString <> "" Then
                                                ' CBool accepts "True", "False" or a numeric string;
                                                ' any other text throws, and the catch below then
                                                ' skips starting the receive thread.
                                                dsc_tram_conv_0 = CBool(rs_tmp.Fields("conv_zero_dsc_ck").Value.ToString)
                                            End If
                                        End If

                                        If rs_tmp.Fields("puerto_rec_dsc_ck").Value.ToString <> "" Then
                                            ep_tmp = New IPEndPoint(Net.IPAddress.Parse(rs_tmp.Fields("ip_add_dsc_ck").Value.ToString), CInt(Val(rs_tmp.Fields("puerto_rec_dsc_ck").Value.ToString)))
                                        End If

                                    Else
                                        ep_tmp = New IPEndPoint(Net.IPAddress.Parse(rs_tmp.Fields("ip_add_dsc_ck").Value.ToString), 3061)
                                    End If

                                    eventlog_receiber.WriteEntry("Se Inicio conecte_DSC - Server is personal" & ep_tmp.Address.ToString)

                                End If
                            End If
                        End If

                        ' Same Val conversion for the listening port; a non-numeric value gives 0,
                        ' which UdpClient binds to any free port.
                        SocketNO_dsc = CInt(Val(rs_tmp.Fields("puerto_dsc_ck").Value.ToString))

                        thread_receiver_dsc = New Thread(AddressOf ReceiveMessages) With {.IsBackground = True}
                        thread_receiver_dsc.Start()

                        eventlog_receiber.WriteEntry("Se Inicio conecte_DSC")
                    End If
                End If


                If rs_tmp IsNot Nothing Then

                    If rs_tmp.State > 0 Then
                        rs_tmp.Close()
                    End If

                    rs_tmp = Nothing
                End If
            Else
                If idioma = "English" Then

                Else

                End If
            End If


        Catch ex As Exception

            ' The recordset is closed if it is still open; the receive thread has started only if
            ' execution reached it before the exception.
            If rs_tmp IsNot Nothing Then

                If rs_tmp.State > 0 Then
                    rs_tmp.Close()
                End If

                rs_tmp = Nothing
            End If
            Err.Clear()
            eventlog_receiber.WriteEntry("Error Conecte DSC - " & ex.Message)
            errors_log(ex.Message, "Receiber - fm_rec_DSC - escuchar")

        End Try

    End Sub

    Private Function valida_ip_address(ByVal ip_address As String) As Boolean

        Try
            Dim ip_parse() As String
            ip_parse = ip_address.Split("."c)

            If (Val(ip_parse(0)) > 0 And Val(ip_parse(0)) < 255) AndAlso (Val(ip_parse(1)) >= 0 And Val(ip_parse(1)) < 255) AndAlso (Val(ip_parse(2)) >= 0 And Val(ip_parse(2)) < 255) AndAlso (Val(ip_parse(3)) > 0 And Val(ip_parse(3)) < 256) Then
                Return True
            End If

        Catch ex As Exception
            Err.Clear()
            eventlog_receiber.WriteEntry("Error Valida IP DSC - " & ex.Message)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Forwards the panel's bytes unchanged and relays the first reply back to the panel's
    ''' endpoint. The reply is awaited for 500 ms, the time ReceiveMessages keeps the panel's client
    ''' open; after that the relay client is closed and the error logged.
    ''' </summary>
    Private Sub enviaDSC_evt(ByVal data As Object)

        Dim hilo = DirectCast(data, ContenedorHilo)

        Dim ep_respuesta As IPEndPoint = hilo.EndPoint

        Dim data_envia As Byte() = hilo.Buffer
        Dim client_envia As UdpClient = hilo.Cliente

        Dim s_envia As String
        Dim r_envia As String
        Dim hosta As UdpClient = Nothing

        Try

            hosta = New UdpClient()
            ' Connecting the relay client makes it accept datagrams only from ep_tmp, so a
            ' datagram from any other source is not taken as the reply.
            hosta.Connect(ep_tmp)
            hosta.Client.ReceiveTimeout = 500

            hosta.Send(data_envia, data_envia.Length)
            s_envia = System.Text.Encoding.UTF8.GetString(data_envia)
            ' Receive writes the replying endpoint back into the shared ep_tmp; because the client
            ' is connected, this is the same address and port.
            Dim resp_DSC As Byte() = hosta.Receive(ep_tmp)

            r_envia = System.Text.Encoding.UTF8.GetString(resp_DSC)
            ' The reply goes out through the listening client, so the sender sees it come from the
            ' port it sent to.
            client_envia.Send(resp_DSC, resp_DSC.Length, ep_respuesta)

            Try
                hosta.Close()
                hosta = Nothing
            Catch ex As Exception
                Err.Clear()
                eventlog_receiber.WriteEntry("Error Envia DSC Cerrar client_dsc- " & ex.Message)
            End Try

        Catch ex As Exception
            Err.Clear()
            If hosta IsNot Nothing Then hosta.Close()

            eventlog_receiber.WriteEntry("Error Envia DSC - " & ex.Message)

            errors_log(ex.Message, "Receiber - Envia_DSC")
        End Try

    End Sub

    Private Sub procesa_evt_DSC(ByVal codigo As Object)
        'funcion para Verificar cambio de tipo de codigo para validar mensaje entrante
        Dim cod_evt As String
        ' limpiar strips separators and control characters before the message format is detected.
        cod_evt = limpiar(codigo)

        Dim replica_str As String = "False"

        ' replica is stored as the text "True" or "False" in the replica column.
        If replica Then
            replica_str = "True"
        End If

        Dim codigo_dsc As String = ""

        Dim Log_T As String = ""

        Try

            Dim zona As String
            Dim cod_cuenta As String

            ' Messages containing "Nri" produce "S" + prefix + "[field|zone]" frames, and other
            ' messages longer than 27 characters are read at fixed positions. Anything else stores
            ' nothing but still reaches the file log with an empty frame.
            If cod_evt.Contains("Nri") Then

                ' For "#1234Nri0BA001@" with the defaults, the five characters from the last "#"
                ' give "#1234" and the text from "Nri" to the last "@" gives "Nri0BA001", so the
                ' frame is "S01001[#1234|Nr00BA001]" plus Chr(20). If "#" is missing, fewer than
                ' five characters follow it, or "@" comes before "Nri", this throws and nothing is
                ' stored or logged.
                codigo_dsc = cod_evt.Substring(cod_evt.LastIndexOf("#"), 5)
                codigo_dsc = codigo_dsc & "|"
                zona = cod_evt.Substring(cod_evt.IndexOf("Nri"), cod_evt.LastIndexOf("@") - cod_evt.IndexOf("Nri"))
                codigo_dsc = codigo_dsc & zona

                Log_T = Log_T + "S" & dsc_tram_ini & "[" + codigo_dsc + "]"


                If dsc_tram_conv_0 Then
                    ' Replace is case-sensitive and covers the whole frame, including the prefix,
                    ' so only lowercase "i" characters change.
                    Log_T = Log_T.Replace("i", "0")
                End If

                Log_T = Log_T + Chr(20)

                ' The frame is concatenated into the SQL text and holds only limpiar's characters
                ' plus "S", "[", "]", "|" and Chr(20).
                dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Log_T & "','1','DSC','" & replica_str & "')")

            ElseIf cod_evt.Length > 27 Then

                Dim tmp_ As String

                ' Only the last 16 characters are used; the length test guarantees that they
                ' exist, and everything before them is ignored.
                codigo_dsc = cod_evt.Substring(cod_evt.Length - 16)

                ' The fields come from fixed positions of the last 16 characters (Contact ID
                ' digits): characters 0–3 follow "5000000", character 6 selects E (when "1") or R,
                ' 7–9 are the zone, 10–11 the event and 12–14 the partition.
                tmp_ = "5000000" + codigo_dsc.Substring(0, 4)

                Dim p_ As String = codigo_dsc.Substring(6, 1)

                If p_ = "1" Then
                    p_ = "E"
                Else
                    p_ = "R"
                End If

                Dim evt_code_tmp As String = tmp_ + p_

                zona = codigo_dsc.Substring(7, 3)

                cod_cuenta = evt_code_tmp + zona

                Dim particion As String = codigo_dsc.Substring(12, 3)
                Dim cod_ev As String = codigo_dsc.Substring(10, 2)

                ' For a tail of "1234181131010015": account "50000001234", "E", zone "131", event
                ' "01" and partition "001" give "50000001234E13101001" plus Chr(20); characters
                ' 4–5 and 15 are not read.
                Log_T = cod_cuenta + cod_ev + particion + Chr(20)

                dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Log_T & "','1','DSC','" & replica_str & "')")

            End If

            ' The file log runs on its own thread and receives Log_T as built, so an unmatched
            ' message still writes a line with an empty frame.
            threaf_reg_arch = New Thread(AddressOf registra_fich)
            threaf_reg_arch.Start("Rcb-DSC - " & Format(Now, "yyyy-MM-dd") & " - " & Format(Now, "HH:mm:ss") & " - " & Log_T)


        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Receiber - frm_rec_IP3_DSC - ProcesaEvento")
        End Try

    End Sub


    ''' <summary>
    ''' Keeps any Unicode letter or digit plus a fixed set of punctuation, space, CR, LF, Chr(14)
    ''' and the Chr(20) frame terminator, and drops everything else, such as apostrophes; on an
    ''' exception the input is returned unchanged.
    ''' </summary>
    Private Function valida_code(trama As String) As String

        Try

            Dim code_tmp As String = ""

            For i = 1 To trama.Length
                If (Char.IsLetterOrDigit(Mid(trama, i, 1))) Then
                    code_tmp = code_tmp + Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(34) Then
                    code_tmp = code_tmp + Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(35) Then
                    code_tmp = code_tmp + Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(45) Then
                    code_tmp = code_tmp + Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(91) Then 'cambiado ( por [
                    code_tmp = code_tmp + Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(93) Then  'cambiado ) por ]
                    code_tmp = code_tmp + Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(124) Then
                    code_tmp = code_tmp + Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(95) Then
                    code_tmp = code_tmp + Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(58) Then
                    code_tmp = code_tmp + Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(46) Then
                    code_tmp = code_tmp + Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = vbLf Then
                    code_tmp = code_tmp + Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(14) Then
                    code_tmp = code_tmp + Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = vbCr Then
                    code_tmp = code_tmp + Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(20) Then
                    code_tmp = code_tmp + Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = " " Then
                    code_tmp = code_tmp + Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(64) Then
                    code_tmp = code_tmp + Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(47) Then
                    code_tmp = code_tmp + Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(44) Then
                    code_tmp = code_tmp + Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(40) Then
                    code_tmp = code_tmp + Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(41) Then
                    code_tmp = code_tmp + Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(42) Then
                    code_tmp = code_tmp + Mid(trama, i, 1)
                End If
            Next

            Return code_tmp

        Catch ex As Exception
            Err.Clear()
            valida_code = trama
        End Try

    End Function


    ''' <summary>
    ''' Runs on its own thread started by procesa_evt_DSC; the timestamped line is filtered by
    ''' valida_code and then passed to receiber_log under the name "Receiver_DSC".
    ''' </summary>
    Private Sub registra_fich(ByVal data As Object)

        receiber_log(valida_code(data), "Receiver_DSC")

    End Sub

    ''' <summary>
    ''' Copies the text without double quotes, ampersands, slashes, backslashes, braces, square
    ''' brackets and vertical bars; with no return type declared, the result comes back as an Object
    ''' holding a String.
    ''' </summary>
    Private Function valida_textbox(ByVal text As String)

        Dim letra As Integer
        Dim tmp As String = ""

        For letra = 1 To Len(text)
            If Mid(text, letra, 1) <> Chr(34) Then
                If Mid(text, letra, 1) <> Chr(38) Then
                    If Mid(text, letra, 1) <> Chr(47) Then
                        If Mid(text, letra, 1) <> Chr(92) Then
                            If Mid(text, letra, 1) <> Chr(123) Then
                                If Mid(text, letra, 1) <> Chr(125) Then
                                    If Mid(text, letra, 1) <> Chr(91) Then
                                        If Mid(text, letra, 1) <> Chr(93) Then
                                            If Mid(text, letra, 1) <> Chr(124) Then
                                                tmp = tmp + Mid(text, letra, 1)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
        valida_textbox = tmp
    End Function

End Module

''' <summary>
''' Holds a sender endpoint, raw bytes and an account string as public fields, with no behaviour of
''' its own.
''' </summary>
Public Class parametrosdsc
    Public clients As IPEndPoint
    Public datos As Byte()
    Public cuenta As String
End Class

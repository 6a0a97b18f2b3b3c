' Keeps a TCP client link to an Ademco receiver, stores each frame it sends and acknowledges every
' read. ConectarYEscuchar must run first. It opens the socket, keeps the host and port for later
' reconnects and starts BucleDeEscucha without awaiting it. Each chunk read starts its own thread
' in procesar_evento_ademco, which splits it at carriage returns and writes each frame to
' receiber_serial. The cliente, flujo and cts fields are shared by the loop, Desconectar and
' EnviarDatos. Log lines go through registra_fich_Ademco, each on a new thread.
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Public Class tcp_Ademco
    Private cliente As TcpClient
    Private flujo As NetworkStream
    Private cts As CancellationTokenSource
    ''' <summary>
    ''' Counts processed chunks across calls to procesar_evento_ademco so that a filler "@" row is
    ''' inserted periodically.
    ''' </summary>
    Dim contador_local_ademco As Integer = 0
    Dim thread_listbox1_ademco_ip1 As Thread
    Dim thread_procesar_evento_ademco As Thread
    Dim ademco_puerto As Integer
    Dim ademco_host_ip As String

    ''' <summary>
    ''' Thread entry point taking one untyped argument, so it can be started with
    ''' Thread.Start(message).
    ''' </summary>
    Private Sub registra_fich_Ademco(data)
        receiber_log(data, "Receiver_Ademco")
    End Sub

    ''' <summary>
    ''' Removes every character outside an allowed set and keeps letters, digits, the listed
    ''' punctuation, space, CR, LF, Chr(14) and Chr(20). Example: "12 34#" followed by a tab returns
    ''' "12 34#".
    ''' </summary>
    Private Function valida_code_ademco(trama_ademco As String) As String
        Try
            Dim trama_temp As String = ""

            For i As Integer = 1 To trama_ademco.Length
                If Char.IsLetterOrDigit(Mid(trama_ademco, i, 1)) Then
                    trama_temp = trama_temp & Mid(trama_ademco, i, 1)
                ElseIf Mid(trama_ademco, i, 1) = """" Then 'Comillas es un codigo valido
                    trama_temp = trama_temp & Mid(trama_ademco, i, 1)
                ElseIf Mid(trama_ademco, i, 1) = "#" Then
                    trama_temp = trama_temp & Mid(trama_ademco, i, 1)
                ElseIf Mid(trama_ademco, i, 1) = "-" Then
                    trama_temp = trama_temp & Mid(trama_ademco, i, 1)
                ElseIf Mid(trama_ademco, i, 1) = "[" Then
                    trama_temp = trama_temp & Mid(trama_ademco, i, 1)
                ElseIf Mid(trama_ademco, i, 1) = "]" Then
                    trama_temp = trama_temp & Mid(trama_ademco, i, 1)
                ElseIf Mid(trama_ademco, i, 1) = "|" Then
                    trama_temp = trama_temp & Mid(trama_ademco, i, 1)
                ElseIf Mid(trama_ademco, i, 1) = "_" Then
                    trama_temp = trama_temp & Mid(trama_ademco, i, 1)
                ElseIf Mid(trama_ademco, i, 1) = ":" Then
                    trama_temp = trama_temp & Mid(trama_ademco, i, 1)
                ElseIf Mid(trama_ademco, i, 1) = "." Then
                    trama_temp = trama_temp & Mid(trama_ademco, i, 1)
                ElseIf Mid(trama_ademco, i, 1) = vbLf Then
                    trama_temp = trama_temp & Mid(trama_ademco, i, 1)
                ElseIf Mid(trama_ademco, i, 1) = Chr(14) Then
                    trama_temp = trama_temp & Mid(trama_ademco, i, 1)
                ElseIf Mid(trama_ademco, i, 1) = vbCr Then
                    trama_temp = trama_temp & Mid(trama_ademco, i, 1)
                ElseIf Mid(trama_ademco, i, 1) = Chr(20) Then
                    trama_temp = trama_temp & Mid(trama_ademco, i, 1)
                ElseIf Mid(trama_ademco, i, 1) = Chr(32) Then
                    trama_temp = trama_temp & Mid(trama_ademco, i, 1)
                ElseIf Mid(trama_ademco, i, 1) = "@" Then
                    trama_temp = trama_temp & Mid(trama_ademco, i, 1)
                ElseIf Mid(trama_ademco, i, 1) = "/" Then
                    trama_temp = trama_temp & Mid(trama_ademco, i, 1)
                ElseIf Mid(trama_ademco, i, 1) = "," Then
                    trama_temp = trama_temp & Mid(trama_ademco, i, 1)
                ElseIf Mid(trama_ademco, i, 1) = "(" Then
                    trama_temp = trama_temp & Mid(trama_ademco, i, 1)
                ElseIf Mid(trama_ademco, i, 1) = ")" Then
                    trama_temp = trama_temp & Mid(trama_ademco, i, 1)
                ElseIf Mid(trama_ademco, i, 1) = "*" Then
                    trama_temp = trama_temp & Mid(trama_ademco, i, 1)
                End If
            Next
            ' Assigning to the function name sets the return value. If the loop throws, the Catch
            ' returns the input unfiltered.
            Valida_code_ademco = trama_temp
        Catch ex As Exception
            Err.Clear()
            Valida_code_ademco = trama_ademco
        End Try
    End Function

    ''' <summary>
    ''' Takes one received chunk and writes each CR-terminated frame in it to receiber_serial with
    ''' tipo 2 and canal 'ADEMCO IP1'. Text after the last CR is not stored.
    ''' </summary>
    Private Sub procesar_evento_ademco(ByVal datos_recibidos As Object)
        Dim posicionador As Integer
        Dim posicionador_final As Integer
        Dim data As String
        Dim trama As String
        ' Module1.replica is turned into the string "True" or "False" because it is written into
        ' the SQL text as a quoted value.
        Dim replica As String = "False"
        If Module1.replica = True Then
            replica = "True"
        End If

        Try
            data = datos_recibidos
            'Antes de Procesar el mensaje recibido vamos a filtrarlo para comprobar que tenga el "R" al inicio del mensaje como primer caracter
            If InStr(data, vbCr) > 0 Then
                posicionador = 1
                posicionador_final = InStr(data, vbCr)
                'Siempre porcesa los datos asta omologar los mensajes(R:ACK ; B:ACK)
                'No los Guarda en la base de datos
                Do While InStr(posicionador_final + 1, data, vbCr) <> 0
                    ' The length (end + 1) - start keeps the trailing CR in the frame, and
                    ' valida_code_ademco keeps it too.
                    trama = Mid(data, posicionador, (posicionador_final + 1) - posicionador)
                    trama = valida_code_ademco(trama)
                    'procesar y guardar el Rack
                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & trama & "','" & CInt(2) & "','ADEMCO IP1','" & replica & "')")
                    ' The next frame starts just after the CR that ended the current one.
                    posicionador = posicionador_final + 1
                    posicionador_final = InStr(posicionador_final + 1, data, vbCr)
                Loop
                'Si viene dos Racks(comprobar que ya no tenga otro "R") o viene el Rack y un frame(comprobar que ya no tenga otro "R")
                'siempre procesar el Rack y el frame
                If Not InStr(posicionador_final + 1, data, vbCr) Then
                    ' Only the last frame of the chunk also updates the puerto_ip row. Earlier frames
                    ' are only inserted.
                    trama = Mid(data, posicionador, (posicionador_final + 1) - posicionador)
                    trama = valida_code_ademco(trama)
                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & trama & "','" & CInt(2) & "','ADEMCO IP1','" & replica & "')")
                    ' puerto_ip is updated without a WHERE clause, so every row in that table gets
                    ' the latest frame and the connected flags.
                    dbs.Execute("update puerto_ip set estado_ademco_ip1 = 'True', mensaje_ademco_ip1 = '" & trama & "', conectar_ademco_ip1 = 'False'")
                Else
                    'Se actualiza la base de datos con el Rack - Informacion del puerto
                    trama = valida_code_ademco(trama)
                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & trama & "','" & CInt(2) & "','ADEMCO IP1','" & replica & "')")
                    dbs.Execute("update puerto_ip set estado_ademco_ip1 = 'True', mensaje_ademco_ip1 = '" & trama & "', conectar_ademco_ip1 = 'False'")
                End If
            End If

            ' On the 11th chunk the counter exceeds 10, an "@" row is inserted and the count goes
            ' back to 0.
            contador_local_ademco += 1
            If contador_local_ademco > 10 Then
                dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & "@" & "','" & CInt(2) & "','ADEMCO IP1','" & replica & "')")
                contador_local_ademco = 0
            End If

        Catch ex As Exception
            Err.Clear()
            ' Exceptions, including database failures, are only logged, so the listener thread
            ' never receives them.
            errors_log(ex.Message, "Receiber - frm_rec_ADEMCO IP 1 - IncomingData")
        End Try
    End Sub
    ''' <summary>
    ''' Cancels the token before closing the stream and the client. A pending ReadAsync then ends,
    ''' and the loop's Finally sees the cancellation and does not reconnect.
    ''' </summary>
    Public Sub Desconectar()
        Try
            If cts IsNot Nothing Then cts.Cancel()
            If flujo IsNot Nothing Then flujo.Close()
            If cliente IsNot Nothing Then cliente.Close()
            thread_listbox1_ademco_ip1 = New Thread(AddressOf registra_fich_Ademco)
            ' Now.ToUniversalTime.ToLocalTime gives local time. The date and the time are
            ' formatted separately into the log line.
            thread_listbox1_ademco_ip1.Start("Rcb-Ademco - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " - Cliente Ademco desconectado por completo.")
        Catch ex As Exception
            Err.Clear()
            thread_listbox1_ademco_ip1 = New Thread(AddressOf registra_fich_Ademco)
            thread_listbox1_ademco_ip1.Start("Rcb-Ademco - Desconectar : " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " - " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Saves the host and port so the loop's Finally can reconnect. The method returns as soon as
    ''' the loop has been started.
    ''' </summary>
    Public Async Function ConectarYEscuchar(ByVal ip As String, ByVal puerto As Integer) As Task
        Try
            ademco_puerto = puerto
            ademco_host_ip = ip
            cliente = New TcpClient()
            Await cliente.ConnectAsync(ip, puerto)
            flujo = cliente.GetStream()
            thread_listbox1_ademco_ip1 = New Thread(AddressOf registra_fich_Ademco)
            thread_listbox1_ademco_ip1.Start("Rcb-Ademco - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " - Ademco Client Connected!")
            ' A new token source is made for each connection, so a cancellation from an earlier
            ' Desconectar does not stop the new loop.
            cts = New CancellationTokenSource()
            ' The returned task is not awaited. The loop's errors are handled by its own Catch
            ' blocks.
            Task.Run(Function() BucleDeEscucha(cts.Token))
        Catch ex As Exception
            ' A failed connect only closes the client and logs. This method does not schedule a
            ' retry.
            If cliente IsNot Nothing Then cliente.Close()
            thread_listbox1_ademco_ip1 = New Thread(AddressOf registra_fich_Ademco)
            thread_listbox1_ademco_ip1.Start("Rcb-Ademco -  Error al conectar: " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " - " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads until the peer closes, the token is cancelled or an exception occurs, and sends one
    ''' ACK byte after each read.
    ''' </summary>
    Private Async Function BucleDeEscucha(ByVal token As CancellationToken) As Task
        Try
            ' In Visual Basic, (1024) is the upper bound, so the buffer holds 1025 bytes.
            Dim buffer(1024) As Byte
            Dim bytesLeidos As Integer
            Dim mensaje As String
            Dim ack As Byte()
            Do While cliente IsNot Nothing AndAlso cliente.Connected AndAlso Not token.IsCancellationRequested
                bytesLeidos = Await flujo.ReadAsync(buffer, 0, buffer.Length, token)
                ' A read of zero bytes means the peer closed its side of the connection.
                If bytesLeidos = 0 Then
                    Console.WriteLine("El servidor ha cerrado la conexión.")
                    thread_listbox1_ademco_ip1 = New Thread(AddressOf registra_fich_Ademco)
                    thread_listbox1_ademco_ip1.Start("Rcb-Ademco - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " - El servidor ha cerrado la conexión.")
                    Exit Do
                End If
                ' Each read is decoded on its own. A frame split across two reads reaches
                ' procesar_evento_ademco as two separate chunks.
                mensaje = Encoding.UTF8.GetString(buffer, 0, bytesLeidos)
                If mensaje.Length > 0 Then
                    ' Every chunk gets its own thread, so chunks can be processed at the same time
                    ' and in any order.
                    thread_procesar_evento_ademco = New Thread(AddressOf procesar_evento_ademco)
                    thread_procesar_evento_ademco.Start(mensaje)
                    thread_listbox1_ademco_ip1 = New Thread(AddressOf registra_fich_Ademco)
                    thread_listbox1_ademco_ip1.Start("Rcb-Ademco - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " - " & Valida_code_ademco(mensaje))
                End If

                ' Chr(6) is the ASCII ACK control character. It is sent after every read that
                ' returned data, whether or not the chunk held a complete frame.
                ack = Encoding.UTF8.GetBytes(Chr(6))
                Await flujo.WriteAsync(ack, 0, ack.Length, token)
                ' Resets a module-level counter after each acknowledgment.
                contador_ademco_ip1 = 0
            Loop
        Catch ex As ObjectDisposedException
            thread_listbox1_ademco_ip1 = New Thread(AddressOf registra_fich_Ademco)
            thread_listbox1_ademco_ip1.Start("Rcb-Ademco - Escucha finalizada.: " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " - " & ex.Message)
        Catch ex As Exception
            thread_listbox1_ademco_ip1 = New Thread(AddressOf registra_fich_Ademco)
            thread_listbox1_ademco_ip1.Start("Rcb-Ademco - Error en la escucha: " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " - " & ex.Message)
        Finally
            ' The Finally block runs on every way out of the loop: peer close, read error, or
            ' cancellation from Desconectar. It always disconnects; it waits 5 seconds and
            ' reconnects unless Desconectar was called from outside to close the link.
            Dim cierre_manual As Boolean = token.IsCancellationRequested
            ' The cancellation state is read first because this call cancels the token itself,
            ' which would make every exit look manual.
            Desconectar()
            If Not cierre_manual Then
                Thread.Sleep(5000)
                ' The reconnect is not awaited. It runs a new ConectarYEscuchar that starts a
                ' fresh loop with its own token.
                ConectarYEscuchar(ademco_host_ip, ademco_puerto)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sends the text as UTF-8 only while a stream exists and the client reports it is connected.
    ''' Otherwise the call does nothing.
    ''' </summary>
    Public Async Function EnviarDatos(ByVal mensaje As String) As Task
        If flujo IsNot Nothing AndAlso cliente.Connected Then
            Dim buffer As Byte() = Encoding.UTF8.GetBytes(mensaje)
            Await flujo.WriteAsync(buffer, 0, buffer.Length)
        End If
    End Function
End Class

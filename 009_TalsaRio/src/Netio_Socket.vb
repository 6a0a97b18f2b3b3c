' Runs a TCP server on a port on all network interfaces and, for each chunk of text a client
' sends, starts three threads. One thread relays the text to a host and port taken from the app
' settings and sends the reply back to the client. Another stores the value found after "|05=" in
' the database, and the third writes the text to the receiver log. The TcpListener lives in a
' shared field so desconectar and reiniciar_conexion_rcb_socked_Netio can stop or replace it.
' After a failure, the accept loop compares its own listener with that field to decide whether to
' restart itself.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Threading.Tasks

Public Class Netio_Socket

    ''' <summary>
    ''' Each of these holds only the most recently started thread of its kind; every new start
    ''' overwrites the reference and nothing waits on them.
    ''' </summary>
    Private Netio_thread_box1 As Thread
    Private Netio_thread_respuesta As Thread
    Private Netio_threaf_reg_arch As Thread
    Private Netio_tread_proceso As Thread
    ''' <summary>
    ''' Counts completed relay round trips for this instance across all clients; responde_ack_netio
    ''' resets it to 0 once it passes 10.
    ''' </summary>
    Dim contador_local_Netio As Integer = 0
    ''' <summary>
    ''' Shared by all instances, so stopping or replacing it affects whichever accept loop is
    ''' currently running.
    ''' </summary>
    Private Shared listener_Netio As TcpListener
    ''' <summary>
    ''' Stops only the listener; connections already accepted keep running in
    ''' AtenderClienteAsync_Netio. Setting the field to Nothing makes the failing accept loop see a
    ''' different listener and skip its restart.
    ''' </summary>
    Public Sub desconectar()
        Try
            If Not (listener_Netio Is Nothing) Then
                listener_Netio.Stop()
                listener_Netio = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Runs on its own thread so writing the log does not hold up the receive loop; the text is
    ''' passed through the character filter before it is written.
    ''' </summary>
    Private Sub registra_fich_netio(data As Object)
        receiber_log(valida_code_netio(data), "Receiver_Netio")
    End Sub

    ''' <summary>
    ''' Receives the raw chunk as Object from Thread.Start. The replica flag is turned into the text
    ''' "True" or "False" because the insert stores it as a string.
    ''' </summary>
    Private Sub procesa_evt_netio(array_datos As Object)
        Dim replica As String = "False"
        If Module1.replica = True Then
            replica = "True"
        End If

        Dim cadena_datos As String = array_datos 'recuperamos el array de datos  

        Try

            ' When registration is not valid, nothing is stored: only puerto_ip is marked False
            ' with the blocked message, and a failure of that update is ignored.
            If Module1.valida_registro = False Then
                Try
                    dbs.Execute("update puerto_ip set estado_netio = 'False', mensaje_netio = 'Registro Tellatra Bloqueado'")
                    Exit Try
                Catch ex As Exception
                    Err.Clear()
                    Exit Try
                End Try
                Exit Try
            End If

            Dim Trama As String = ""

            If InStr(cadena_datos, "|05=") > 0 Then
                Dim posicion As Integer

                ' Example: for "|01=X|05=ABC|", posicion is 6, the search for the closing pipe
                ' starts at 10 and finds it at 13, so Mid takes 13 - 10 = 3 characters, giving
                ' "ABC".
                posicion = InStr(cadena_datos, "|05=")
                ' If no pipe follows the value, final is 0, the length passed to Mid is negative,
                ' Mid throws ArgumentException, and the catch logs it without touching the
                ' database.
                Dim final As Integer = InStr(posicion + 4, cadena_datos, "|")
                Trama = Mid(cadena_datos, posicion + 4, final - (posicion + 4))

                Trama = valida_code_netio(Trama)

                ' Each matched event adds one row with tipo 16 and canal NETIO, then puerto_ip
                ' records the same value as the last message.
                dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Trama & "','16','NETIO','" & replica & "')")
                dbs.Execute("update puerto_ip set estado_netio = 'True', mensaje_netio = '" & Trama & "', conectar_netio = 'False'")
            End If
        Catch ex As Exception
            errors_log(ex.Message, "Receiber - frm_rec_IP3_netio - procesa_evt_netio")
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Builds a new string keeping letters, digits and only the characters listed below, in their
    ''' original order; everything else is dropped. For example, "A'B;C" becomes "ABC", and an empty
    ''' input gives "".
    ''' </summary>
    Private Function valida_code_netio(ByVal trama As String) As String
        Try
            Dim Valor As String = ""
            For f = 1 To trama.Length
                ' Mid returns a one-character string, which is converted to Char for this test.
                If Char.IsLetterOrDigit(Mid(trama, f, 1)) Then
                    Valor = Valor & Mid(trama, f, 1)
                ElseIf Mid(trama, f, 1) = Chr(34) Then
                    Valor = Valor & Mid(trama, f, 1)
                ElseIf Mid(trama, f, 1) = "#" Then
                    Valor = Valor & Mid(trama, f, 1)
                ElseIf Mid(trama, f, 1) = "-" Then
                    Valor = Valor & Mid(trama, f, 1)
                ElseIf Mid(trama, f, 1) = "[" Then
                    Valor = Valor & Mid(trama, f, 1)
                ElseIf Mid(trama, f, 1) = "]" Then
                    Valor = Valor & Mid(trama, f, 1)
                ElseIf Mid(trama, f, 1) = "|" Then
                    Valor = Valor & Mid(trama, f, 1)
                ElseIf Mid(trama, f, 1) = "_" Then
                    Valor = Valor & Mid(trama, f, 1)
                ElseIf Mid(trama, f, 1) = ":" Then
                    Valor = Valor & Mid(trama, f, 1)
                ElseIf Mid(trama, f, 1) = "." Then
                    Valor = Valor & Mid(trama, f, 1)
                ElseIf Mid(trama, f, 1) = Chr(10) Then
                    Valor = Valor & Mid(trama, f, 1)
                ElseIf Mid(trama, f, 1) = Chr(14) Then 'neg salt
                    Valor = Valor & Mid(trama, f, 1)
                ElseIf Mid(trama, f, 1) = Chr(13) Then 'retorno de carro
                    Valor = Valor & Mid(trama, f, 1)
                ElseIf Mid(trama, f, 1) = Chr(20) Then 'signo de parrafo
                    Valor = Valor & Mid(trama, f, 1)
                ElseIf Mid(trama, f, 1) = Chr(32) Then 'espacio en blanco
                    Valor = Valor & Mid(trama, f, 1)
                ElseIf Mid(trama, f, 1) = Chr(64) Then '@
                    Valor = Valor & Mid(trama, f, 1)
                ElseIf Mid(trama, f, 1) = Chr(47) Then
                    Valor = Valor & Mid(trama, f, 1) '/
                ElseIf Mid(trama, f, 1) = Chr(44) Then
                    Valor = Valor & Mid(trama, f, 1) ','
                ElseIf Mid(trama, f, 1) = Chr(40) Then
                    Valor = Valor & Mid(trama, f, 1) '(
                ElseIf Mid(trama, f, 1) = Chr(41) Then
                    Valor = Valor & Mid(trama, f, 1) ')
                ElseIf Mid(trama, f, 1) = Chr(42) Then
                    Valor = Valor & Mid(trama, f, 1) '*
                End If
            Next

            Return Valor

        Catch ex As Exception
            Err.Clear()
            ' On any exception the input is returned unfiltered; a Nothing input fails on Length
            ' and comes back as Nothing.
            Return trama
        End Try

    End Function

    ''' <summary>
    ''' Async Sub, so callers cannot await it. Because the accept loop never ends normally, the
    ''' await below lasts as long as the new listener runs.
    ''' </summary>
    Public Async Sub reiniciar_conexion_rcb_socked_Netio(puerto As Integer)
        Try

            ' Detener el listener existente si está activo
            If Not (listener_Netio Is Nothing) Then
                listener_Netio.Stop()
                listener_Netio = Nothing
            End If

            ' Reiniciar el servidor de forma asíncrona 
            Await IniciarServidorAsync_pm_Netio(puerto)
        Catch ex As Exception
            Err.Clear()
        End Try

    End Sub


    ''' <summary>
    ''' Stores the new listener in the shared field, logs that it is listening, then accepts clients
    ''' forever until AcceptSocketAsync throws.
    ''' </summary>
    Public Async Function IniciarServidorAsync_pm_Netio(puerto As Integer) As Task
        Try
            listener_Netio = New TcpListener(IPAddress.Any, puerto)
            ' The local copy lets the catch below tell whether the shared field still points to
            ' this listener or has been replaced or cleared.
            Dim escucha_Netio As TcpListener = listener_Netio
            listener_Netio.Start()

            Netio_threaf_reg_arch = New Thread(AddressOf registra_fich_netio)
            Netio_threaf_reg_arch.Start("receiber_Netio - " & Format(Now(), "yyyy-MM-dd") & " - " & Format(Now(), "HH:mm:ss") & " - " & "Servidor Netio escuchando")

            Try
                Do While True
                    Dim socket_Netio As Socket = Await escucha_Netio.AcceptSocketAsync()
                    ' Not awaited, so each client is served concurrently while the loop goes back
                    ' to accepting.
                    AtenderClienteAsync_Netio(socket_Netio)
                Loop
            Catch ex As Exception
                'socketexception(a conmocion ,fuerza superior)
                Err.Clear()
                Netio_threaf_reg_arch = New Thread(AddressOf registra_fich_netio)
                Netio_threaf_reg_arch.Start("receiber_Netio - " & Format(Now(), "yyyy-MM-dd") & " - " & Format(Now(), "HH:mm:ss") & " - " & "Servidor Netio Desconectado")
                ' Restarts only when the listener failed on its own; after desconectar (field is
                ' Nothing) or a restart that already replaced it, the two differ and nothing more
                ' happens.
                If escucha_Netio Is listener_Netio Then reiniciar_conexion_rcb_socked_Netio(puerto)
            End Try
        Catch errr As Exception
            ' Reached when creating or starting the listener fails, for example when the port is
            ' already in use; no retry is made.
            Err.Clear()
            eventlog_receiber.WriteEntry("Error Conecte NETIO SOCKET - " & errr.Message)
            errors_log(errr.Message, "Receiber - NETIO SOCKET")
        End Try

    End Function


    ''' <summary>
    ''' Expects a two-element array holding the received text and the client socket. Opens a new
    ''' connection to the relay for every chunk, sends the text, and forwards the single reply back
    ''' to the client. Any failure is swallowed and the counter is left unchanged.
    ''' </summary>
    Private Async Sub responde_ack_netio(valores_netio As Object)
        Dim data As String = valores_netio(0)
        Dim socket_respuesta As Socket = valores_netio(1)


        Try

            Dim tcpClient As New TcpClient()
            ' The port setting is read as a string and converted to Integer implicitly.
            Await tcpClient.ConnectAsync(System.Configuration.ConfigurationManager.AppSettings("netio_relay_host"), System.Configuration.ConfigurationManager.AppSettings("netio_relay_puerto"))
            Dim stream As NetworkStream = tcpClient.GetStream()
            Dim dataBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(data)
            Await stream.WriteAsync(dataBytes, 0, dataBytes.Length)
            Dim buffer As Byte() = New Byte(1024) {}
            ' Only one read is made, so at most 1025 bytes of the reply are forwarded.
            Dim bytesRead As Integer = Await stream.ReadAsync(buffer, 0, buffer.Length)
            Dim response As String = System.Text.Encoding.UTF8.GetString(buffer, 0, bytesRead)
            stream.Close()
            tcpClient.Close()

            Await EnviarTextoAsync_netio(socket_respuesta, response)
            contador_local_Netio += 1

            ' Every 11th successful relay stores an '@' row in receiber_serial, then the count
            ' starts again.
            If contador_local_Netio > 10 Then
                Dim replica As String = "False"
                If Module1.replica = True Then
                    replica = "True"
                End If

                dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('@','16','NETIO','" & replica & "')")
                contador_local_Netio = 0
            End If
        Catch ex As Exception
        End Try


    End Sub
    ''' <summary>
    ''' Reads chunks of up to 1025 bytes and treats each chunk as one message. Text split across two
    ''' receives is processed as two messages. The Using block disposes the socket when the loop
    ''' ends, even if a relay reply is still pending.
    ''' </summary>
    Public Async Function AtenderClienteAsync_Netio(socket_Netio As Socket) As Task
        Dim socket As Socket = socket_Netio
        Dim buffer As Byte() = New Byte(1024) {}
        socket.RemoteEndPoint.ToString()
        Try
            Using socket

                Do
                    Dim bytesReceived As Integer = Await Task.Factory.FromAsync(Of Byte(), Integer, Integer, Integer)(
                                     Function(b, offset, size, cb, state) socket.BeginReceive(b, offset, size, SocketFlags.None, cb, state),
                                     AddressOf socket.EndReceive,
                                     buffer, 0, buffer.Length, Nothing)

                    ' Zero bytes means the client closed the connection.
                    If bytesReceived <> 0 Then
                        Dim received_string As String = Encoding.UTF8.GetString(buffer, 0, bytesReceived)

                        Dim valores_Netio(1) As Object
                        valores_Netio(0) = received_string
                        valores_Netio(1) = socket

                        Netio_thread_respuesta = New Thread(AddressOf responde_ack_netio)
                        Netio_thread_respuesta.Start(valores_Netio)

                        Netio_tread_proceso = New Thread(AddressOf procesa_evt_netio)
                        Netio_tread_proceso.Start(received_string)

                        Netio_threaf_reg_arch = New Thread(AddressOf registra_fich_netio)
                        Netio_threaf_reg_arch.Start("Rcb-Netio - " & Format(Now(), "yyyy-MM-dd") & " - " & Format(Now(), "HH:mm:ss") & " - " & received_string)
                    Else
                        Exit Do
                    End If
                Loop
            End Using
        Catch ex As SocketException When ex.ErrorCode = 10054
            ' 10054 is a connection reset by the peer, which is treated as a normal disconnect and
            ' not logged.
            Err.Clear()
        Catch ex As Exception

            Err.Clear()
            eventlog_receiber.WriteEntry(FormatDateTime(Now(), DateFormat.ShortDate) & " " & FormatDateTime(Now(), DateFormat.LongTime) & " " & ex.Message & " - AtenderClienteAsync_Netio")
            errors_log(ex.Message, "Receiber - NETIO SOCKET - AtenderClienteAsync_Netio")
        End Try

    End Function

    ''' <summary>
    ''' Sends the whole UTF-8 encoded text through the socket's Begin/End send pair wrapped as a
    ''' Task.
    ''' </summary>
    Public Async Function EnviarTextoAsync_netio(socket_Netio As Socket, mensaje_Netio As String) As Task
        Dim socket As Socket = socket_Netio
        Try
            Dim dataBytes As Byte() = Encoding.UTF8.GetBytes(mensaje_Netio) ' Convierte el mensaje en una array de bytes

            Await Task.Factory.FromAsync(Of Byte(), Integer, Integer, Integer)(
                Function(b, offset, size, cb, state) socket.BeginSend(b, offset, size, SocketFlags.None, cb, state),
                AddressOf socket.EndSend,
                dataBytes, 0, dataBytes.Length, Nothing)

            ' contador_netio is reset only after a completed send; a failed send leaves it
            ' unchanged and is logged.
            contador_netio = 0

        Catch ex As Exception
            Err.Clear()
            eventlog_receiber.WriteEntry(FormatDateTime(Now(), DateFormat.ShortDate) & " " & FormatDateTime(Now(), DateFormat.LongTime) & " " & ex.Message & " - EnviarTextoAsync_Netio")
            errors_log(ex.Message, "Receiber - NETIO SOCKET - EnviarTextoAsync_Netio")
        End Try

    End Function

End Class

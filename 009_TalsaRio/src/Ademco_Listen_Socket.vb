' Runs a TCP server that receives text from alarm-panel clients, stores each
' carriage-return-terminated frame in the database and answers every read with an ACK byte.
' IniciarServidorAsync_pm_Ademco_Listen accepts sockets in a loop and hands each one to
' AtenderClienteAsync_Ademco_Listen without awaiting it, so several clients are served at once.
' Each received chunk goes to a new thread running procesa_evento_Ademco_Listen for the database
' work and to another thread running registra_fich_Ademco_Listen for the file log. The listener
' lives in one Shared field, which desconectar and reiniciar_conexion_rcb_socked_Ademco_Listen
' clear so that the accept loop stops without restarting itself.
Imports System.Net
Imports System.Net.Sockets
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Convert
Imports System.IO.Ports
Imports ADODB
Public Class Ademco_Listen_Socket
    ''' <summary>
    ''' Each thread field holds only the most recently started thread of its kind; every new chunk
    ''' overwrites it, and no thread is joined.
    ''' </summary>
    Dim Ademco_Listen_thread_box1 As Thread
    Dim Ademco_Listen_thread_respuesta As Thread
    Dim Ademco_Listen_threaf_reg_arch As Thread
    Dim Ademco_Listen_tread_proceso As Thread
    ''' <summary>
    ''' One chunk counter shared by every client of this instance, used to insert a keep-alive row
    ''' on every eleventh chunk.
    ''' </summary>
    Dim contador_local_ademco_listen As Integer = 0
    ''' <summary>
    ''' Shared, so all instances use one listener; the accept loop compares it with its own copy to
    ''' decide whether to restart.
    ''' </summary>
    Private Shared listener_ademco_Listen As TcpListener

    ''' <summary>
    ''' Runs on its own thread, so the file write never delays the ACK; the text is filtered before
    ''' it is logged.
    ''' </summary>
    Private Sub registra_fich_Ademco_Listen(ByVal data As Object)
        receiber_log(valida_code_Ademco_Listen(data), "Receiver_Ademco_listen")
    End Sub
    ''' <summary>
    ''' Keeps letters, digits (Char.IsLetterOrDigit, so accented letters too) and the listed
    ''' punctuation and control characters, and drops everything else. For example, A'B$1|2 becomes
    ''' AB1|2. The single quote is not in the list, so it never reaches the quoted SQL literals
    ''' below. Mid is 1-based, hence the loop from 1 to Length.
    ''' </summary>
    Private Function valida_code_Ademco_Listen(ByVal trama As String) As String
        Try
            Dim strValue As String = ""
            For i = 1 To trama.Length
                If Char.IsLetterOrDigit(Mid(trama, i, 1)) = True Then
                    strValue = strValue & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(34) Then
                    strValue = strValue & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(35) Then
                    strValue = strValue & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "-" Then
                    strValue = strValue & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "[" Then
                    strValue = strValue & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "]" Then
                    strValue = strValue & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "|" Then
                    strValue = strValue & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "_" Then
                    strValue = strValue & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = ":" Then
                    strValue = strValue & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "." Then
                    strValue = strValue & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(10) Then
                    strValue = strValue & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(14) Then
                    strValue = strValue & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(13) Then
                    strValue = strValue & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(20) Then
                    strValue = strValue & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = " " Then
                    strValue = strValue & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "@" Then
                    strValue = strValue & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "/" Then
                    strValue = strValue & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "," Then
                    strValue = strValue & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "(" Then
                    strValue = strValue & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = ")" Then
                    strValue = strValue & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "*" Then
                    strValue = strValue & Mid(trama, i, 1)
                End If
            Next
            valida_code_Ademco_Listen = strValue
        Catch ex As Exception
            ' On any error the unfiltered input is returned instead of an empty string.
            Err.Clear()
            Return trama
        End Try
    End Function
    ''' <summary>
    ''' Runs on a worker thread per chunk. Frames are cut at each carriage return, with the CR kept
    ''' in the frame. Each frame is inserted into receiber_serial with tipo 2, and puerto_ip is
    ''' updated with it. A chunk with no CR stores nothing.
    ''' </summary>
    Private Sub procesa_evento_Ademco_Listen(ByVal valores_Ademco_Listen As Object)
        Dim valores_Ademco_Listenprocesa As String = CType(valores_Ademco_Listen, String)
        Dim replicatxt As String = "False"
        If replica = True Then
            replicatxt = "True"
        End If
        Try

            ' While registration is not valid, the status row is marked blocked and no frame is
            ' stored.
            If valida_registro = False Then
                Try
                    dbs.Execute("update puerto_ip set estado_Ademco_Listen = 'False', mensaje_Ademco_Listen = 'Registro Tellatra Bloqueado'")
                Catch ex As Exception
                    Err.Clear()
                End Try
                Exit Sub
            End If
            Dim strValue As String = ""
            If InStr(valores_Ademco_Listenprocesa, vbCr) > 0 Then
                Dim offset As Integer = 1
                Dim posicion_Ademco_Listen As Integer = InStr(valores_Ademco_Listenprocesa, vbCr)
                ' Trace for A<CR>B<CR>C<CR>: the first CR is at 2, so A<CR> is cut from 1 for 2
                ' characters. Offset moves to 3 and the CR to 4, which gives B<CR>. The loop stops
                ' at the last CR, 6, because no further CR exists.
                While InStr(posicion_Ademco_Listen + 1, valores_Ademco_Listenprocesa, vbCr) <> 0
                    strValue = Mid(valores_Ademco_Listenprocesa, offset, (posicion_Ademco_Listen + 1) - offset)
                    strValue = valida_code_Ademco_Listen(strValue)
                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & strValue & "','" & 2 & "','ADEMCO LISTEN IP1','" & replicatxt & "')")
                    dbs.Execute("update puerto_ip set estado_ademco_listen = 'True', mensaje_ademco_listen = '" & strValue & "', conectar_ademco_listen = 'False'")
                    offset = posicion_Ademco_Listen + 1
                    posicion_Ademco_Listen = InStr(posicion_Ademco_Listen + 1, valores_Ademco_Listenprocesa, vbCr)
                End While
                ' After the loop no CR follows the current position, so this branch cuts the final
                ' frame, C<CR> in the trace above. Text after the last CR, such as B in A<CR>B, is
                ' not stored.
                If Not InStr(posicion_Ademco_Listen + 1, valores_Ademco_Listenprocesa, vbCr) Then
                    strValue = Mid(valores_Ademco_Listenprocesa, offset, (posicion_Ademco_Listen + 1) - offset)
                    strValue = valida_code_Ademco_Listen(strValue)
                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & strValue & "','" & 2 & "','ADEMCO LISTEN IP1','" & replicatxt & "')")
                    dbs.Execute("update puerto_ip set estado_ademco_listen = 'True', mensaje_ademco_listen = '" & strValue & "', conectar_ademco_listen = 'False'")
                Else
                    strValue = valida_code_Ademco_Listen(strValue)
                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & strValue & "','" & 2 & "','ADEMCO LISTEN IP1','" & replicatxt & "')")
                    dbs.Execute("update puerto_ip set estado_ademco_listen = 'True', mensaje_ademco_listen = '" & strValue & "', conectar_ademco_listen = 'False'")
                End If
            End If
        Catch ex As Exception
            ' An error on any statement abandons the remaining frames of this chunk silently.
            Err.Clear()

        End Try
    End Sub




    ''' <summary>
    ''' Stopping the listener makes the pending AcceptSocketAsync fail. Because the field is set to
    ''' Nothing, the accept loop sees a different listener and does not restart.
    ''' </summary>
    Public Sub desconectar()
        Try
            If listener_ademco_Listen IsNot Nothing Then
                listener_ademco_Listen.Stop()
                listener_ademco_Listen = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Async Sub, so callers cannot await or observe failure. The old listener is stopped first,
    ''' which ends its accept loop without a second restart, and a new one is then started on the
    ''' same port.
    ''' </summary>
    Public Async Sub reiniciar_conexion_rcb_socked_Ademco_Listen(ByVal puerto As Integer)
        Try
            If listener_ademco_Listen IsNot Nothing Then
                listener_ademco_Listen.Stop()
            End If
            listener_ademco_Listen = Nothing
            Await IniciarServidorAsync_pm_Ademco_Listen(puerto)
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Listens on every local interface. Errors while starting the listener, such as a port already
    ''' in use, reach the outer Catch, are logged and are not retried.
    ''' </summary>
    Public Async Function IniciarServidorAsync_pm_Ademco_Listen(puerto As Integer) As Task
        Try
            ' Iniciar el TcpListener
            listener_ademco_Listen = New TcpListener(IPAddress.Any, puerto)
            ' Local copy so the loop keeps using the listener it started even after the Shared
            ' field is replaced or cleared.
            Dim escucha_ademco_Listen As TcpListener = listener_ademco_Listen
            listener_ademco_Listen.Start()

            ' Crear un hilo para registrar el archivo
            Ademco_Listen_threaf_reg_arch = New Thread(AddressOf registra_fich_Ademco_Listen)
            Ademco_Listen_threaf_reg_arch.Start("receiber_Ademco_Listen - " & Format(Now(), "yyyy-MM-dd") & " - " & Format(Now(), "HH:mm:ss") & " - Servidor escuchando")

            Try
                ' Each accepted client is handled without Await, so the loop returns to accepting
                ' at once.
                While True
                    ' Aceptar un cliente de forma asíncrona
                    Dim socket_Ademco_Listen As Socket = Await escucha_ademco_Listen.AcceptSocketAsync()

                    ' Llamar a AtenderClienteAsync de forma asíncrona
                    AtenderClienteAsync_Ademco_Listen(socket_Ademco_Listen)
                End While

            Catch ex As Exception
                Err.Clear()
                ' Crear un hilo para registrar el archivo
                Ademco_Listen_threaf_reg_arch = New Thread(AddressOf registra_fich_Ademco_Listen)
                Ademco_Listen_threaf_reg_arch.Start("receiber_Ademco_Listen - " & Format(Now(), "yyyy-MM-dd") & " - " & Format(Now(), "HH:mm:ss") & " - Servidor  Ademco Listen Desconectado")
                ' Restarts only when no other code has swapped or cleared the listener, which
                ' keeps desconectar and reiniciar from triggering an extra restart.
                If escucha_ademco_Listen Is listener_ademco_Listen Then reiniciar_conexion_rcb_socked_Ademco_Listen(puerto)
            End Try

        Catch ex As Exception
            Err.Clear()
            eventlog_receiber.WriteEntry("Error Conecte ADEMCO SOCKET - " & ex.Message)
            errors_log(ex.Message, "Receiber - ADEMCO SOCKET")
        End Try
    End Function

    ''' <summary>
    ''' Reads until the client closes, processing each read on its own. Nothing is buffered across
    ''' reads, so a frame split over two reads is handled as two separate chunks.
    ''' </summary>
    Public Async Function AtenderClienteAsync_Ademco_Listen(socket_Ademco_Listen As Socket) As Task
        ' In VB the array bound is the upper index, so the buffer holds 1025 bytes.
        Dim data(1024) As Byte
        Dim remoteEndPoint_Ademco_Listen As String = socket_Ademco_Listen.RemoteEndPoint.ToString()
        Try
            ' Leer datos asincrónicamente
            Using stream As Socket = socket_Ademco_Listen
                Dim bytesLeidos As Integer

                While True
                    ' Leer datos asincrónicamente
                    bytesLeidos = Await Task.Factory.FromAsync(Of Byte(), Integer, Integer, Integer)(
                        Function(buffer, offset, size, callback, state) socket_Ademco_Listen.BeginReceive(buffer, offset, size, SocketFlags.None, callback, state),
                        AddressOf socket_Ademco_Listen.EndReceive,
                        data, 0, data.Length, Nothing)

                    ' A zero-byte receive means the peer closed the connection in an orderly way.
                    If bytesLeidos = 0 Then
                        ' El cliente cerró la conexión
                        Exit While
                    Else
                        ' Procesar los datos recibidos
                        Dim request As String = System.Text.Encoding.UTF8.GetString(data, 0, bytesLeidos)

                        Me.Ademco_Listen_tread_proceso = New Thread(AddressOf procesa_evento_Ademco_Listen)
                        Me.Ademco_Listen_tread_proceso.Start(request)

                        Me.Ademco_Listen_thread_box1 = New Thread(AddressOf registra_fich_Ademco_Listen)
                        ' ToUniversalTime followed by ToLocalTime yields local time again. The
                        ' line carries the date twice in two formats and no time of day.
                        Me.Ademco_Listen_thread_box1.Start("Rcb-Ademco - " & Format(Now().ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now().ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & request)

                        Dim mensaje_enviar_Ademco_Listen As String = ""
                        ' ChrW(6) is the ASCII ACK control character, one byte in UTF-8. It is
                        ' sent after every chunk, before the database thread has finished.
                        mensaje_enviar_Ademco_Listen = ChrW(6)
                        ' Enviar mensaje al cliente asincrónicamente
                        Await EnviarTextoAsync_Ademco_Listen(socket_Ademco_Listen, mensaje_enviar_Ademco_Listen)

                        contador_local_ademco_listen += 1

                        ' The check is greater than 10, so the "@" row with tipo 1 is inserted on
                        ' the eleventh chunk counted across all clients, and then the counter
                        ' returns to 0.
                        If contador_local_ademco_listen > 10 Then
                            Dim replicatxt As String = "False"
                            If replica = True Then
                                replicatxt = "True"
                            End If
                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & "@" & "','" & 1 & "','ADEMCO LISTEN','" & replicatxt & "')")
                            contador_local_ademco_listen = 0
                        End If
                    End If
                End While
            End Using

        Catch ex As SocketException When ex.ErrorCode = 10054
            ' Manejar error de socket
            Err.Clear()
            ' Cliente desconectado forzosamente, manejar si es necesario
        Catch ex As Exception
            ' Manejar cualquier otra excepción aquí
            Err.Clear()
            ' Other errors are written both to the event log and to the error log file. The Using
            ' has already closed the socket at this point.
            eventlog_receiber.WriteEntry(FormatDateTime(Now(), DateFormat.ShortDate) & " " & FormatDateTime(Now(), DateFormat.LongTime) & " " & ex.Message & " - AtenderClienteAsync_Ademco_Listen")
            errors_log(ex.Message, "Receiber - ADEMCO SOCKET - AtenderClienteAsync_Ademco_Listen")
        End Try
    End Function

    ''' <summary>
    ''' Wraps BeginSend/EndSend in a Task. Errors are logged and not rethrown, so a failed ACK does
    ''' not end the read loop of the caller.
    ''' </summary>
    Public Async Function EnviarTextoAsync_Ademco_Listen(socket_Ademco_Listen As Socket, mensaje_Ademco_Listen As String) As Task
        Try
            Dim data() As Byte = System.Text.Encoding.UTF8.GetBytes(mensaje_Ademco_Listen)
            ' Resets contador_ademco_listen, a separate counter from contador_local_ademco_listen,
            ' on every send attempt.
            contador_ademco_listen = 0
            Await Task.Factory.FromAsync(Of Byte(), Integer, Integer, Integer)(
                Function(buffer, offset, size, callback, state) socket_Ademco_Listen.BeginSend(buffer, offset, size, SocketFlags.None, callback, state),
                AddressOf socket_Ademco_Listen.EndSend,
                data, 0, data.Length, Nothing)
        Catch ex As Exception
            Err.Clear()
            eventlog_receiber.WriteEntry(FormatDateTime(Now(), DateFormat.ShortDate) & " " & FormatDateTime(Now(), DateFormat.LongTime) & " " & ex.Message & " - EnviarTextoAsync_Ademco_Listen")
            errors_log(ex.Message, "Receiber - ADEMCO SOCKET - EnviarTextoAsync_Ademco_Listen")
        End Try
    End Function

End Class

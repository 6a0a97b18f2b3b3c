' Runs a TCP server on a caller-chosen port that accepts any number of clients, reads raw bytes
' from each, and answers every received chunk with a single Chr(6) byte. Each chunk is decoded as
' UTF-8 and passed to two short-lived threads. One writes a filtered copy to a text log. The other
' splits the chunk on Chr(20) and stores each segment in receiber_serial while updating puerto_ip.
' The listener sits in one Shared field, so desconectar and the restart logic act on whichever
' instance started last; errors are swallowed or logged, not rethrown.
Imports System.Threading
Imports ADODB
Imports System.Drawing
Imports System.Drawing.Printing
Imports Microsoft.Win32
Imports System.Text
Imports System.Linq
Imports System.Math
Imports TalsaRio.Module1
Imports System.Net
Imports System.Net.Sockets

Public Class DSC_Listen_Socket

    Dim DSC_Listen_thread_box1 As Thread
    Dim DSC_Listen_thread_respuesta As Thread
    Dim DSC_Listen_threaf_reg_arch As Thread  'GRABA EN FICHERO STRING RECIBIDO
    Dim DSC_Listen_tread_proceso As Thread
    ''' <summary>
    ''' Counts received chunks across all clients served by this instance;
    ''' AtenderClienteAsync_DSC_Listen resets it to 0 after it passes 10.
    ''' </summary>
    Dim contador_local_dsc_listen As Integer = 0
    ''' <summary>
    ''' Shared, so every instance of the class sees the same listener; the accept loop compares its
    ''' own local copy against this field to decide whether to restart.
    ''' </summary>
    Shared listener_DSC_Listen As TcpListener

    ''' <summary>
    ''' Thread entry point, so the argument arrives as Object and is converted to String on the call
    ''' to valida_code_DSC_listen before logging under the "Receiver_DSC_listen" label.
    ''' </summary>
    Private Sub registra_fich_DSC_Listen(ByVal data As Object)
        receiber_log(valida_code_DSC_listen(data), "Receiver_DSC_listen")
    End Sub

    ''' <summary>
    ''' Builds a copy of the frame that keeps only letters, digits, the listed punctuation and the
    ''' control characters 10, 13, 14, 20 and 32; anything else is dropped. For example
    ''' "A1&lt;tab&gt;#" becomes "A1#".
    ''' </summary>
    Private Function valida_code_DSC_listen(ByVal trama As String) As String
        Try
            Dim resultado_trama As String = ""
            ' Mid is 1-based, so the index runs from 1 to Length inclusive; an empty string skips
            ' the loop and returns "".
            For i As Integer = 1 To trama.Length
                If Char.IsLetterOrDigit(Mid(trama, i, 1)) Then
                    resultado_trama = resultado_trama & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(34) Then
                    resultado_trama = resultado_trama & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "#" Then
                    resultado_trama = resultado_trama & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "-" Then
                    resultado_trama = resultado_trama & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "[" Then
                    resultado_trama = resultado_trama & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "]" Then
                    resultado_trama = resultado_trama & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "|" Then
                    resultado_trama = resultado_trama & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "_" Then
                    resultado_trama = resultado_trama & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = ":" Then
                    resultado_trama = resultado_trama & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "." Then
                    resultado_trama = resultado_trama & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(10) Then
                    resultado_trama = resultado_trama & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(14) Then
                    resultado_trama = resultado_trama & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(13) Then
                    resultado_trama = resultado_trama & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(20) Then
                    resultado_trama = resultado_trama & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(32) Then
                    resultado_trama = resultado_trama & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "@" Then
                    resultado_trama = resultado_trama & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "/" Then
                    resultado_trama = resultado_trama & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "," Then
                    resultado_trama = resultado_trama & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "(" Then
                    resultado_trama = resultado_trama & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = ")" Then
                    resultado_trama = resultado_trama & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "*" Then
                    resultado_trama = resultado_trama & Mid(trama, i, 1)
                End If
            Next
            ' -------------------------------------------------------------------------------------------------
            Return resultado_trama
        Catch ex As Exception
            ' Any failure, such as a Nothing input throwing on trama.Length, returns the input
            ' unchanged instead of a filtered copy.
            Err.Clear()
            Return trama
        End Try
    End Function

    ''' <summary>
    ''' Stores one frame as a receiber_serial row with tipo '1' and canal 'IP3', then records the
    ''' same frame as the last IP3 message in puerto_ip.
    ''' </summary>
    Private Sub graba_trama_DSC_listen(ByVal trama As String, ByVal replica As String)
        Dim cmd_insert As New ADODB.Command
        cmd_insert.ActiveConnection = dbs
        cmd_insert.CommandText = "insert into receiber_serial (trama,tipo,canal,replica) values (?,'1','IP3',?)"
        ' The declared parameter size is at least 1, so an empty frame or replica string still
        ' gets a positive length.
        cmd_insert.Parameters.Append(cmd_insert.CreateParameter("trama", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Max(trama.Length, 1), trama))
        cmd_insert.Parameters.Append(cmd_insert.CreateParameter("replica", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Max(replica.Length, 1), replica))
        cmd_insert.Execute()

        Dim cmd_update As New ADODB.Command
        cmd_update.ActiveConnection = dbs
        ' There is no WHERE clause, so every row of puerto_ip receives the status, message and
        ' conectar values.
        cmd_update.CommandText = "update puerto_ip set estado_ip3 = 'True', mensaje_ip3 = ?, conectar_ip3 = 'False'"
        cmd_update.Parameters.Append(cmd_update.CreateParameter("mensaje", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Max(trama.Length, 1), trama))
        cmd_update.Execute()
    End Sub

    ''' <summary>
    ''' Thread entry point that turns one received chunk into database rows, one per
    ''' Chr(20)-terminated segment.
    ''' </summary>
    Private Sub procesa_evento_DSC_listen(ByVal valores_pm As Object)
        'ASCII 10 LF 
        'ASCII 13 Cr Retorno
        Try

            ' When registration is not valid, only a status message is written to puerto_ip and
            ' nothing from the chunk is stored.
            If valida_registro = False Then
                Try
                    dbs.Execute("update puerto_ip set estado2 = 'False', mensaje2 = 'Registro Tellatra Bloqueado'")
                Catch ex As Exception
                    Err.Clear()
                End Try
                Exit Sub
            End If

            Dim event_id As String = CType(valores_pm, String)
            Dim trama_completa As String
            Dim inicio_trama, fin_trama As Integer
            Dim replica As String = "False"

            ' A chunk with no Chr(20) is not stored in the database at all; it still reaches the
            ' text log through the separate logging thread.
            If InStr(event_id, Chr(20)) > 0 Then
                trama_completa = ""
                inicio_trama = 1
                fin_trama = InStr(event_id, Chr(20))

                ' The module-level replica flag is turned into the text "True" or "False" once and
                ' reused for every segment of this chunk.
                If Module1.replica = True Then
                    replica = "True"
                End If

                ' Each pass stores the segment from inicio_trama through the Chr(20) at fin_trama,
                ' inclusive. For "A<20>B<20>": the first Chr(20) is at 2 and the next at 4, so
                ' "A<20>" is stored and inicio becomes 3, fin becomes 4. No Chr(20) follows 4, so
                ' the loop ends.
                Do While InStr(fin_trama + 1, event_id, Chr(20)) <> 0
                    trama_completa = Mid(event_id, inicio_trama, (fin_trama + 1) - inicio_trama)
                    trama_completa = valida_code_DSC_listen(trama_completa)
                    graba_trama_DSC_listen(trama_completa, replica)
                    inicio_trama = fin_trama + 1
                    fin_trama = InStr(fin_trama + 1, event_id, Chr(20))
                Loop

                ' The loop only exits when no Chr(20) follows fin_trama, so InStr returns 0 here.
                ' This block then stores the segment ending at the last Chr(20), which is "B<20>"
                ' in the example above.
                If Not InStr(fin_trama + 1, event_id, Chr(20)) Then
                    'muestra ultima trama de la cadena
                    trama_completa = Mid(event_id, inicio_trama, (fin_trama + 1) - inicio_trama)
                    trama_completa = valida_code_DSC_listen(trama_completa)
                    graba_trama_DSC_listen(trama_completa, replica)
                Else
                    'una sola trama
                    trama_completa = event_id
                    trama_completa = valida_code_DSC_listen(trama_completa)
                    graba_trama_DSC_listen(trama_completa, replica)
                End If
            End If
        Catch ex As Exception
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Stopping the listener makes the pending accept in IniciarServidorAsync_pm_DSC_Listen throw.
    ''' Because the field is then Nothing, the identity check there fails and no restart follows.
    ''' </summary>
    Public Sub desconectar()
        Try
            If Not listener_DSC_Listen Is Nothing Then
                listener_DSC_Listen.Stop()
                listener_DSC_Listen = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ' -------------------------------------------------------------------------------------------------
    ' -------------------------------------------------------------------------------------------------
    Public Async Sub reiniciar_rcb_socked_DSC_Listen(puerto As Integer)
        ' Async Sub, so callers cannot await it and any failure is swallowed here.
        Try
            If listener_DSC_Listen IsNot Nothing Then
                listener_DSC_Listen.Stop()
            End If
            ' Clearing the field before the new listener is built means the old accept loop's
            ' identity check fails, whether its catch runs before or after the replacement is
            ' assigned. This prevents two restarts.
            listener_DSC_Listen = Nothing
            Await IniciarServidorAsync_pm_DSC_Listen(puerto)
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Binds to every local address on the port. If Start fails, for example because the port is in
    ''' use, only the outer catch logs the error and no retry happens.
    ''' </summary>
    Public Async Function IniciarServidorAsync_pm_DSC_Listen(puerto As Integer) As Task
        Try
            listener_DSC_Listen = New TcpListener(IPAddress.Any, puerto)
            ' The local copy remembers which listener this loop owns, so a later restart or stop
            ' can be told apart from a failure of this listener.
            Dim escucha_DSC_Listen As TcpListener = listener_DSC_Listen
            listener_DSC_Listen.Start()
            DSC_Listen_threaf_reg_arch = New Thread(AddressOf registra_fich_DSC_Listen)
            DSC_Listen_threaf_reg_arch.Start("receiber_IP3 - " & Format(Now(), "yyyy-MM-dd") & " - " & Format(Now(), "HH:mm:ss") & " - Servidor escuchando")
            Try
                Do
                    Dim socket_DSC_Listen = Await escucha_DSC_Listen.AcceptSocketAsync()
                    ' Not awaited, so each client is served concurrently while this loop goes back
                    ' to accepting the next connection.
                    AtenderClienteAsync_DSC_Listen(socket_DSC_Listen)
                Loop
            Catch ex As Exception
                Err.Clear()
                DSC_Listen_threaf_reg_arch = New Thread(AddressOf registra_fich_DSC_Listen)
                DSC_Listen_threaf_reg_arch.Start("receiber_IP3 - " & Format(Now(), "yyyy-MM-dd") & " - " & Format(Now(), "HH:mm:ss") & " - Servidor Desconectado")
                ' If accepting fails, the listener is rebuilt on the same port through
                ' reiniciar_rcb_socked_DSC_Listen, unless desconectar stopped it.
                If escucha_DSC_Listen Is listener_DSC_Listen Then reiniciar_rcb_socked_DSC_Listen(puerto)
            End Try
        Catch ex As Exception
            ' Writes to both the Windows event log and the application error log.
            Err.Clear()
            eventlog_receiber.WriteEntry("Error Conecte IP3 SOCKET - " & ex.Message)
            errors_log(ex.Message, "Receiber - IP3 SOCKET")
        End Try
    End Function

    ''' <summary>
    ''' Serves one connection until the peer closes it or a socket error occurs; the Using block
    ''' disposes the socket on every exit path.
    ''' </summary>
    Public Async Function AtenderClienteAsync_DSC_Listen(socket_DSC_Listen As Socket) As Task
        Try
            ' VB array bounds are inclusive, so this buffer holds 1025 bytes and each receive
            ' reads at most that many.
            Dim buffer(1024) As Byte
            Dim bytesRead As Integer
            Dim mensaje As String
            Dim remoteEndPoint As EndPoint = socket_DSC_Listen.RemoteEndPoint

            Using client = socket_DSC_Listen
                Do While True
                    ' Wraps the Begin/End receive pair in a Task so the loop can await it without
                    ' blocking a thread.
                    bytesRead = Await Task.Factory.FromAsync(Of Byte(), Integer, Integer, Integer)(
                        Function(buf As Byte(), offset As Integer, size As Integer, cb As AsyncCallback, state As Object) socket_DSC_Listen.BeginReceive(buf, offset, size, SocketFlags.None, cb, state),
                        AddressOf socket_DSC_Listen.EndReceive, buffer, 0, buffer.Length, Nothing)
                    ' Zero bytes means the peer closed the connection gracefully.
                    If bytesRead = 0 Then Exit Do ' Si no hay datos, salir del bucle
                    ' Each receive is decoded on its own, so a frame or multibyte character split
                    ' across two receives is handled as two separate messages.
                    mensaje = Encoding.UTF8.GetString(buffer, 0, bytesRead)
                    ' A new thread is started for every chunk and never joined, so chunks can
                    ' reach the database in a different order than they arrived.
                    DSC_Listen_tread_proceso = New Thread(AddressOf procesa_evento_DSC_listen)
                    DSC_Listen_tread_proceso.Start(mensaje)
                    DSC_Listen_threaf_reg_arch = New Thread(AddressOf registra_fich_DSC_Listen)
                    DSC_Listen_threaf_reg_arch.Start("receiber_IP3 - " & Format(Now(), "yyyy-MM-dd") & " - " & Format(Now(), "HH:mm:ss") & " - " & mensaje)
                    ' Responder al cliente (envío de ACK asíncrono)
                    Await EnviarTextoAsync_DSC_Listen(socket_DSC_Listen, Chr(6))
                    ' Counter example: it reaches 11 on the eleventh chunk, which writes one '@'
                    ' row with canal 'SIA' and resets the counter to 0.
                    contador_local_dsc_listen = contador_local_dsc_listen + 1
                    If contador_local_dsc_listen > 10 Then
                        Dim replica = "False"
                        If Module1.replica = True Then
                            replica = "True"
                        End If
                        dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('@','" & 1 & "','SIA','" & replica & "')")
                        contador_local_dsc_listen = 0
                    End If
                Loop
            End Using
        Catch ex As SocketException When ex.ErrorCode = 10054
            Err.Clear()
        Catch ex As Exception
            Err.Clear()
            eventlog_receiber.WriteEntry(FormatDateTime(Now(), DateFormat.ShortDate) & " " & FormatDateTime(Now(), vbLongTime) & " " & ex.Message & " - AtenderClienteAsync_DSC_Listen")
            errors_log(ex.Message, "Receiber - IP3 SOCKET - AtenderClienteAsync_DSC_Listen")
        End Try

    End Function

    ''' <summary>
    ''' Sends the whole string as UTF-8. Failures are only logged, so the caller's receive loop
    ''' keeps running.
    ''' </summary>
    Public Async Function EnviarTextoAsync_DSC_Listen(socket_DSC_Listen As Socket, mensaje As String) As Task
        ' Envío de ACK asíncrono
        Try
            Dim datos As Byte() = Encoding.UTF8.GetBytes(mensaje)
            ' The module-level contador_ip3 is reset to 0 on every send attempt, before the send
            ' itself.
            contador_ip3 = 0
            Await Task.Factory.FromAsync(Of Byte(), Integer, Integer, Integer)(
                Function(buf As Byte(), offset As Integer, size As Integer, cb As AsyncCallback, state As Object) socket_DSC_Listen.BeginSend(buf, offset, size, SocketFlags.None, cb, state),
                AddressOf socket_DSC_Listen.EndSend, datos, 0, datos.Length, Nothing)
        Catch ex As Exception
            Err.Clear()
            eventlog_receiber.WriteEntry(FormatDateTime(Now(), DateFormat.ShortDate) & " " & FormatDateTime(Now(), vbLongTime) & " " & ex.Message & " - EnviarTextoAsync_DSC_Listen")
            errors_log(ex.Message, "Receiber - IP3 SOCKET - EnviarTextoAsync_DSC_Listen")
        End Try
    End Function

End Class

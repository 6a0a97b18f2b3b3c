' Runs a TCP server that receives SIA-style frames from socket clients and stores each event in
' the database. Each accepted client is served concurrently by AtenderClienteAsync_pm. For each
' received chunk it starts one thread that splits the text on DC4 characters, filters the
' characters and inserts the events. It starts a second thread that writes the raw text to the
' receiver log, then replies with an ACK byte. The shared listener_pm decides whether a failed
' accept loop restarts itself: desconectar and reiniciar_conexion_rcb_PM_socked replace or clear
' it, which stops the old loop from restarting.
Imports System.Net
Imports System.Net.Sockets

Public Class pm_Socket
    Private pm_thread_box1 As Threading.Thread
    Private pm_thread_respuesta As Threading.Thread
    Private pm_threaf_reg_arch As Threading.Thread 'hilo de registro de eventos de archivo
    Private pm_tread_proceso As Threading.Thread 'hilo para validar el eventos
    Private contador_local_pm As Integer = 0 'contador de Actividad del receiber sia
    ''' <summary>
    ''' Shared by every instance of the class, so desconectar on any instance stops the one server;
    ''' the accept loop compares against it to detect replacement.
    ''' </summary>
    Private Shared listener_pm As TcpListener

    ''' <summary>
    ''' Thread entry point, so the parameter is Object; the text is filtered the same way as stored
    ''' frames before it reaches receiber_log.
    ''' </summary>
    Private Sub registra_fich_pm(ByVal data As Object)
        'Metodo para regitrar el evento
        receiber_log(valida_code_SIA_pm(data), "Receiver_PM")
    End Sub

    ''' <summary>
    ''' Keeps letters, digits and the whitelisted punctuation and control characters, and drops the
    ''' rest. For example "A$B|C" becomes "AB|C". DC4 is kept, so the frame terminators survive
    ''' filtering.
    ''' </summary>
    Private Function valida_code_SIA_pm(ByVal trama As String) As String
        'Metodo para validar los caracteres especiales
        Try
            Dim trama_temp As String = ""
            For i As Integer = 1 To trama.Length
                ' Mid is 1-based, matching the loop bounds; its one-character string is converted
                ' to the Char that IsLetterOrDigit needs, which also accepts non-ASCII letters.
                If Char.IsLetterOrDigit(Mid(trama, i, 1)) Then
                    trama_temp = trama_temp & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(34) Then '"
                    trama_temp = trama_temp & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "#" Then '#
                    trama_temp = trama_temp & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "-" Then '-
                    trama_temp = trama_temp & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "[" Then '[
                    trama_temp = trama_temp & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "]" Then ']
                    trama_temp = trama_temp & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "|" Then '|
                    trama_temp = trama_temp & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "_" Then '_
                    trama_temp = trama_temp & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = ":" Then ':
                    trama_temp = trama_temp & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "." Then '.
                    trama_temp = trama_temp & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(10) Then  'LF
                    trama_temp = trama_temp & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(14) Then  'SO
                    trama_temp = trama_temp & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(13) Then  ' CR
                    trama_temp = trama_temp & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(20) Then  ' DC4
                    trama_temp = trama_temp & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = " " Then  'Espacio
                    trama_temp = trama_temp & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "@" Then  '@
                    trama_temp = trama_temp & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "/" Then  '/
                    trama_temp = trama_temp & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "," Then  ','
                    trama_temp = trama_temp & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "(" Then  '('
                    trama_temp = trama_temp & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = ")" Then  ')'
                    trama_temp = trama_temp & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "*" Then  '*'
                    trama_temp = trama_temp & Mid(trama, i, 1)
                End If

            Next
            Return trama_temp
        Catch ex As Exception
            Err.Clear()
            ' On any failure, such as a Nothing input whose Length throws, the input is returned
            ' unfiltered.
            Return trama
        End Try
    End Function

    ''' <summary>
    ''' Stores one event and then marks the PM channel as receiving. Callers pass only "True" or
    ''' "False" as replica_local, because it is concatenated into the SQL text.
    ''' </summary>
    Private Sub registra_trama_sia_pm(ByVal trama As String, ByVal replica_local As String)
        'Metodo para guardar la trama y actualizar el estado del canal
        Dim cmd_insert As New ADODB.Command
        cmd_insert.ActiveConnection = dbs
        cmd_insert.CommandText = "insert into receiber_serial (trama,tipo,canal,replica) values (?,'" & 15 & "','PM','" & replica_local & "')"
        ' The declared size is at least 1, so an event that filtering emptied still gets a valid
        ' varchar parameter.
        cmd_insert.Parameters.Append(cmd_insert.CreateParameter("trama", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(trama.Length, 1), trama))
        cmd_insert.Execute()
        Dim cmd_update As New ADODB.Command
        cmd_update.ActiveConnection = dbs
        ' There is no WHERE clause, so every row of puerto_ip gets the latest frame and the
        ' connected state.
        cmd_update.CommandText = "update puerto_ip set estado_pm = 'True', mensaje_pm = ?, conectar_pm = 'False'"
        cmd_update.Parameters.Append(cmd_update.CreateParameter("mensaje_pm", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(trama.Length, 1), trama))
        cmd_update.Execute()
    End Sub

    ''' <summary>
    ''' Runs on its own thread per received chunk, so errors here only lose that chunk's events and
    ''' never reach the socket loop.
    ''' </summary>
    Private Sub procesa_evento_sia_pm(ByVal valores_pm As Object)
        'Metodo para procesar el evento
        Try
            Dim trama_pm As String = valores_pm
            ' When registration is not valid, only the status row is updated and nothing from the
            ' chunk is stored.
            If valida_registro = False Then
                Try
                    'No hay registro o esta bloqueado
                    dbs.Execute("update puerto_ip set estado_pm = 'False', mensaje_pm = 'Registro Tellatra Bloqueado'")
                Catch ex As Exception
                    Err.Clear()
                End Try
                Exit Sub
            End If
            'validar que hay mas de un evento en la traza
            If InStr(trama_pm, Chr(20)) > 0 Then
                Dim trama_tem_local As String = ""
                Dim inicio_local As Integer = 1
                Dim fin_local As Integer = InStr(trama_pm, Chr(20))
                Dim replica_local As String = "False"
                If replica = True Then replica_local = "True"
                ' Each pass stores the segment from inicio_local through the DC4 at fin_local, so
                ' segments keep their terminator. Trace "A<DC4>B<DC4>": fin_local=2, the next DC4
                ' is at 4, "A<DC4>" is stored, inicio_local=3, fin_local=4, and the search from 5
                ' returns 0, ending the loop.
                While InStr(fin_local + 1, trama_pm, Chr(20)) <> 0
                    trama_tem_local = Mid(trama_pm, inicio_local, fin_local + 1 - inicio_local)
                    trama_tem_local = valida_code_SIA_pm(trama_tem_local)
                    registra_trama_sia_pm(trama_tem_local, replica_local)
                    inicio_local = fin_local + 1
                    fin_local = InStr(fin_local + 1, trama_pm, Chr(20))
                End While
                ' Not on InStr's Integer result is bitwise, so this test holds after the loop. In
                ' the trace above it stores Mid(trama, 3, 2) = "B<DC4>".
                If Not InStr(fin_local + 1, trama_pm, Chr(20)) Then
                    'si hay mas caracteres luego del utimo DC4
                    trama_tem_local = Mid(trama_pm, inicio_local, fin_local + 1 - inicio_local)
                    trama_tem_local = valida_code_SIA_pm(trama_tem_local)
                    registra_trama_sia_pm(trama_tem_local, replica_local)
                Else ' si solo hay un dc4
                    trama_tem_local = trama_pm
                    trama_tem_local = valida_code_SIA_pm(trama_tem_local)
                    registra_trama_sia_pm(trama_tem_local, replica_local)
                End If

            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Stopping makes the pending AcceptSocketAsync throw. Because listener_pm is then Nothing, the
    ''' accept loop does not restart.
    ''' </summary>
    Public Sub desconectar()
        Try
            If Not listener_pm Is Nothing Then
                listener_pm.Stop()
                listener_pm = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Async Sub, so callers cannot await it; the listener is cleared before the new one is created
    ''' so the old loop's catch sees a different listener and does not restart a second time.
    ''' </summary>
    Public Async Sub reiniciar_conexion_rcb_PM_socked(puerto As Integer)
        Try
            'desconectar
            If Not listener_pm Is Nothing Then
                listener_pm.Stop()
            End If
            listener_pm = Nothing
            Await IniciarServidorAsync_pm(puerto)
        Catch ex As Exception
            Err.Clear()
        End Try

        Return
    End Sub

    ''' <summary>
    ''' A failure to start, such as the port already in use, reaches the outer catch and is only
    ''' logged, with no retry.
    ''' </summary>
    Public Async Function IniciarServidorAsync_pm(puerto As Integer) As Task
        Try
            Dim cliente As Socket
            listener_pm = New TcpListener(IPAddress.Any, puerto)
            ' A local copy of the listener this loop owns, compared later with listener_pm to tell
            ' a fault from a deliberate stop or replacement.
            Dim escucha_pm As TcpListener = listener_pm
            listener_pm.Start()
            pm_threaf_reg_arch = New Threading.Thread(AddressOf registra_fich_pm)
            pm_threaf_reg_arch.Start("Rcb-pm - " & Format(Now(), "yyyy-MM-dd") & " - " & Format(Now, "HH:mm:ss") & " - Servidor escuchando")
            Try
                While True
                    cliente = Await escucha_pm.AcceptSocketAsync()
                    ' Not awaited, so the loop goes straight back to accepting while each client
                    ' is served concurrently.
                    AtenderClienteAsync_pm(cliente)
                End While
            Catch ex As Exception
                Err.Clear()
                pm_threaf_reg_arch = New Threading.Thread(AddressOf registra_fich_pm)
                pm_threaf_reg_arch.Start("Rcb-pm - " & Format(Now(), "yyyy-MM-dd") & " - " & Format(Now, "HH:mm:ss") & " - Servidor Desconectado")
                ' Restarts only when no one replaced or cleared the shared listener since this
                ' loop began.
                If escucha_pm Is listener_pm Then reiniciar_conexion_rcb_PM_socked(puerto)
            End Try
        Catch ex As Exception
            Err.Clear()
            eventlog_receiber.WriteEntry("Error Conecte PM SOCKET - " & ex.Message)
            errors_log(ex.Message, "Receiber - PM SOCKET")
        End Try
    End Function

    ''' <summary>
    ''' Serves one client until it closes or fails; leaving the Using block, including through Exit
    ''' Function, disposes the socket.
    ''' </summary>
    Public Async Function AtenderClienteAsync_pm(socket As Socket) As Task
        ' A VB array bound, so the buffer holds 1025 bytes and one receive returns at most that
        ' many.
        Dim buffer(1024) As Byte
        socket.RemoteEndPoint.ToString()
        Try
            Using socket ' Nos aseguramos de eliminar el socket
                Do
                    ' Recibir datos
                    Dim bytesRecibidos = Await Task.Factory.FromAsync(
                        Function(b As Byte(), offset As Integer, size As Integer, cb As AsyncCallback, state As Object) socket.BeginReceive(b, offset, size, SocketFlags.None, cb, state),
                        AddressOf socket.EndReceive, buffer, 0, buffer.Length, Nothing)
                    ' A zero-byte receive means the peer closed the connection.
                    If bytesRecibidos = 0 Then Exit Function 'cierra el socket si se reciben 0 bytes
                    ' Each chunk is decoded and handled on its own, so one frame split across two
                    ' receives reaches procesa_evento_sia_pm as two messages.
                    Dim mensaje = System.Text.Encoding.UTF8.GetString(buffer, 0, bytesRecibidos)
                    ' The storage thread and the logging thread run independently, so their order
                    ' is not fixed, and the fields holding the threads are overwritten for each
                    ' chunk.
                    pm_tread_proceso = New Threading.Thread(AddressOf procesa_evento_sia_pm)
                    pm_tread_proceso.Start(mensaje)
                    pm_threaf_reg_arch = New Threading.Thread(AddressOf registra_fich_pm)
                    pm_threaf_reg_arch.Start("Rcb-PM - " & Format(Now(), "yyyy-MM-dd") & " - " & Format(Now, "HH:mm:ss") & " - " & mensaje)
                    ' Responder al cliente
                    Await EnviarTextoAsync_pm(socket, Chr(6))
                    contador_local_pm += 1
                    ' The counter is per instance and is shared by all clients served by it. On
                    ' the 11th message it becomes 11, and a "@" row is inserted on the SIA channel
                    ' before it resets to 0.
                    If contador_local_pm > 10 Then
                        Dim replica_local As String = "False"
                        If replica = True Then replica_local = "True"
                        dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & "@" & "','" & 1 & "','" & "SIA" & "','" & replica_local & "')")
                        contador_local_pm = 0
                    End If
                Loop
            End Using
        Catch ex As SocketException When ex.ErrorCode = 10054
            Err.Clear()
        Catch ex As Exception
            Err.Clear()
            eventlog_receiber.WriteEntry(FormatDateTime(Now(), DateFormat.ShortDate) & " " & FormatDateTime(Now(), DateFormat.LongTime) & " " & ex.Message & " - AtenderClienteAsync_pm")
            errors_log(ex.Message, "Receiber - PM SOCKET - AtenderClienteAsync_pm")
        End Try
    End Function

    ''' <summary>
    ''' Send errors are logged and swallowed, so the receive loop goes on after a failed ACK.
    ''' </summary>
    Private Async Function EnviarTextoAsync_pm(socket As Socket, mensaje As String) As Task
        Try
            Dim buffer = System.Text.Encoding.UTF8.GetBytes(mensaje)
            Await Task.Factory.FromAsync(
                Function(b As Byte(), offset As Integer, size As Integer, cb As AsyncCallback, state As Object) socket.BeginSend(b, offset, size, SocketFlags.None, cb, state),
                AddressOf socket.EndSend, buffer, 0, buffer.Length, Nothing)
            ' Resets contador_pm, a counter separate from contador_local_pm, only after a send
            ' succeeds.
            contador_pm = 0
        Catch ex As Exception
            Err.Clear()
            eventlog_receiber.WriteEntry(FormatDateTime(Now(), DateFormat.ShortDate) & " " & FormatDateTime(Now(), DateFormat.LongTime) & " " & ex.Message & " - EnviarTextoAsync_pm")
            errors_log(ex.Message, "Receiber - PM SOCKET - EnviarTextoAsync_pm")
        End Try
    End Function
End Class

Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' TCP listeners of the SIA DC7 (SIA_Socket), AJAX (SIA_Ajax_Socket) and Risco (Risco_Socket) receivers, started by
''' inicia_sia_socket/inicia_ajax_socket/inicia_risco_socket and stopped by desconectar from carga_ip and OnStop.
''' They follow the shape of pm_Socket and
''' DSC_Listen_Socket, with the frame path of the serial handlers: SIA frames end in Chr(19); one whose [ ] are two or
''' fewer apart is a heartbeat and only answered, any other is stored as tipo 7; each frame is answered with
''' trama_sia1. Risco frames are SurGard frames (Chr(20), tipo 1) and each read is answered with Chr(6), as on the DSC
''' listener. Status goes to puerto_ip estado_/mensaje_/conectar_ sia|ajax|risco, the log to the databases
''' Receiver_sia, Receiver_ajax and Receiver_Risco that 011's Frm_hst_receivers reads.
''' </summary>
Public Class SIA_Socket
    Private Shared listeners As New Collections.Concurrent.ConcurrentDictionary(Of String, TcpListener)
    Protected canal As String = "SIA"
    Protected columna As String = "sia"
    Protected base_log As String = "Receiver_sia"
    Protected fin_trama As String = Chr(19)
    Protected tipo As String = "7"
    Private contador_local As Integer = 0

    Private Sub registra_fich(ByVal data As Object)
        receiber_log(valida_code_s1(data), base_log)
    End Sub

    Private Sub registra(ByVal texto As String)
        Dim hilo As New Threading.Thread(AddressOf registra_fich)
        hilo.Start(canal & " - " & Format(Now(), "yyyy-MM-dd") & " - " & Format(Now(), "HH:mm:ss") & " - " & texto)
    End Sub

    Public Sub desconectar()
        Dim escucha As TcpListener = Nothing
        If listeners.TryRemove(canal, escucha) Then escucha.Stop()
    End Sub

    Public Function IniciarServidorAsync_sia(puerto As Integer) As Task
        Return IniciarServidorAsync(puerto)
    End Function

    Protected Async Function IniciarServidorAsync(puerto As Integer) As Task
        Try
            Dim escucha As New TcpListener(IPAddress.Any, puerto)
            listeners(canal) = escucha
            escucha.Start()
            registra("Servidor escuchando")
            Try
                Do
                    AtenderClienteAsync(Await escucha.AcceptSocketAsync())
                Loop
            Catch ex As Exception
                registra("Servidor Desconectado")
                ' A listener stopped by desconectar stays stopped; one that failed by itself listens again.
                Dim actual As TcpListener = Nothing
                If listeners.TryGetValue(canal, actual) AndAlso actual Is escucha Then
                    escucha.Stop()
                    IniciarServidorAsync(puerto)
                End If
            End Try
        Catch ex As Exception
            eventlog_receiber.WriteEntry("Error Conecte " & canal & " SOCKET - " & ex.Message)
            errors_log(ex.Message, "Receiber - " & canal & " SOCKET")
        End Try
    End Function

    Private Async Function AtenderClienteAsync(socket As Socket) As Task
        Dim buffer(1024) As Byte
        Try
            Using socket
                Do
                    Dim bytesRecibidos = Await Task.Factory.FromAsync(
                        Function(b As Byte(), offset As Integer, size As Integer, cb As AsyncCallback, state As Object) socket.BeginReceive(b, offset, size, SocketFlags.None, cb, state),
                        AddressOf socket.EndReceive, buffer, 0, buffer.Length, Nothing)
                    If bytesRecibidos = 0 Then Exit Function
                    Dim mensaje As String = System.Text.Encoding.UTF8.GetString(buffer, 0, bytesRecibidos)
                    registra(mensaje)
                    Dim respuesta As String = procesa_evento(mensaje)
                    If tipo = "1" Then respuesta = Chr(6)
                    If respuesta <> "" Then Await EnviarTextoAsync(socket, respuesta)
                    contador_local += 1
                    If contador_local > 10 Then
                        ejecuta_comando("insert into receiber_serial (trama,tipo,canal,replica) values (?,?,?,?)", "@", tipo, canal, If(replica, "True", "False"))
                        contador_local = 0
                    End If
                Loop
            End Using
        Catch ex As SocketException When ex.ErrorCode = SocketError.ConnectionReset
            Err.Clear()
        Catch ex As Exception
            eventlog_receiber.WriteEntry(FormatDateTime(Now(), DateFormat.ShortDate) & " " & FormatDateTime(Now(), DateFormat.LongTime) & " " & ex.Message & " - AtenderClienteAsync " & canal)
            errors_log(ex.Message, "Receiber - " & canal & " SOCKET - AtenderClienteAsync")
        End Try
    End Function

    ''' <summary>
    ''' Stores every frame of one read that ends in fin_trama (text after the last one is dropped, as on the other
    ''' listeners) and returns the SIA replies of those frames.
    ''' </summary>
    Private Function procesa_evento(ByVal mensaje As String) As String
        Dim respuesta As String = ""
        Try
            If valida_registro = False Then
                dbs.Execute("update puerto_ip set estado_" & columna & " = 'False', mensaje_" & columna & " = 'Registro Tellatra Bloqueado'")
                Return respuesta
            End If
            Dim partes As String() = Split(mensaje, fin_trama)
            For i As Integer = 0 To partes.Length - 2
                Dim trama As String = partes(i) & fin_trama
                If tipo = "7" Then respuesta &= trama_sia1(trama)
                If tipo = "1" OrElse Not trama_sia(trama) Then
                    trama = valida_code_s1(trama)
                    ejecuta_comando("insert into receiber_serial (trama,tipo,canal,replica) values (?,?,?,?)", trama, tipo, canal, If(replica, "True", "False"))
                    ejecuta_comando("update puerto_ip set estado_" & columna & " = 'True', mensaje_" & columna & " = ?, conectar_" & columna & " = 'False'", trama)
                End If
            Next
        Catch ex As Exception
            errors_log(ex.Message, "Receiber - " & canal & " SOCKET - procesa_evento")
        End Try
        Return respuesta
    End Function

    Private Sub ejecuta_comando(ByVal sql As String, ByVal ParamArray valores() As String)
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
        Next
        cmd.Execute()
    End Sub

    Private Async Function EnviarTextoAsync(socket As Socket, mensaje As String) As Task
        Try
            Dim datos = System.Text.Encoding.UTF8.GetBytes(mensaje)
            Await Task.Factory.FromAsync(
                Function(b As Byte(), offset As Integer, size As Integer, cb As AsyncCallback, state As Object) socket.BeginSend(b, offset, size, SocketFlags.None, cb, state),
                AddressOf socket.EndSend, datos, 0, datos.Length, Nothing)
            Select Case canal
                Case "SIA" : contador_sia = 0
                Case "AJAX" : contador_SIA_ajax = 0
                Case "RISCO" : contador_risco = 0
            End Select
        Catch ex As Exception
            eventlog_receiber.WriteEntry(FormatDateTime(Now(), DateFormat.ShortDate) & " " & FormatDateTime(Now(), DateFormat.LongTime) & " " & ex.Message & " - EnviarTextoAsync " & canal)
            errors_log(ex.Message, "Receiber - " & canal & " SOCKET - EnviarTextoAsync")
        End Try
    End Function
End Class

Public Class SIA_Ajax_Socket
    Inherits SIA_Socket

    Public Sub New()
        canal = "AJAX" : columna = "ajax" : base_log = "Receiver_ajax"
    End Sub

    Public Function IniciarServidorAsync_sia_Ajax(puerto As Integer) As Task
        Return IniciarServidorAsync(puerto)
    End Function
End Class

Public Class Risco_Socket
    Inherits SIA_Socket

    Public Sub New()
        canal = "RISCO" : columna = "risco" : base_log = "Receiver_Risco" : fin_trama = Chr(20) : tipo = "1"
    End Sub

    Public Function IniciarServidorAsync_risco(puerto As Integer) As Task
        Return IniciarServidorAsync(puerto)
    End Function
End Class

' Stand-in for the HexideSockets library's TCP server (HexideSockets.socketServer), which can't be had: the members the
' GPS receiver (005) calls. Listen(slots, port, address) accepts up to "slots" clients, each in a slot Sock 0..slots-1.
' Every chunk a client sends is raised twice: as IncomingData with one character per byte (ISO-8859-1), then as
' IncomingDataBin with the bytes. Send(Sock, String) sends one byte per character, Send(Sock, Byte()) the bytes.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Namespace HexideSockets

    Public Class socketServer
        Public Event IncomingData(ByVal Sock As Integer, ByRef Data As String)
        Public Event IncomingDataBin(ByVal Sock As Integer, ByRef Data As Byte())
        Public Event Connected(ByVal Sock As Integer, ByVal RemoteAddress As String)
        Public Event ConnectionError(ByVal Sock As Integer, ByVal Message As String)
        Public Event ConnectionRefused(ByVal Message As String)
        Public Event Disconnected(ByVal Sock As Integer)
        Public Event DisconnectError(ByVal Sock As Integer, ByVal Message As String)
        Public Event IncomingDataError(ByVal Sock As Integer, ByVal Message As String)
        Public Event ListenError(ByVal Message As String)
        Public Event SendDataError(ByVal Sock As Integer, ByVal Message As String)

        Private Shared ReadOnly latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)
        Private listener As TcpListener
        Private clientes() As TcpClient = New TcpClient() {}

        ' Starts listening on the port (all addresses when LocalAddress is Nothing); errors are raised as ListenError.
        Public Sub Listen(ByVal Connections As Integer, ByVal Port As Integer, ByVal LocalAddress As IPAddress)
            Try
                ReDim clientes(Connections - 1)
                listener = New TcpListener(If(LocalAddress, IPAddress.Any), Port)
                listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
                listener.Start(Connections)
                Dim hilo As New Thread(AddressOf Aceptar) With {.IsBackground = True}
                hilo.Start(listener)
            Catch ex As Exception
                RaiseEvent ListenError(ex.Message)
            End Try
        End Sub

        ' Stops accepting; with CloseConnections the open client connections are closed too.
        Public Sub stopListen(ByVal CloseConnections As Boolean)
            Dim escucha As TcpListener = listener
            listener = Nothing
            If escucha IsNot Nothing Then escucha.Stop()
            If CloseConnections Then
                For Sock As Integer = 0 To clientes.Length - 1
                    Cerrar(Sock)
                Next
            End If
        End Sub

        Public Sub Send(ByVal Sock As Integer, ByVal Data As String)
            Send(Sock, latin1.GetBytes(Data))
        End Sub

        Public Sub Send(ByVal Sock As Integer, ByVal Data As Byte())
            Try
                clientes(Sock).GetStream().Write(Data, 0, Data.Length)
            Catch ex As Exception
                RaiseEvent SendDataError(Sock, ex.Message)
            End Try
        End Sub

        Private Sub Aceptar(ByVal escucha As Object)
            Dim servidor As TcpListener = CType(escucha, TcpListener)
            While True
                Dim cliente As TcpClient
                Try
                    cliente = servidor.AcceptTcpClient()
                Catch ex As Exception
                    ' Stop() ends the wait with an exception: that is no error.
                    If listener Is servidor Then RaiseEvent ConnectionError(-1, ex.Message)
                    Exit Sub
                End Try
                Dim Sock As Integer = -1
                SyncLock clientes
                    Sock = Array.IndexOf(clientes, Nothing)
                    If Sock >= 0 Then clientes(Sock) = cliente
                End SyncLock
                If Sock < 0 Then
                    RaiseEvent ConnectionRefused("No free socket for " & cliente.Client.RemoteEndPoint.ToString())
                    cliente.Close()
                Else
                    RaiseEvent Connected(Sock, CType(cliente.Client.RemoteEndPoint, IPEndPoint).Address.ToString())
                    Dim hilo As New Thread(AddressOf Recibir) With {.IsBackground = True}
                    hilo.Start(Sock)
                End If
            End While
        End Sub

        Private Sub Recibir(ByVal dato As Object)
            Dim Sock As Integer = CInt(dato)
            Dim cliente As TcpClient = clientes(Sock)
            Dim buffer(8191) As Byte
            Try
                While True
                    Dim leidos As Integer = cliente.GetStream().Read(buffer, 0, buffer.Length)
                    If leidos = 0 Then Exit While
                    Dim bytes(leidos - 1) As Byte
                    Array.Copy(buffer, bytes, leidos)
                    Dim cadena As String = latin1.GetString(bytes)
                    RaiseEvent IncomingData(Sock, cadena)
                    RaiseEvent IncomingDataBin(Sock, bytes)
                End While
            Catch ex As Exception
                ' A connection closed by stopListen or Cerrar ends the read: no error then.
                If clientes(Sock) Is cliente Then RaiseEvent IncomingDataError(Sock, ex.Message)
            End Try
            If clientes(Sock) Is cliente Then
                Cerrar(Sock)
            End If
        End Sub

        ' Closes the connection in the slot, frees the slot and raises Disconnected.
        Private Sub Cerrar(ByVal Sock As Integer)
            Dim cliente As TcpClient
            SyncLock clientes
                cliente = clientes(Sock)
                clientes(Sock) = Nothing
            End SyncLock
            If cliente Is Nothing Then Exit Sub
            Try
                cliente.Close()
            Catch ex As Exception
                RaiseEvent DisconnectError(Sock, ex.Message)
            End Try
            RaiseEvent Disconnected(Sock)
        End Sub
    End Class

End Namespace

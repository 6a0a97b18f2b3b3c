''' <summary>
''' Groups a remote endpoint, a byte buffer and a UDP client into one value.
''' </summary>
Public Structure ContenedorHilo
    Public EndPoint As System.Net.IPEndPoint
    Public Buffer As Byte()
    Public Cliente As System.Net.Sockets.UdpClient
End Structure

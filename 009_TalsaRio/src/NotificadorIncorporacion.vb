' Declares per-instance fields for a UDP listener: the client, its local endpoint, a thread, a
' byte buffer, and text fields for sender, receiver, names, email and related ids. It also binds
' the ShellExecuteA entry point of shell32.dll.
Imports System.Net.Sockets
Imports System.Net
Imports System.Threading
Imports System.IO
Imports System.Data.SqlClient

Public Class NotificadorIncorporacion
    Dim socket As UdpClient
    Dim IpLocal As IPEndPoint
    Dim threadd As Thread
    ''' <summary>
    ''' VB array bounds are inclusive, so this buffer holds 4097 bytes.
    ''' </summary>
    Dim buffer(4096) As Byte
    Dim emisor As String
    Dim receptor As String
    Dim apellido As String
    Dim nombre As String
    Dim email As String
    Dim idIncorporacion As String
    Dim justificador As String

    Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal _
   hwnd As Long, ByVal Operation As String, ByVal Filename As String, _
   Optional ByVal Parameters As String = vbNullString, Optional ByVal _
   Directory As String = vbNullString, Optional ByVal WindowStyle As Long = 1) _
   As Long
End Class

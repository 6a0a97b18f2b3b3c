' Stand-in for the station's photo server (port 8031) that frm_cam_list reads: GET /images/<path> answers the file
' <folder>/<path> (404 when there is none). Usage: ImageServer.exe <port> <folder>.
Imports System.IO
Imports System.Net

Module ImageServer
    Sub Main(args As String())
        Dim carpeta As String = Path.GetFullPath(args(1))
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://*:" & args(0) & "/images/")
        listener.Start()
        While True
            Dim context As HttpListenerContext = listener.GetContext()
            Dim archivo As String = Path.GetFullPath(Path.Combine(carpeta, Uri.UnescapeDataString(context.Request.Url.AbsolutePath.Substring("/images/".Length))))
            If archivo.StartsWith(carpeta) AndAlso File.Exists(archivo) Then
                Dim bytes As Byte() = File.ReadAllBytes(archivo)
                context.Response.ContentLength64 = bytes.Length
                context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            Else
                context.Response.StatusCode = 404
            End If
            context.Response.Close()
        End While
    End Sub
End Module

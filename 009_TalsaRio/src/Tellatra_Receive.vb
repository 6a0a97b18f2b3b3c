' Runs a UDP listener on port 11000 that handles one datagram per thread. Inicializar binds the
' shared socket and calls Recibir. Each Recibir call receives a datagram, acts on it, echoes it to
' the sender and starts a new thread running Recibir on the same client. PA messages go to
' Impresor, which writes a timestamped file, opens it in Notepad and calls RegistrarRunas. An EXIT
' datagram ends the chain.
Imports System.IO
Imports System.Threading
Imports System.Text
Imports System.Net.Sockets
Imports System.Net
Imports System.Data.SqlClient

Public Class Tellatra_Receive

    Public Shared socket As UdpClient
    Public Shared IpLocal As IPEndPoint
    Public Shared threadd As Thread
    Dim buffer(4096) As Byte
    Property emisor As String
    Dim receptor As String
    Property apellido As String
    Property nombre As String
    Property email As String
    Property idIncorporacion As String
    Property justificador As String
    Dim Fecha As Date


    Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal _
   hWnd As Long, ByVal Operation As String, ByVal Filename As String, _
   Optional ByVal Parameters As String = vbNullString, Optional ByVal _
   Directory As String = vbNullString, Optional ByVal WindowStyle As Long = 1) _
   As Long



    Public Sub Inicializar()
        Thread.CurrentThread.IsBackground = True
        Try


            Dim root As String = Directory.GetCurrentDirectory

            Directory.CreateDirectory(root + "\receive\")
            ' Any failure from here on, such as port 11000 already being bound, is discarded by
            ' the empty catch, and no receive loop starts.
            socket = New UdpClient(11000)
            Recibir(socket)
        Catch ex As Exception

        End Try

    End Sub

    Public Sub Recibir(ByVal ar As UdpClient)
        Dim recibido As Boolean = False
        Dim siguienteIniciado As Boolean = False
        Try
            Thread.CurrentThread.IsBackground = True
            Dim Remoto As IPEndPoint = New IPEndPoint(IPAddress.Any, IpLocal.Port)
            ' Blocks until a datagram arrives, then overwrites Remoto with the sender's address,
            ' which the echo below replies to.
            Dim datos As Byte() = ar.Receive(Remoto)
            recibido = True
            Dim f As Integer = 0

            ' SequenceEqual compares the Byte() elements with default equality, which for arrays
            ' is reference equality, so distinct arrays with equal contents compare unequal.
            Dim tokenComprobador = Function(p1 As IEnumerable(Of Byte()), p2 As IEnumerable(Of Byte())) As Boolean
                                       For Each b In p1
                                       Next
                                       For Each c In p2
                                       Next
                                       Return p1.SequenceEqual(p2)
                                   End Function
            Dim tok As IEnumerable(Of ContenedorHilo)
            Dim tokenop As Func(Of IEnumerable(Of String)) = Function() As IEnumerable(Of String)

                                                                 Return LeerDocumento("C:\TELLATRA\token.tellatra")

                                                             End Function



            '--detección de EXIT, si viene: sale.

            Dim exit2() As Byte = Encoding.UTF8.GetBytes("EXIT")
            Dim exit3 As String = Encoding.UTF8.GetString(datos)
            ' Only a datagram that decodes to exactly EXIT matches, so trailing bytes such as a
            ' newline fall through; the Return skips both the echo and the next receive.
            If exit3 = "EXIT" Then
                Me.Dispose()
                Me.Close()
                Return
            End If


            'c-- detección de tellatra


            Dim tellatra3 As String = Encoding.UTF8.GetString(datos)

            If tellatra3.Contains("TELLATRA") Then


                Dim separador() As String = {"/"}

                Dim arrSplit As String() = tellatra3.Split(separador, StringSplitOptions.RemoveEmptyEntries)

                For i As Integer = 0 To arrSplit.Length - 1
                    f = f + 1
                Next

                ' f ends equal to arrSplit.Length, and empty entries are removed.
                ' TELLATRA/PA/1/N/A/5/e/x/J/y/z has 11 parts and passes, but the same text with
                ' one field left empty has 10 and is ignored.
                If f = 11 Then

                    ' Positions read are 1 command, 2 person id, 3 nombre, 4 apellido, 5
                    ' idIncorporacion, 6 email and 8 justificador; positions 0, 7, 9 and 10 are
                    ' not read.
                    Dim comando As String = Trim(arrSplit(1))
                    Dim idPersona As String = Trim(arrSplit(2))
                    apellido = Trim(arrSplit(4))
                    nombre = Trim(arrSplit(3))
                    idIncorporacion = Trim(arrSplit(5))
                    justificador = Trim(arrSplit(8))
                    email = Trim(arrSplit(6))
                    Fecha = Date.Now.ToString

                    '-- aquí el mensaje en txt.
                    Select Case comando
                        'ARMA

                        Case "PA"
                            Impresor(tellatra3, apellido, nombre, idIncorporacion, justificador)
                            'CursoNivelB
                        Case "CNB"

                        Case "NOTIFICA"
                            ' Rewrites only the text later handed to registrarLog, in a
                            ' ¨-separated PA layout with fixed trailing fields; no file is written
                            ' for this command.
                            Dim linea As String = "TELLATRA¨PA¨" & idPersona & "¨" & nombre & "¨" & apellido & "¨" & idIncorporacion & "¨" & email & "¨" & justificador & "¨1-Laura-Gomez¨Axioma¨NOTIFICACION¨ENTER"
                            tellatra3 = linea
                    End Select
                End If
            End If


            ' Echoes the original bytes, not any rewritten text, back to the sender.
            Dim s As Integer = ar.Send(datos, datos.Length, Remoto)

            ' Recibir serves a single datagram, so this thread continues the loop; setting
            ' siguienteIniciado right after keeps the catch from starting a second one.
            threadd = New Thread(AddressOf Recibir)
            threadd.Start(ar)
            siguienteIniciado = True

            Dim strData As String = System.Text.Encoding.UTF8.GetString(datos)

            registrarLog(Fecha, tellatra3, receptor, emisor)


        Catch ex As Exception
            eventlog_receiber.WriteEntry("Error Recibir Tellatra_Receive : " & ex.Message)
            ' Restarts listening only when no successor exists yet and the client and its socket
            ' are still present. The failure must also have come after a datagram arrived or be a
            ' SocketException, so other failures before receipt end the loop.
            If Not siguienteIniciado AndAlso ar IsNot Nothing AndAlso ar.Client IsNot Nothing AndAlso (recibido OrElse TypeOf ex Is SocketException) Then
                threadd = New Thread(AddressOf Recibir)
                threadd.Start(ar)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Exceptions while opening or writing the file are not caught here and reach Recibir's catch;
    ''' only closing, launching Notepad and RegistrarRunas are guarded below.
    ''' </summary>
    Public Sub Impresor(ByVal strData As String, ByVal apellido As String, ByVal nombre As String, ByVal idIncorporacion As String, ByVal justificador As String)

        Dim FechaAux As Date = Date.Now.ToString
        Dim data As [Byte]() = System.Text.Encoding.UTF8.GetBytes(strData)
        Dim carpeta As String = "C:\TELLATRA\receiveTellatra\"
        ' The name is yyyyMMdd-HHmmss-apellido-nombre.txt with invalid file-name characters turned
        ' into underscores, so a surname X:Y becomes X_Y.
        Dim nombreArchivo As String = Format(FechaAux, "yyyyMMdd") & "-" & Format(FechaAux, "HHmmss") & "-" & ParteNombreArchivo(apellido) & "-" & ParteNombreArchivo(nombre) & ".txt"
        Dim processStartInfo As ProcessStartInfo = New ProcessStartInfo("notepad.exe", carpeta + nombreArchivo)

        Dim fs As New FileStream(carpeta + nombreArchivo, FileMode.OpenOrCreate)
        ' Write the data to the file, byte by byte.

        For i As Integer = 0 To data.Length - 1
            fs.WriteByte(data(i))
        Next i
        ' Set the stream position to the beginning of the file.

        fs.Seek(0, SeekOrigin.Begin)
        ' Read the data back.
        For i As Integer = 0 To fs.Length - 1
            Console.Write(fs.ReadByte())

        Next i
        Try
            fs.Close()
            Dim process As Process = New Process()
            process.StartInfo = processStartInfo
            process.Start()
            process.Dispose()
            processStartInfo = Nothing

            RegistrarRunas(carpeta + nombreArchivo, idIncorporacion, justificador)

        Catch ex As Exception
            eventlog_receiber.WriteEntry("Error Impresor Tellatra_Receive : " & ex.Message)
        End Try
    End Sub

    Private Shared Function ParteNombreArchivo(ByVal texto As String) As String
        If texto Is Nothing Then Return String.Empty
        For Each c As Char In Path.GetInvalidFileNameChars()
            texto = texto.Replace(c, "_"c)
        Next
        Return texto
    End Function
End Class

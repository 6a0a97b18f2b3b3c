' Runs a TCP listener for SkyPatrol GPS units and turns each binary report into a text frame
' stored in the receiber_serial table. escuchar reads the port from the first row of
' rst_rec_ip_ebs, builds a new socketServer, attaches the handlers below to its events, starts
' listening and records the state in puerto_ip_gps.estado_sky. Binary reports go through
' handleServerIncomingDataBin, which drops the first two bytes, decodes the rest with SkyPatrol,
' looks up the tag in tag_gprs, inserts the frame, logs it through graba_file and answers on the
' same socket. ServerOn_sky is shared by escuchar, the listen-error handler and
' reiniciar_conexion_rcb_sky, which stops the current server before calling escuchar again.
Imports ADODB
Imports System.Net.Sockets
Imports System.IO
Imports System.Threading

Module receiber_sky

    '    '```````````````````````````````````````````````````````````````````````````````````````````````````````````''
    '    '`````````````````````````````````````````RECEIBIR  DATOS DE EQUIPO GPS```````````````````````''
    '    '```````````````````````````````````````````````````````````````````````````````````````````````````````````''


    ' //**************************************************************************************************************
    ' // Configuraciones para el servidor SOCKETS
    ' //**************************************************************************************************************

    Friend Server_sky As New HexideSockets.socketServer   ' Facilitar Create an instance of the socketServer object.
    ''' <summary>
    ''' Set True by escuchar just before the handlers are attached, and cleared by a listen error or
    ''' a restart; while it is True and a server exists, escuchar returns early, and the binary
    ''' handler sends its reply only while it is True.
    ''' </summary>
    Friend ServerOn_sky As Boolean = False                ' Booleano que indica que el servidor está montado.

#Region "Definitions"   ' Establecer Las posibles variables y constantes necesarias.''

    ''' <summary>
    ''' One slot per socket index, sized by escuchar to 64 entries (0 to 63) before listening; the
    ''' connect and disconnect handlers set and clear the slot for the socket number the server
    ''' reports.
    ''' </summary>
    Private InUse_sky() As Boolean                        ' Position indicators for establised client connections.
    Private thread_box1 As Thread
#End Region


    Private trama_xml As String = ""


    ''' <summary>
    ''' Plain text from any socket is only appended to the daily log file; empty strings are
    ''' ignored, and nothing is written to the database or sent back.
    ''' </summary>
    Private Sub handleServerIncomingData(ByVal Sock As Integer, ByRef Data As String)
        Try

            If Data.Length > 0 Then
                graba_file(Data.ToString)
            End If

        Catch ex As Exception
            eventlog_Ip_Gps.WriteEntry("Servicios Receiber IP Gps Sky - handleServerIncomingData - " & ex.Message)
            errors_log(ex.Message, "Servicios Receiber IP Gps Sky - handleServerIncomingData")
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Handles one binary report: the array loses its first two bytes and is decoded, then matched
    ''' against tag_gprs; on a match the frame is stored, logged and acknowledged on the same
    ''' socket.
    ''' </summary>
    Private Sub handleServerIncomingDataBin(ByVal Sock As Integer, ByRef Data As Byte())
        Try

            If Data.Length > 0 Then

                Dim data2() As Byte = New Byte() {}
                Dim posicion As Long = 0

                ' Copies the bytes from index 2 onward into data2, growing it one element at a
                ' time; a 6-byte input leaves data2 holding bytes 2 to 5 (4 bytes), and an input
                ' of two bytes or fewer leaves it empty.
                For Each Dato As Byte In Data

                    If posicion > 1 Then

                        ReDim Preserve data2(posicion - 2)
                        data2(posicion - 2) = Data(posicion)

                    End If

                    posicion += 1

                Next

                ' Data is ByRef, so the caller's array is replaced by the trimmed copy as well.
                Data = data2

                Dim envio_registro As New SkyPatrol.registro

                Dim eventos_sky As New SkyPatrol(Data)

                eventos_sky.Decodificar()
                envio_registro = eventos_sky.Registro_Vehiculo

                ' A report that decodes without a vehicle id is dropped without logging or reply.
                If Not envio_registro.Id_Vehiculo Is Nothing Then

                    Dim rst_Tag_Gprs As New Recordset
                    ' Single quotes in the id are doubled so it stays inside the SQL string
                    ' literal.
                    rst_Tag_Gprs.Open("select * from tag_gprs where tag = '" & Replace(envio_registro.Id_Vehiculo, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                    If Not rst_Tag_Gprs.EOF Then

                        Dim trama_sky As String = "S011[#"

                        Dim cuenta As String

                        ' A null or empty cuenta_mst falls back to the account "0000".
                        If Not IsDBNull(rst_Tag_Gprs.Fields("cuenta_mst").Value) Then

                            If rst_Tag_Gprs.Fields("cuenta_mst").Value.ToString <> "" Then
                                cuenta = rst_Tag_Gprs.Fields("cuenta_mst").Value.ToString
                            Else
                                cuenta = "0000"

                            End If

                        Else
                            cuenta = "0000"

                        End If

                        trama_sky = trama_sky & cuenta & "|Nda"

                        Dim Fecha_Venezuela, Hora_Venezuela, Fecha, Hora, Latitud, Longitud As String

                        ' Both values come from the machine's local clock; the short date string
                        ' is parsed back with CDate and re-formatted, so this relies on the
                        ' current culture reading its own short date format.
                        Fecha_Venezuela = Format(CDate(FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortDate)), "dd-MM-yy")
                        Hora_Venezuela = Format(CDate(Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")), "HH:mm:ss")

                        trama_sky = trama_sky & Fecha_Venezuela & "ti" & Hora_Venezuela

                        ' Only the date comes from the decoded report; the time placed next to it
                        ' is again the local time of reception.
                        Fecha = Format(envio_registro.Fecha, "yyyyMMdd")
                        Hora = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                        Latitud = envio_registro.Latitud.a
                        Longitud = envio_registro.Longitud.a

                        ' For account 1234 the frame reads
                        ' S011[#1234|Nda<dd-MM-yy>ti<HH:mm:ss>(<yyyyMMdd> <HH:mm:ss> <lat>
                        ' <lon>)/pi001] followed by character 0x14.
                        trama_sky = trama_sky & "(" & Fecha & " " & Hora & " " & Latitud & " " & Longitud & ")"
                        trama_sky &= "/pi001]" & Chr(&H14)

                        ' The global replica flag is stored as the text 'True' or 'False' in the
                        ' replica column.
                        Dim rpl As String = "False"

                        If replica Then

                            rpl = "True"

                        End If

                        ' Stored with tipo 9 and canal SKY; quotes inside the frame are doubled so
                        ' the whole frame stays inside the literal.
                        dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(trama_sky, "'", "''") & "','9','SKY','" & rpl & "')")

                        graba_file(envio_registro.Id_Vehiculo.ToString & " - " & trama_sky)

                        'Enviar trama de confirmacion

                        If Not Server_sky Is Nothing AndAlso ServerOn_sky Then
                            ' A fixed seven-element reply is sent on the socket the report came
                            ' from, and contador_sky is reset only when this reply is sent.
                            Dim Response() As Byte = {"&H00", "&H0A", "&H01", "&H00", "&H41", "&H43", "&H4B"}
                            Server_sky.Send(Sock, Response)

                            contador_sky = 0
                        End If

                    Else

                        ' Unknown tag: only the id is logged, with no database row and no reply.
                        graba_file(envio_registro.Id_Vehiculo.ToString)

                    End If

                End If

            End If

        Catch ex As Exception
            eventlog_Ip_Gps.WriteEntry("Servicios Receiber IP Gps Sky - handleServerIncomingDataBin - " & ex.Message)
            errors_log(ex.Message, "Servicios Receiber IP Gps Sky - handleServerIncomingDataBin")
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Appends one line, prefixed with the local date and time, to a per-day file named
    ''' ddMMyyyy.txt under the home drive, creating the folder on first use; the writer is opened
    ''' and closed on every call, and any failure is logged instead of thrown.
    ''' </summary>
    Private Sub graba_file(ByVal mensaje As String)
        Try

            If Not Directory.Exists(Environ("homedrive") & "\tellatra_temp\hst_receiber_sky") Then
                Directory.CreateDirectory(Environ("homedrive") & "\tellatra_temp\hst_receiber_sky")
            End If

            Dim strFichero As String = Environ("homedrive") & "\tellatra_temp\hst_receiber_sky\" & Format(Now.ToUniversalTime.ToLocalTime, "ddMMyyyy") & ".txt"
            Dim objEscribir As StreamWriter = New StreamWriter(strFichero, True)

            objEscribir.WriteLine(Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " " & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " " & mensaje)
            objEscribir.Close()
            objEscribir = Nothing

        Catch ex As Exception
            eventlog_Ip_Gps.WriteEntry("Servicios Receiber IP Gps Sky - graba_file - " & ex.Message)
            errors_log(ex.Message, "Servicios Receiber IP Gps Sky - graba_file")
            Err.Clear()
        End Try
    End Sub

    '```````````````````````````````````````````````````````````````````````````````````````````````````````''
    '``````````````````````````````````````````````ESCUCHAR`````````````````````````````````````````````''
    '```````````````````````````````````````````````````````````````````````````````````````````````````````''
    Friend Sub escuchar()
        ' Marks the port as down first, then reloads rst_rec_ip_ebs and reads puerto_sky from its
        ' first row; with no rows or an empty port no server is started and estado_sky stays
        ' 'False'.
        Try

            dbs.Execute("update puerto_ip_gps set estado_sky = 'False'")
            rst_rec_ip_ebs.Requery()

            If Not rst_rec_ip_ebs.EOF Then

                rst_rec_ip_ebs.MoveFirst()

                If Not IsDBNull(rst_rec_ip_ebs.Fields("puerto_sky").Value) And rst_rec_ip_ebs.Fields("puerto_sky").Value.ToString <> "" Then

                    ' A new server object is built when none exists or the current one is not
                    ' marked on; if one is already on, the method returns at once.
                    If Server_sky Is Nothing Then
                        Server_sky = New HexideSockets.socketServer
                    ElseIf ServerOn_sky = False Then
                        Server_sky = New HexideSockets.socketServer
                    Else
                        Exit Sub
                    End If

                    ServerOn_sky = True
                    ' Create events for the server object.

                    AddHandler Server_sky.IncomingData, AddressOf handleServerIncomingData
                    ' Handlers are attached to each newly built server, so every restart wires the
                    ' fresh instance.
                    AddHandler Server_sky.IncomingDataBin, AddressOf handleServerIncomingDataBin
                    AddHandler Server_sky.Connected, AddressOf handleServerConnected
                    AddHandler Server_sky.ConnectionError, AddressOf handleServerConnectionError
                    AddHandler Server_sky.ConnectionRefused, AddressOf handleServerConnectionRefused
                    AddHandler Server_sky.Disconnected, AddressOf handleServerDisconnected
                    AddHandler Server_sky.DisconnectError, AddressOf handleServerDisconnectError
                    AddHandler Server_sky.IncomingDataError, AddressOf handleServerIncomingDataError
                    AddHandler Server_sky.ListenError, AddressOf handleServerListenError
                    AddHandler Server_sky.SendDataError, AddressOf handleServerSendDataError

                    ' Establish the server.
                    ReDim InUse_sky(63)
                    ' Pending Connections, Port
                    Server_sky.Listen(64, CInt(rst_rec_ip_ebs.Fields("puerto_sky").Value.ToString), Nothing)
                    ' Reached only when Listen returns without throwing; an exception there skips
                    ' this update, leaving estado_sky 'False' while ServerOn_sky is already True.
                    dbs.Execute("update puerto_ip_gps set estado_sky = 'True'")

                    eventlog_Ip_Gps.WriteEntry("Now serving.")
                End If

            End If


        Catch ex As Exception
            eventlog_Ip_Gps.WriteEntry("Servicios Receiber IP Gps Sky - escuchar - " & ex.Message)
            errors_log(ex.Message, "Servicios Receiber IP Gps Sky - escuchar")
            Err.Clear()
        End Try
    End Sub


    Friend Sub handleServerConnected(ByVal Sock As Integer, ByVal RemoteAddress As String)
        ' Display and activate an established connection.
        eventlog_Ip_Gps.WriteEntry("Servicios Receiber IP Gps Sky - handleServerConnected - Connection from " & RemoteAddress & " to socket space " & Sock & ".")
        ' Marks the socket's slot in InUse_sky; a socket number outside 0 to 63 raises an
        ' IndexOutOfRangeException here.
        InUse_sky(Sock) = True
    End Sub

    Private Sub handleServerConnectionRefused(ByVal Message As String)
        ' Display rejected connections.
        eventlog_Ip_Gps.WriteEntry("Servicios Receiber IP Gps Sky - handleServerConnectionRefused " & Message)
    End Sub

    Friend Sub handleServerDisconnected(ByVal Sock As Integer)
        ' Display and deactivate dropped connections.
        eventlog_Ip_Gps.WriteEntry("Servicios Receiber IP Gps Sky - handleServerDisconnected - Socket " & Sock & ":  Disconnected.")
        ' Clears the slot set by handleServerConnected for the same socket number.
        InUse_sky(Sock) = False
    End Sub
    Private Sub handleServerConnectionError(ByVal Sock As Integer, ByVal Message As String)
        ' Display connection errors.
        eventlog_Ip_Gps.WriteEntry("Servicios Receiber IP Gps Sky - handleServerConnectionError - Socket " & Sock & ":  " & Message)
    End Sub
    Private Sub handleServerDisconnectError(ByVal Sock As Integer, ByVal Message As String)
        ' Display disconnection errors.
        eventlog_Ip_Gps.WriteEntry("Servicios Receiber IP Gps Sky - handleServerDisconnectError - Socket " & Sock & ":  " & Message)
    End Sub
    Private Sub handleServerIncomingDataError(ByVal Sock As Integer, ByVal Message As String)
        ' Display socket receipt errors.
        eventlog_Ip_Gps.WriteEntry("Servicios Receiber IP Gps Sky - handleServerIncomingDataError - Socket " & Sock & ":  " & Message)
    End Sub
    Private Sub handleServerListenError(ByVal Message As String)
        ' Display errors that occur while listening for connection.
        eventlog_Ip_Gps.WriteEntry("Servicios Receiber IP Gps Sky - handleServerListenError - Error:  " & Message)
        ' Clearing the flag lets the next escuchar or restart build a new server instead of
        ' returning early.
        ServerOn_sky = False
    End Sub
    Private Sub handleServerSendDataError(ByVal Sock As Integer, ByVal Message As String)
        ' Display socket send errors.
        eventlog_Ip_Gps.WriteEntry("Servicios Receiber IP Gps Sky - handleServerSendDataError - Socket " & Sock & ":  " & Message)
    End Sub

    ''' <summary>
    ''' Stops the server if it is marked on, then starts again through escuchar; because
    ''' ServerOn_sky is False by then, escuchar builds a fresh socketServer. Errors here go only to
    ''' errors_log, not to the event log.
    ''' </summary>
    Friend Sub reiniciar_conexion_rcb_sky()

        Try
            If ServerOn_sky Then

                Server_sky.stopListen(True)
                ServerOn_sky = False

            End If

            escuchar()

        Catch ex As Exception

            errors_log(ex.Message, "Servicio ReceiberIPGPS - receiber_SKY - reiniciar_conexion_rcb_SKY")
            Err.Clear()

        End Try
    End Sub

End Module

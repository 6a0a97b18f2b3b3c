' Receives data from EBS devices over a TCP socket server and stores each frame in the
' receiber_serial table and in a daily text log. escuchar reads the port from rst_rec_ip_ebs,
' builds the server, wires the event handlers and starts listening, and reiniciar_conexion_rcb_ebs
' stops the server and calls escuchar again. A chunk that contains Chr(20) is split into
' Chr(20)-terminated frames and acknowledged with Chr(6). Any other chunk is buffered per socket
' until "</packet" arrives. Then each "<msg .../>" element is rewritten into a Chr(20)-terminated
' frame, and the packet is confirmed with a commit reply that carries its sq value.
Option Strict Off
Option Explicit On
Imports System.Text.Encoding
Imports System.IO
Imports ADODB
Imports System.ServiceProcess
Imports System.Configuration.Install

Module receiber_ebs

#Region "EBS"


    ''' <summary>
    ''' Shared server instance. escuchar replaces it whenever it is missing or not running, so
    ''' handlers are always attached to the instance that is listening.
    ''' </summary>
    Friend Server_ebs As New HexideSockets.socketServer
    ''' <summary>
    ''' Set to True by escuchar before Listen and back to False by handleServerListenError or
    ''' reiniciar_conexion_rcb_ebs. While it is True, escuchar returns without creating a second
    ''' server, and replies are only sent when it is True.
    ''' </summary>
    Friend ServerOn_ebs As Boolean = False
    ''' <summary>
    ''' One flag per socket slot, sized to 64 entries (0 to 63) by escuchar, set on connect and
    ''' cleared on disconnect.
    ''' </summary>
    Friend InUse_ebs() As Boolean

#Region "EBS"

    Private Const tram_blank = "@    " & Chr(20)
    ''' <summary>
    ''' Per-socket buffer for XML data that has not yet reached "&lt;/packet". It has 64 slots
    ''' indexed by Sock, so a socket number above 63 raises an index error that is caught and logged
    ''' by the handler.
    ''' </summary>
    Private trama_xml(63) As String

    ''' <summary>
    ''' Called by the socket server for each received chunk. Chr(20) selects the terminated-frame
    ''' path, and its absence selects the buffered XML path.
    ''' </summary>
    Private Sub handleServerIncomingData(ByVal Sock As Integer, ByRef Data As String)
        Try
            If Data.Length > 0 Then
                If InStr(Data, Chr(20)) > 0 Then
                    ' The shared replica flag is stored as the text "True" or "False" in the
                    ' replica column.
                    Dim replica_interna As String = "False"
                    If replica Then
                        replica_interna = "True"
                    End If
                    Dim inicio As Integer = 1
                    ' Each frame runs from inicio up to and including the next Chr(20). Text after
                    ' the last Chr(20) in the chunk is not stored.
                    Dim final As Integer = InStr(Data, Chr(20))
                    Dim trama As String
                    While InStr(final + 1, Data, Chr(20)) <> 0
                        ' Example: Data = "AB" & Chr(20) & "CD" & Chr(20). First final is 3 and
                        ' the next Chr(20) is at 6, so Mid(Data, 1, 3) gives "AB" & Chr(20). Then
                        ' inicio becomes 4 and final becomes 6.
                        trama = Mid(Data, inicio, final + 1 - inicio)
                        inserta_trama(trama, replica_interna)
                        graba_file(trama)
                        inicio = final + 1
                        final = InStr(final + 1, Data, Chr(20))
                    End While

                    ' When the loop ends, final points at the last Chr(20), and the segment from
                    ' inicio through it is the last frame. In the example this is "CD" & Chr(20).
                    If Not InStr(final + 1, Data, Chr(20)) Then
                        trama = Mid(Data, inicio, final + 1 - inicio)
                        inserta_trama(trama, replica_interna)
                        graba_file(trama)
                    Else
                        inserta_trama(trama, replica_interna)
                        graba_file(trama)
                    End If

                    If Not Server_ebs Is Nothing Then
                        If ServerOn_ebs = True Then
                            ' Chr(6) is sent once per chunk, after all of its frames are stored,
                            ' not once per frame.
                            Dim clave As String = Chr(6)
                            Server_ebs.Send(Sock, clave)
                            contador_gps = 0
                        End If
                    End If


                Else
                    ' XML can arrive split over several chunks, so pieces are appended until the
                    ' closing tag is seen.
                    trama_xml(Sock) = trama_xml(Sock) & Data
                    If InStr(trama_xml(Sock), "</packet") > 0 Then
                        ' The whole raw packet is logged once. The rewritten frames built by
                        ' procesa_mensaje are only inserted into the table, not written to the log
                        ' file.
                        graba_file(trama_xml(Sock))
                        Dim sq As String = ""
                        Dim posicion_inicio_sq As Integer = InStr(trama_xml(Sock), "sq=")
                        If posicion_inicio_sq > 0 Then
                            Dim posicion_Secuencia As Integer = InStr(posicion_inicio_sq + 4, trama_xml(Sock), Chr(34))
                            ' The value starts 4 characters after "sq=" (past the opening quote)
                            ' and ends at the next quote. Example: "sq=" at 10, quote at 13, value
                            ' "17" at 14 to 15, closing quote at 16, so Mid(buf, 14, 2) gives
                            ' "17". If sq is absent, the commit reply carries an empty sq.
                            sq = Mid(trama_xml(Sock), posicion_inicio_sq + 4, posicion_Secuencia - (posicion_inicio_sq + 4))
                        End If
                        Dim posicion_Inicio As Integer
                        Dim posicion_Fin As Integer

                        If InStr(trama_xml(Sock), "<msg") > 0 Then
                            posicion_Inicio = InStr(trama_xml(Sock), "<msg")
                            posicion_Fin = InStr(posicion_Inicio + 4, trama_xml(Sock), "/>")
                            ' Only the attribute text between "<msg" and "/>" is passed on.
                            procesa_mensaje(Mid(trama_xml(Sock), posicion_Inicio + 4, posicion_Fin - (posicion_Inicio + 4)))
                        End If

                        ' Each search starts 2 characters past the previous "/>". If there was no
                        ' first "<msg", posicion_Fin is 0, the search starts at 2, and it finds
                        ' nothing.
                        While InStr(posicion_Fin + 2, trama_xml(Sock), "<msg") > 0
                            posicion_Inicio = InStr(posicion_Fin + 2, trama_xml(Sock), "<msg")
                            posicion_Fin = InStr(posicion_Inicio + 4, trama_xml(Sock), "/>")
                            procesa_mensaje(Mid(trama_xml(Sock), posicion_Inicio + 4, posicion_Fin - (posicion_Inicio + 4)))
                        End While


                        If Not Server_ebs Is Nothing Then
                            If ServerOn_ebs = True Then
                                ' Chr(63) is "?", so the reply is an XML declaration followed by
                                ' <xml_al><msg command="commit" sq="…"/></xml_al>.
                                Dim clave As String = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "UTF-8" & Chr(34) & Chr(63) & ">" & "<xml_al>" & "<msg command=" & Chr(34) & "commit" & Chr(34) & " sq=" & Chr(34) & sq & Chr(34) & "/></xml_al>"
                                Server_ebs.Send(Sock, clave)
                            End If
                        End If
                        ' The buffer is emptied after every complete packet, including any text
                        ' that followed "</packet" in it.
                        trama_xml(Sock) = ""
                    End If


                End If
            End If
        Catch ex As Exception
            eventlog_Ip_Gps.WriteEntry("Error EBS HandleServerIncomingData " & ex.Message)
            errors_log(ex.Message, "Servicio Receiber Ip GPS - EBS - HandleServerIncomingData")
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one frame as a parameter. Type '9', channel 'EBS' and the replica text are fixed in
    ''' the SQL.
    ''' </summary>
    Private Sub inserta_trama(ByVal trama As String, ByVal replica_interna As String)
        Dim comando As New ADODB.Command
        comando.ActiveConnection = dbs
        comando.CommandType = CommandTypeEnum.adCmdText
        comando.CommandText = "insert into receiber_serial (trama,tipo,canal,replica) values (?,'9','" & "EBS" & "','" & replica_interna & "')"
        ' Concatenating with "" turns Nothing into an empty string, and Math.Max keeps the
        ' declared parameter size at least 1 even for an empty frame.
        Dim valor As String = trama & ""
        comando.Parameters.Append(comando.CreateParameter("trama", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, valor.Length), valor))
        comando.Execute()
    End Sub

    ''' <summary>
    ''' Appends one timestamped line to a file named after the current local date (ddMMyyyy.txt)
    ''' under the home drive. The folder is created on first use.
    ''' </summary>
    Private Sub graba_file(ByVal mensaje As String)
        If Not Directory.Exists(Environ("homedrive") & "\tellatra_temp\hst_receiber_ebs") Then
            Directory.CreateDirectory(Environ("homedrive") & "\tellatra_temp\hst_receiber_ebs")
        End If

        Dim nombre_archivo As String = Environ("homedrive") & "\" & ("tellatra_temp") & "\" & "hst_receiber_ebs" & "\" & Format(Now.ToUniversalTime.ToLocalTime, "ddMMyyyy") & ".txt"
        ' The writer is opened in append mode and closed on every call, so each line is on disk
        ' before the method returns.
        Dim fichero = New StreamWriter(nombre_archivo, True)
        fichero.WriteLine(Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " " & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " " & mensaje)
        fichero.Close()
        fichero = Nothing
    End Sub

    ''' <summary>
    ''' Rewrites the attributes of one msg element into a frame of the form "S011[#" + serial +
    ''' "|Nda" + date + "ti" + time + event + event data + optional GPS + "/pi001]" + Chr(20).
    ''' Nothing is inserted when "sn=" is missing.
    ''' </summary>
    Private Sub procesa_mensaje(ByVal mensaje As String)
        Try
            Dim trama_nueva As String

            trama_nueva = "S011[#"
            Dim posicion_Inicio As Integer
            Dim posicion_inicio_dato As Integer

            posicion_Inicio = InStr(mensaje, "sn=")
            If posicion_Inicio > 0 Then
                Dim serie As String
                ' The +4 skips "sn=" and its opening quote, and exactly 4 characters are taken as
                ' the serial.
                serie = Mid(mensaje, posicion_Inicio + 4, 4)
                trama_nueva = trama_nueva & serie & "|" & "Nda"

                posicion_inicio_dato = InStr(mensaje, "dts=")

                Dim fecha As String
                ' The 10 characters after dts=" are parsed as a date and reformatted as dd-MM-yy.
                ' The 8 characters starting one position after them are parsed as the time. Both
                ' parses depend on the current culture.
                fecha = Format(CDate(FormatDateTime(CDate(Mid(mensaje, posicion_inicio_dato + 5, 10)), vbShortDate)), "dd-MM-yy")

                Dim hora As String
                hora = Format(CDate(FormatDateTime(CDate(Mid(mensaje, posicion_inicio_dato + 16, 8)), vbLongTime)), "HH:mm:ss")

                trama_nueva = trama_nueva & fecha & "ti" & hora

                Dim evento As String
                posicion_inicio_dato = InStr(mensaje, "evt=")
                ' The event code is the first 2 characters after evt=".
                evento = Mid(mensaje, posicion_inicio_dato + 5, 2)

                trama_nueva = trama_nueva & evento


                If InStr(mensaje, "evtData=") > 0 Then
                    posicion_inicio_dato = InStr(InStr(mensaje, "evtData="), mensaje, Chr(34))
                    Dim posicion_Secuencia = InStr(posicion_inicio_dato + 1, mensaje, Chr(34))
                    ' Copying starts 2 characters after the character that follows the opening
                    ' quote. Example: evtData="xyABC" appends "ABC".
                    Dim secuencia = Mid(mensaje, posicion_inicio_dato + 3, posicion_Secuencia - (posicion_inicio_dato + 3))
                    trama_nueva = trama_nueva & secuencia
                End If

                If InStr(mensaje, "gps=") > 0 Then

                    Dim posicion_inicio_latitud As Integer
                    Dim posicion_fin_latitud As Integer
                    Dim latitud As String

                    Dim posicion_fin_longitud As Integer
                    Dim longitud As String

                    Dim posicion_fin_fecha As Integer
                    Dim fecha_gps As String

                    Dim posicion_fin_velocidad As Integer
                    Dim velocidad As String

                    ' Latitude starts after the first space that follows "gps=". Each field ends
                    ' at its delimiter: space, space, comma, space. If a delimiter is missing, Mid
                    ' gets a negative length and raises, so the Catch drops the whole message.
                    posicion_inicio_latitud = InStr(InStr(mensaje, "gps=") + 1, mensaje, " ")
                    posicion_fin_latitud = InStr(posicion_inicio_latitud + 1, mensaje, " ")
                    latitud = Mid(mensaje, posicion_inicio_latitud + 1, posicion_fin_latitud - posicion_inicio_latitud - 1)

                    posicion_fin_longitud = InStr(posicion_fin_latitud + 1, mensaje, " ")
                    longitud = Mid(mensaje, posicion_fin_latitud + 1, posicion_fin_longitud - posicion_fin_latitud - 1)

                    posicion_fin_fecha = InStr(posicion_fin_longitud + 1, mensaje, ",")
                    fecha_gps = Mid(mensaje, posicion_fin_longitud + 1, posicion_fin_fecha - posicion_fin_longitud - 1)

                    posicion_fin_velocidad = InStr(posicion_fin_fecha + 1, mensaje, " ")
                    velocidad = Mid(mensaje, posicion_fin_fecha + 1, posicion_fin_velocidad - posicion_fin_fecha - 1)

                    ' The output order differs from the input order. Example: gps text "X 1.5 2.5
                    ' D,30 " gives "(1.5 2.5 30 D)", with speed placed before the GPS date.
                    trama_nueva = trama_nueva & "(" & latitud & " " & longitud & " " & velocidad & " " & fecha_gps & ")"

                End If

                trama_nueva = trama_nueva & "/pi001]" & Chr(20)
                Dim replica_interna As String = "False"
                If replica Then
                    replica_interna = "True"
                End If

                inserta_trama(trama_nueva, replica_interna)


                contador_gps = 0

            End If

        Catch ex As Exception
            ' Parse errors are cleared without logging, so a malformed msg is skipped silently
            ' while the rest of the packet is still processed and committed.
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Starts listening on the port stored in the first row of rst_rec_ip_ebs, and does nothing if
    ''' that value is null or empty.
    ''' </summary>
    Friend Sub escuchar()
        Try
            ' estado_ebs is reset to False first, so it only shows True once Listen has returned
            ' without an exception.
            dbs.Execute("update puerto_ip_gps set estado_ebs = '" & "False" & "'")
            rst_rec_ip_ebs.Requery()
            If Not rst_rec_ip_ebs.EOF Then
                rst_rec_ip_ebs.MoveFirst()
                If Not IsDBNull(rst_rec_ip_ebs("puerto_ebs").Value) And rst_rec_ip_ebs("puerto_ebs").Value.ToString <> "" Then
                    If Server_ebs Is Nothing Then
                        Server_ebs = New HexideSockets.socketServer
                    Else
                        If ServerOn_ebs = False Then
                            Server_ebs = New HexideSockets.socketServer
                        Else
                            ' A running server is left untouched, and no duplicate handlers or
                            ' listeners are added.
                            Exit Sub
                        End If
                    End If
                    ServerOn_ebs = True
                    ' Handlers are attached to the instance created just above, so an old replaced
                    ' instance no longer feeds this module.
                    AddHandler Server_ebs.IncomingData, AddressOf handleServerIncomingData
                    AddHandler Server_ebs.Connected, AddressOf handleServerConnected
                    AddHandler Server_ebs.ConnectionError, AddressOf handleServerConnectionError
                    AddHandler Server_ebs.ConnectionRefused, AddressOf handleServerConnectionRefused
                    AddHandler Server_ebs.Disconnected, AddressOf handleServerDisconnected
                    AddHandler Server_ebs.DisconnectError, AddressOf handleServerDisconnectError
                    AddHandler Server_ebs.IncomingDataError, AddressOf handleServerIncomingDataError
                    AddHandler Server_ebs.ListenError, AddressOf handleServerListenError
                    AddHandler Server_ebs.SendDataError, AddressOf handleServerSendDataError
                    '----------EBS-----------------------------
                    ReDim InUse_ebs(63)

                    ' The 64 matches the slot range 0 to 63 of trama_xml and InUse_ebs.
                    Server_ebs.Listen(64, rst_rec_ip_ebs("puerto_ebs").Value.ToString, Nothing)
                    dbs.Execute("update puerto_ip_gps set estado_ebs = '" & "True" & "'")


                    eventlog_Ip_Gps.WriteEntry("Now serving.")
                End If
            End If
        Catch ex As Exception
            eventlog_Ip_Gps.WriteEntry("Servicios Receiber IP Gps EBS - escuchar - " & ex.Message)
            errors_log(ex.Message, "Servicios Receiber IP Gps EBS - escuchar")
            Err.Clear()
        End Try
    End Sub

    Friend Sub handleServerConnected(ByVal Sock As Integer, ByVal RemoteAddress As String)
        eventlog_Ip_Gps.WriteEntry("Servicios ReceiberIPGps - handleServerConnected - Connection from " & RemoteAddress & " to socket space " & Sock & ".")
        InUse_ebs(Sock) = True
    End Sub

    Private Sub handleServerConnectionRefused(ByVal Message As String)
        eventlog_Ip_Gps.WriteEntry("Servicios ReceiberIPGps - handleServerConnectionRefused - " & Message)
    End Sub

    Friend Sub handleServerDisconnected(ByVal Sock As Integer)
        eventlog_Ip_Gps.WriteEntry("Servicios ReceiberIPGps - handleServerDisconnected - Socket " & Sock & ":  Disconnected.")
        ' Clearing the buffer keeps a half-received packet from being joined with data from the
        ' next connection that gets this slot.
        InUse_ebs(Sock) = False
        trama_xml(Sock) = ""
    End Sub

    Private Sub handleServerConnectionError(ByVal Sock As Integer, ByVal Message As String)
        eventlog_Ip_Gps.WriteEntry("Servicios ReceiberIPGps - handleServerConnectionError - Socket " & Sock & ":  " & Message)
    End Sub

    Private Sub handleServerDisconnectError(ByVal Sock As Integer, ByVal Message As String)
        eventlog_Ip_Gps.WriteEntry("Servicios ReceiberIPGps - handleServerDisconnectError - Socket " & Sock & ":  " & Message)
    End Sub

    Private Sub handleServerIncomingDataError(ByVal Sock As Integer, ByVal Message As String)
        eventlog_Ip_Gps.WriteEntry("Servicios ReceiberIPGps - handleServerIncomingDataError - Socket " & Sock & ":  " & Message)
    End Sub

    Private Sub handleServerListenError(ByVal Message As String)
        eventlog_Ip_Gps.WriteEntry("Servicios ReceiberIPGps - handleServerListenError - Error:  " & Message)
        ' Clearing the flag lets a later escuchar or reiniciar_conexion_rcb_ebs build a fresh
        ' server instead of returning early.
        ServerOn_ebs = False
    End Sub

    Private Sub handleServerSendDataError(ByVal Sock As Integer, ByVal Message As String)
        eventlog_Ip_Gps.WriteEntry("Servicios ReceiberIPGps - handleServerSendDataError - Socket " & Sock & ":  " & Message)
    End Sub

    ''' <summary>
    ''' Stops the current listener when one is running. Because escuchar then sees ServerOn_ebs as
    ''' False, it creates a new server and starts listening again.
    ''' </summary>
    Friend Sub reiniciar_conexion_rcb_ebs()
        Try
            If ServerOn_ebs Then
                Server_ebs.stopListen(True)
                ServerOn_ebs = False
            End If
            escuchar()
        Catch ex As Exception
            errors_log(ex.Message, "Servicio ReceiberIPGPS - receiber_EBS - reiniciar_conexion_rcb_EBS")
            Err.Clear()
        End Try

    End Sub

#End Region

#End Region
End Module

' Receives alarm event text over a Winsock TCP connection for one receiver channel, numbered by
' rec_numero, and answers each non-empty read with an ACK byte. Connect, Error and Close events
' each build a timestamped status line and hand it to a new thread running registra_fich_dsc,
' which passes it to receiber_log. On DataArrival the filtered text is logged, the raw text is
' passed on another thread to procesar_evento_Dsc, Chr(6) is sent back, and the channel's counter
' is reset. procesar_evento_Dsc splits the text on Chr(20), stores each frame in receiber_serial
' and writes the latest frame into puerto_ip.
Imports MSWinsockLib
Imports System.Threading
Public Class Dsc_Winsock
    Private WithEvents winsockv6 As New Winsock
    ''' <summary>
    ''' Channel number used in log text, in the puerto_ip column names (estado_ipN, mensaje_ipN,
    ''' conectar_ipN) and to pick which counter to reset; only 1 and 2 reset a counter.
    ''' </summary>
    Private rec_numero As Integer = 0
    ''' <summary>
    ''' Overwritten for every log line, so each write runs on its own thread and earlier threads
    ''' keep running without a reference.
    ''' </summary>
    Dim thread_listbox1_dsc As Thread
    Dim thread_procesar_evento_dsc As Thread
    Dim contador_local_dsc As Integer = 0

    Private Sub HandleClientSendProgress() Handles winsockv6.SendProgress
    End Sub

    Private Sub HandleClientSendComplete() Handles winsockv6.SendComplete

    End Sub

    ''' <summary>
    ''' Logs the error description, then calls handleClientClose, which closes the socket and logs a
    ''' second "DisConnected" line.
    ''' </summary>
    Private Sub HandleCLient_Error(ByVal Number As Short, ByRef Description As String, ByVal Scode As Integer, ByVal Source As String, ByVal HelpFile As String, ByVal HelpContext As Integer, ByRef CancelDisplay As Boolean) Handles winsockv6.Error
        thread_listbox1_dsc = New Thread(AddressOf registra_fich_dsc)

        Dim data As String = "receiber_ip" & rec_numero & " - " & FormatDateTime(Now, 2) & " " & FormatDateTime(Now, 3) & " *** Error : " & Description
        thread_listbox1_dsc.Start(data)
        handleClientClose()
    End Sub

    Private Sub handleClientConnectionRequest(ByVal requestID As Long) Handles winsockv6.ConnectionRequest

    End Sub

    Private Sub handleClientisconnected() Handles winsockv6.Connect
        thread_listbox1_dsc = New Thread(AddressOf registra_fich_dsc)

        Dim data As String = "receiber_ip2" & rec_numero & " - " & FormatDateTime(Now, 2) & " " & FormatDateTime(Now, 3) & "Connected "
        thread_listbox1_dsc.Start(data)
    End Sub
    ''' <summary>
    ''' Runs on the remote Close event and, being Public, can also be called directly; the socket is
    ''' closed before the status line is queued.
    ''' </summary>
    Public Sub handleClientClose() Handles winsockv6.Close
        winsockv6.Close()
        thread_listbox1_dsc = New Thread(AddressOf registra_fich_dsc)

        Dim data As String = "receiber_ip" & rec_numero & " - " & FormatDateTime(Now, 2) & " " & FormatDateTime(Now, 3) & " DisConnected "
        thread_listbox1_dsc.Start(data)
    End Sub
    ''' <summary>
    ''' Data_rec is not used; GetData reads the pending data into Incoming as a String.
    ''' </summary>
    Private Sub handleClientIncomingData(ByVal Data_rec As Long) Handles winsockv6.DataArrival
        Try
            Dim Incoming As String = ""
            winsockv6.GetData(Incoming)

            ' An empty read gets no log line, no processing and no ACK.
            If Incoming.Length > 0 Then
                '**************************************************************
                ' Se espera aquí un ACK de la alarma en formato 4+3+2+1
                ' er-4ent-3a-2b +cs+sq+ec+ extendidos	
                '	<Event>1604 03 100 1 001 000 4568 789</Event>
                '**************************************************************
                If valida_registro = True Then
                    Try
                        thread_listbox1_dsc = New Thread(AddressOf registra_fich_dsc)

                        ' The log line shows the filtered text from valida_code_Dsc, while the
                        ' processing thread below receives the unfiltered text.
                        Dim data As String = "receiber_IP" & rec_numero & " - " & Format(Now, "yyyy-MM-dd") & " - " & Format(Now, "HH:mm:ss") & " - " & valida_code_Dsc(Incoming)
                        thread_listbox1_dsc.Start(data)

                        thread_procesar_evento_dsc = New Thread(AddressOf procesar_evento_Dsc)

                        thread_procesar_evento_dsc.Start(Incoming)

                        ' The ACK is sent as soon as the processing thread starts, without waiting
                        ' for the frames to be stored, and it is sent even when the text contains
                        ' no Chr(20) and nothing is stored.
                        Dim acknoledge As String = Chr(6)

                        winsockv6.SendData(acknoledge)

                        If rec_numero = 1 Then
                            contador_ip1 = 0

                        ElseIf rec_numero = 2 Then
                            contador_ip2 = 0
                        End If

                    Catch ex As Exception
                        Err.Clear()
                        eventlog_receiber.WriteEntry("Error procesar_evento_Dsc Puerto IP 1 : " & ex.Message)
                    End Try

                Else
                    ' When valida_registro is False, nothing is logged or acknowledged; the update
                    ' has no WHERE clause, so every puerto_ip row is marked blocked.
                    dbs.Execute("update puerto_ip set estado = 'False', mensaje = 'Registro Tellatra Bloqueado'")
                End If

            End If

        Catch ex As Exception
            ' Errors reaching here are written to the event log.
            Err.Clear()
            eventlog_receiber.WriteEntry("Error handleClientIncomingData Puerto IP " & rec_numero & " : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Takes Object because it is started through Thread.Start(data); the value is the status line
    ''' built by the caller.
    ''' </summary>
    Private Sub registra_fich_dsc(ByVal data_Dsc As Object)
        receiber_log(data_Dsc, "Receiber_IP" & rec_numero)
    End Sub
    ''' <summary>
    ''' Keeps letters, digits, the listed punctuation, space and Chr(10), Chr(13), Chr(14), Chr(20),
    ''' and drops every other character; for example "A" &amp; Chr(1) &amp; "B" becomes "AB". If
    ''' anything throws, the unfiltered input is returned.
    ''' </summary>
    Private Function valida_code_Dsc(ByVal trama_Dsc As String) As String
        Try
            Dim trama_limpia_dsc As String = ""
            ' Mid is 1-based, so positions run from 1 through the string length.
            For i_dsc = 1 To trama_Dsc.Length
                If Char.IsLetterOrDigit(CChar(Mid(trama_Dsc, i_dsc, 1))) Then
                    trama_limpia_dsc = trama_limpia_dsc & Mid(trama_Dsc, i_dsc, 1)
                Else
                    If Mid(trama_Dsc, i_dsc, 1) = Chr(34) Then '" Comilla de apertura
                        trama_limpia_dsc = trama_limpia_dsc & Mid(trama_Dsc, i_dsc, 1)
                    ElseIf Mid(trama_Dsc, i_dsc, 1) = "#" Then
                        trama_limpia_dsc = trama_limpia_dsc & Mid(trama_Dsc, i_dsc, 1)
                    ElseIf Mid(trama_Dsc, i_dsc, 1) = "-" Then '- Guion
                        trama_limpia_dsc = trama_limpia_dsc & Mid(trama_Dsc, i_dsc, 1)
                    ElseIf Mid(trama_Dsc, i_dsc, 1) = "[" Then ' [ abre corchete
                        trama_limpia_dsc = trama_limpia_dsc & Mid(trama_Dsc, i_dsc, 1)
                    ElseIf Mid(trama_Dsc, i_dsc, 1) = "]" Then '] cierra corchete
                        trama_limpia_dsc = trama_limpia_dsc & Mid(trama_Dsc, i_dsc, 1)
                    ElseIf Mid(trama_Dsc, i_dsc, 1) = "|" Then '| barra vertial
                        trama_limpia_dsc = trama_limpia_dsc & Mid(trama_Dsc, i_dsc, 1)
                    ElseIf Mid(trama_Dsc, i_dsc, 1) = "_" Then '_ underscore
                        trama_limpia_dsc = trama_limpia_dsc & Mid(trama_Dsc, i_dsc, 1)
                    ElseIf Mid(trama_Dsc, i_dsc, 1) = ":" Then
                        trama_limpia_dsc = trama_limpia_dsc & Mid(trama_Dsc, i_dsc, 1)
                    ElseIf Mid(trama_Dsc, i_dsc, 1) = "." Then
                        trama_limpia_dsc = trama_limpia_dsc & Mid(trama_Dsc, i_dsc, 1)
                    ElseIf Mid(trama_Dsc, i_dsc, 1) = Chr(10) Then
                        trama_limpia_dsc = trama_limpia_dsc & Mid(trama_Dsc, i_dsc, 1)
                    ElseIf Mid(trama_Dsc, i_dsc, 1) = Chr(14) Then
                        trama_limpia_dsc = trama_limpia_dsc & Mid(trama_Dsc, i_dsc, 1)
                    ElseIf Mid(trama_Dsc, i_dsc, 1) = Chr(13) Then
                        trama_limpia_dsc = trama_limpia_dsc & Mid(trama_Dsc, i_dsc, 1)
                    ElseIf Mid(trama_Dsc, i_dsc, 1) = Chr(20) Then
                        trama_limpia_dsc = trama_limpia_dsc & Mid(trama_Dsc, i_dsc, 1)
                    ElseIf Mid(trama_Dsc, i_dsc, 1) = " " Then
                        trama_limpia_dsc = trama_limpia_dsc & Mid(trama_Dsc, i_dsc, 1)
                    ElseIf Mid(trama_Dsc, i_dsc, 1) = "@" Then
                        trama_limpia_dsc = trama_limpia_dsc & Mid(trama_Dsc, i_dsc, 1)
                    ElseIf Mid(trama_Dsc, i_dsc, 1) = "/" Then
                        trama_limpia_dsc = trama_limpia_dsc & Mid(trama_Dsc, i_dsc, 1)
                    ElseIf Mid(trama_Dsc, i_dsc, 1) = "," Then
                        trama_limpia_dsc = trama_limpia_dsc & Mid(trama_Dsc, i_dsc, 1)
                    ElseIf Mid(trama_Dsc, i_dsc, 1) = "(" Then
                        trama_limpia_dsc = trama_limpia_dsc & Mid(trama_Dsc, i_dsc, 1)
                    ElseIf Mid(trama_Dsc, i_dsc, 1) = ")" Then
                        trama_limpia_dsc = trama_limpia_dsc & Mid(trama_Dsc, i_dsc, 1)
                    ElseIf Mid(trama_Dsc, i_dsc, 1) = "*" Then
                        trama_limpia_dsc = trama_limpia_dsc & Mid(trama_Dsc, i_dsc, 1)
                    End If
                End If
            Next i_dsc
            Return trama_limpia_dsc
        Catch ex As Exception
            Err.Clear()
            Return trama_Dsc
        End Try
    End Function
    ''' <summary>
    ''' Each frame runs up to and including a Chr(20). Text with no Chr(20) stores nothing. For "A"
    ''' &amp; Chr(20) &amp; "B" &amp; Chr(20) &amp; "C", the first terminator is at 2 and the loop
    ''' stores "A" &amp; Chr(20). The loop then exits because no Chr(20) follows position 4. The
    ''' final branch stores "B" &amp; Chr(20), so the trailing "C" is not stored.
    ''' </summary>
    Private Sub procesar_evento_Dsc(ByVal datos_recibidos_Dsc As Object)
        Try
            Dim trama_Dsc As String = datos_recibidos_Dsc
            If InStr(trama_Dsc, Chr(20)) > 0 Then
                Dim trama_ok_Dsc As String = ""
                Dim inicia_trama_Dsc As Integer = 1, termina_trama_Dsc As Integer = InStr(trama_Dsc, Chr(20))
                ' The replica flag is stored as the text "True" or "False".
                Dim replica_ip_Dsc As String = "False"
                If replica = True Then
                    replica_ip_Dsc = "True"
                End If
                Do While InStr(termina_trama_Dsc + 1, trama_Dsc, Chr(20)) <> 0
                    trama_ok_Dsc = Mid(trama_Dsc, inicia_trama_Dsc, (termina_trama_Dsc + 1) - inicia_trama_Dsc)
                    trama_ok_Dsc = valida_code_Dsc(trama_ok_Dsc)
                    ' Single quotes are doubled so the frame can sit inside the SQL string literal
                    ' built on the next line.
                    trama_ok_Dsc = Replace(trama_ok_Dsc, "'", "''")
                    ' tipo is always 1 and canal is "IP" followed by the channel number.
                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & trama_ok_Dsc & "','" & 1 & "','IP" & rec_numero & "','" & replica_ip_Dsc & "')")
                    ' The update has no WHERE clause, so it applies to every puerto_ip row;
                    ' mensaje ends up holding the latest frame, and conectar is set to False.
                    dbs.Execute("update puerto_ip set estado_ip" & rec_numero & " = 'True', mensaje_ip" & rec_numero & " = '" & trama_ok_Dsc & "', conectar_ip" & rec_numero & " = 'False'")
                    ' The next frame starts just after the Chr(20) that ended this one.
                    inicia_trama_Dsc = termina_trama_Dsc + 1
                    termina_trama_Dsc = InStr(termina_trama_Dsc + 1, trama_Dsc, Chr(20))
                Loop
                ' After the loop, InStr returns 0, and Not applied to the Integer 0 gives -1,
                ' which converts to True. This branch therefore stores the frame that ends at the
                ' last Chr(20).
                If Not InStr(termina_trama_Dsc + 1, trama_Dsc, Chr(20)) Then
                    trama_ok_Dsc = Mid(trama_Dsc, inicia_trama_Dsc, (termina_trama_Dsc + 1) - inicia_trama_Dsc)
                    trama_ok_Dsc = valida_code_Dsc(trama_ok_Dsc)
                    trama_ok_Dsc = Replace(trama_ok_Dsc, "'", "''")
                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & trama_ok_Dsc & "','" & 1 & "','IP" & rec_numero & "','" & replica_ip_Dsc & "')")
                    dbs.Execute("update puerto_ip set estado_ip" & rec_numero & " = 'True', mensaje_ip" & rec_numero & " = '" & trama_ok_Dsc & "', conectar_ip" & rec_numero & " = 'False'")
                Else
                    trama_ok_Dsc = trama_Dsc
                    trama_ok_Dsc = valida_code_Dsc(trama_ok_Dsc)
                    trama_ok_Dsc = Replace(trama_ok_Dsc, "'", "''")
                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & trama_ok_Dsc & "','" & 1 & "','IP" & rec_numero & "','" & replica_ip_Dsc & "')")
                    dbs.Execute("update puerto_ip set estado_ip" & rec_numero & " = 'True', mensaje_ip" & rec_numero & " = '" & trama_ok_Dsc & "', conectar_ip" & rec_numero & " = 'False'")
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            eventlog_receiber.WriteEntry("Error procesar_evento_Dsc Puerto IP 1 : " & ex.Message)
        End Try
    End Sub
End Class

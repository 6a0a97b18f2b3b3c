' Handles incoming data on serial port 8. It reads one frame, stores it in the receiber_serial
' table, and acknowledges it to the sender. Per-port flags in the puerto table choose the frame
' format, and with it the terminator, the tipo code and how the sender is answered. For every
' frame it keeps, it also writes to the log file on a separate thread and updates the port's
' status row. The module-level counters contador_serial8 and contador_local_s8 are shared with
' other code that uses port 8.
Option Explicit On
Imports System.Threading
Imports System.Windows.Forms

Partial Module receiber_serial

    ''' <summary>
    ''' Runs once for each data-received event on port 8 and handles at most one frame per call,
    ''' because every format branch jumps to salir when it finishes.
    ''' </summary>
    Private Sub SerialPort8_DataReceived(ByVal sender As System.Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs)

        Dim rs As ADODB.Recordset
        Dim sError As Object
        Dim trama As String
        Dim k As Integer
        Dim mod_ As String
        Dim rep As String

        ' Waits 200 ms before checking BytesToRead, so more of the frame can reach the buffer
        ' first.
        Threading.Thread.Sleep(200)
        Try
            ' The global replica flag is stored as the text 'True' or 'False' in the replica
            ' column of each inserted row.
            rep = "False"
            If replica = True Then
                rep = "True"
            End If
            ' When registration is blocked, the port status is marked False and nothing is read,
            ' so any received bytes stay in the port buffer.
            If valida_registro = False Then
                dbs.Execute("update puerto set estado8 = 'False', mensaje8 = 'Registro Tellatra Bloqueado'")
                Exit Sub
            End If
            rs = New ADODB.Recordset
            ' Only the first row of puerto is used. The format flags are checked in a fixed order
            ' (surgard8, fbi8, d65008, sia8, ademco8, Silent8), and the first one holding the text
            ' "True" decides how the data is read.
            rs.Open("select surgard8,fbi8,d65008,sia8,ademco8,Silent8 from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.EOF = False Then
                ' Surgard format: the frame ends at character code 20 and is stored with tipo 1.
                If IsDBNull(rs.Fields("surgard8").Value) = False And rs.Fields("surgard8").Value.ToString <> "" And rs.Fields("surgard8").Value.ToString = "True" Then
                    Try
                        If serialport8.BytesToRead > 0 Then

                            trama = ""
                            Do
                                ' ReadChar waits for each character. The inner loop of 21 reads
                                ' sits inside a Do that repeats until the terminator appears or
                                ' more than 500 characters have built up, whichever comes first.
                                For k = 1 To 21
                                    trama = trama & Chr(serialport8.ReadChar)
                                    If InStr(trama, Chr(20)) > 0 Then
                                        Exit Do
                                    End If
                                    ' A frame that grows past 500 characters without a terminator
                                    ' is cut off and still stored as it stands.
                                    If Len(trama) > 500 Then
                                        Exit Do
                                    End If

                                Next
                            Loop Until InStr(trama, Chr(20)) > 0

                            ' Every stored frame passes through valida_code_s8 first, so the
                            ' database, the file log and the status message all receive the
                            ' processed text.
                            trama = valida_code_s8(trama)
                            ' Single quotes are doubled so the frame can sit inside a SQL string
                            ' literal. The canal value 'S8' marks the row as coming from port 8.
                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(trama, "'", "''") & "','" & 1 & "','S8','" & rep & "')")

                            ' The file write runs on its own thread so it does not hold up the
                            ' receive handler. Its argument is an array with the log line (source,
                            ' date in two formats, frame) and the port number "8".
                            threaf_reg_arch = New Thread(AddressOf registra_fich)
                            threaf_reg_arch.Start(New String() {"Rcb-Serial8 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & trama, "8"})
                            sError = trama
                            dbs.Execute("update puerto set estado8 = 'True', mensaje8 = '" & Replace(sError, "'", "''") & "'")
                            ' Sends ASCII ACK (code 6) to the sender and clears contador_serial8,
                            ' which the outer error handler increments.
                            serialport8.Write(Chr(6))
                            contador_serial8 = 0

                        End If
                    Catch ex As Exception
                        ' A read or database error inside a branch is cleared here. The partial
                        ' frame is dropped, no ACK is sent, and control still reaches salir.
                        Err.Clear()
                    End Try
                    GoTo salir
                End If
                ' FBI format: the frame ends at a carriage return (code 13) and is stored with
                ' tipo 3.
                If IsDBNull(rs.Fields("fbi8").Value) = False And rs.Fields("fbi8").Value.ToString <> "" And rs.Fields("fbi8").Value.ToString = "True" Then
                    Try
                        If serialport8.BytesToRead > 0 Then
                            trama = ""
                            Do
                                For k = 1 To 21
                                    trama = trama & Chr(serialport8.ReadChar)
                                    If InStr(trama, Chr(13)) > 0 Then
                                        Exit Do
                                    End If
                                    If Len(trama) > 500 Then
                                        Exit Do
                                    End If

                                Next
                            Loop Until InStr(trama, Chr(13)) > 0
                            trama = valida_code_s8(trama)
                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(trama, "'", "''") & "','" & 3 & "','S8','" & rep & "')")
                            threaf_reg_arch = New Thread(AddressOf registra_fich)
                            threaf_reg_arch.Start(New String() {"Rcb-Serial8 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & trama, "8"})
                            sError = trama
                            dbs.Execute("update puerto set estado8 = 'True', mensaje8 = '" & Replace(sError, "'", "''") & "'")
                            serialport8.Write(Chr(6))
                            contador_serial8 = 0
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try
                    GoTo salir
                End If
                ' D6500 format: the frame ends at character code 20, like Surgard, but is stored
                ' with tipo 5.
                If IsDBNull(rs.Fields("d65008").Value) = False And rs.Fields("d65008").Value.ToString <> "" And rs.Fields("d65008").Value.ToString = "True" Then
                    Try
                        If serialport8.BytesToRead > 0 Then
                            trama = ""
                            Do
                                For k = 1 To 21
                                    trama = trama & Chr(serialport8.ReadChar)
                                    If InStr(trama, Chr(20)) > 0 Then
                                        Exit Do
                                    End If
                                    If Len(trama) > 500 Then
                                        Exit Do
                                    End If
                                Next
                            Loop Until InStr(trama, Chr(20)) > 0
                            trama = valida_code_s8(trama)
                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(trama, "'", "''") & "','" & 5 & "','S8','" & rep & "')")
                            threaf_reg_arch = New Thread(AddressOf registra_fich)
                            threaf_reg_arch.Start(New String() {"Rcb-Serial8 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & trama, "8"})
                            sError = trama
                            dbs.Execute("update puerto set estado8 = 'True', mensaje8 = '" & Replace(sError, "'", "''") & "'")
                            serialport8.Write(Chr(6))
                            contador_serial8 = 0
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try
                    GoTo salir
                End If

                ' SIA format: the frame ends at character code 19 and is stored with tipo 7. The
                ' reply to the sender comes from trama_sia1, not a plain ACK.
                If IsDBNull(rs.Fields("sia8").Value) = False And rs.Fields("sia8").Value.ToString <> "" And rs.Fields("sia8").Value.ToString = "True" Then
                    Try
                        If serialport8.BytesToRead > 0 Then
                            trama = ""
                            Do
                                For k = 1 To 21
                                    trama = trama & Chr(serialport8.ReadChar)
                                    If InStr(trama, Chr(19)) > 0 Then
                                        Exit Do
                                    End If
                                    If Len(trama) > 500 Then
                                        ' An overlong SIA frame skips the trama_sia check and goes
                                        ' straight to storing.
                                        GoTo registra_sia
                                    End If
                                Next
                            Loop Until InStr(trama, Chr(19)) > 0
                            ' When trama_sia accepts the frame, it is answered with trama_sia1 but
                            ' not stored or written to the log file, and the port status message
                            ' is left unchanged.
                            If trama_sia(trama) = True Then
                                serialport8.Write(trama_sia1(trama))
                                contador_local_s8 = contador_local_s8 + 1
                                ' Only every eleventh accepted frame adds a row, with '@' as its
                                ' frame text. For example, a counter at 10 becomes 11, which is
                                ' above 10, so the '@' row is inserted and the counter returns to
                                ' 0.
                                If contador_local_s8 > 10 Then
                                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('@','" & 7 & "','S8','" & rep & "')")
                                    contador_local_s8 = 0
                                End If
                                GoTo salir
                            End If
' Target for SIA frames that trama_sia rejected or that were cut off at 500 characters.
registra_sia:
                            trama = valida_code_s8(trama)
                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(trama, "'", "''") & "','" & 7 & "','S8','" & rep & "')")
                            threaf_reg_arch = New Thread(AddressOf registra_fich)
                            threaf_reg_arch.Start(New String() {"Rcb-Serial8 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & trama, "8"})
                            sError = trama
                            dbs.Execute("update puerto set estado8 = 'True', mensaje8 = '" & Replace(sError, "'", "''") & "'")
                            ' This path answers with trama_sia1 of the already processed frame and
                            ' leaves contador_serial8 unchanged.
                            serialport8.Write(trama_sia1(trama))
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try
                    GoTo salir
                End If

                ' Ademco format: the frame ends at a carriage return (code 13) and is stored with
                ' tipo 2.
                If IsDBNull(rs.Fields("ademco8").Value) = False And rs.Fields("ademco8").Value.ToString <> "" And rs.Fields("ademco8").Value.ToString = "True" Then
                    Try
                        If serialport8.BytesToRead > 0 Then
                            trama = ""
                            Do
                                For k = 1 To 21
                                    trama = trama & Chr(serialport8.ReadChar)
                                    If InStr(trama, Chr(13)) > 0 Then
                                        Exit Do
                                    End If
                                    If Len(trama) > 500 Then
                                        Exit Do
                                    End If
                                Next
                            Loop Until InStr(trama, Chr(13)) > 0
                            trama = valida_code_s8(trama)
                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(trama, "'", "''") & "','" & 2 & "','S8','" & rep & "')")
                            threaf_reg_arch = New Thread(AddressOf registra_fich)
                            threaf_reg_arch.Start(New String() {"Rcb-Serial8 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & trama, "8"})
                            sError = trama
                            dbs.Execute("update puerto set estado8 = 'True', mensaje8 = '" & Replace(sError, "'", "''") & "'")
                            serialport8.Write(Chr(6))
                            contador_serial8 = 0
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try
                    GoTo salir
                End If

                ' Silent format: the frame ends at a carriage return (code 13) and is stored with
                ' tipo 4. Characters are filtered one at a time as they are read.
                If IsDBNull(rs.Fields("Silent8").Value) = False And rs.Fields("Silent8").Value.ToString <> "" And rs.Fields("Silent8").Value.ToString = "True" Then
                    Try
                        If serialport8.BytesToRead > 0 Then
                            trama = ""
                            Do
                                For k = 1 To 21
                                    mod_ = Chr(serialport8.ReadChar)

                                    ' A double quote becomes "*", while single quotes and "{" are
                                    ' dropped. A dropped character does not add to the length, so
                                    ' the 500-character limit counts only kept characters.
                                    If mod_ = Chr(34) Then
                                        mod_ = "*"
                                    ElseIf mod_ = Chr(39) Then
                                        mod_ = ""
                                    ElseIf mod_ = Chr(123) Then
                                        mod_ = ""
                                    End If

                                    trama = trama & mod_

                                    If InStr(trama, Chr(13)) > 0 Then
                                        Exit Do
                                    End If
                                    ' An overlong Silent frame skips the heart_b check and goes
                                    ' straight to storing.
                                    If Len(trama) > 500 Then
                                        GoTo registra_silent
                                    End If
                                Next
                            Loop Until InStr(trama, Chr(13)) > 0
                            ' When heart_b accepts the frame, it is ACKed and contador_serial8 is
                            ' cleared without storing it. As in the SIA branch, a '@' row with
                            ' tipo 4 is added only when contador_local_s8 goes above 10.
                            If heart_b(trama) = True Then
                                serialport8.Write(Chr(6))
                                contador_serial8 = 0
                                contador_local_s8 = contador_local_s8 + 1
                                If contador_local_s8 > 10 Then
                                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('@','" & 4 & "','S8','" & rep & "')")
                                    contador_local_s8 = 0
                                End If
                                GoTo salir
                            End If
' Target for Silent frames that heart_b rejected or that were cut off at 500 characters.
registra_silent:
                            trama = valida_code_s8(trama)
                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(trama, "'", "''") & "','" & 4 & "','S8','" & rep & "')")
                            threaf_reg_arch = New Thread(AddressOf registra_fich)
                            threaf_reg_arch.Start(New String() {"Rcb-Serial8 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & trama, "8"})
                            sError = trama
                            dbs.Execute("update puerto set estado8 = 'True', mensaje8 = '" & Replace(sError, "'", "''") & "'")
                            serialport8.Write(Chr(6))
                            contador_serial8 = 0

                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try
                End If
            End If

' Shared exit for every branch. The recordset is closed only if its State shows it is still open,
' then released.
salir:
            If Not rs Is Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
        Catch Excepcion As Exception
            If Not rs Is Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            ' Errors outside the branch-level Try blocks, such as a failed query, reach this
            ' handler. It reconfigures port 8 through conf_puerto8 and counts the failure in
            ' contador_serial8.
            conf_puerto8()
            contador_serial8 = contador_serial8 + 1
            ' The status message is the local date and time followed by the error text, so
            ' mensaje8 holds the last error in place of the last frame. Because estado8 is still
            ' set to 'True', the port stays marked active.
            sError = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " " & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " " & Err.Description
            dbs.Execute("update puerto set estado8 = 'True', mensaje8 = '" & Replace(sError, "'", "''") & "'")
            errors_log(Excepcion.Message, "Servicio Receiber - receiber_Serial - Seria8_DataReceived")
            Err.Clear()
        End Try
    End Sub

End Module

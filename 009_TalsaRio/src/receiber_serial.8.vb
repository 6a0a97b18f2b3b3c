' Handles incoming data on serial port 7 for a receiver service: each event reads one frame and
' stores it in the database. The event first reads the single row of the puerto table to learn
' which receiver protocol is enabled for channel 7. Only the first enabled flag, in the order
' surgard7, fbi7, d65007, sia7, ademco7, Silent7, is acted on. It reads characters until that
' protocol's terminator arrives, cleans the frame with valida_code_s7, inserts it into
' receiber_serial with a numeric tipo, and hands a log line to registra_fich on a new thread. It
' then writes estado7/mensaje7 back to puerto and answers the panel, sharing dbs, serialport7 and
' the contador_serial7/contador_local_s7 counters with the rest of the module.
Imports System.Threading
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.ComponentModel
Imports ADODB

Imports Microsoft.Win32
Imports System.Security.Cryptography


Partial Module receiber_serial



    ''' <summary>
    ''' Runs on the port's event thread, so it blocks that thread for the whole frame read, database
    ''' writes and reply.
    ''' </summary>
    Private Sub SerialPort7_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs)

        Dim rs2 As ADODB.Recordset
        ' Waits 200 ms before looking at the port, so more of the frame may already be buffered
        ' when BytesToRead is checked.
        System.Threading.Thread.Sleep(200)


        Try

            Dim replica_txt As String

            ' The replica column is stored as the text "True" or "False", never as a boolean.
            replica_txt = "False"
            If replica = True Then
                replica_txt = "True"
            End If


            ' When registration is not valid, only the status row is written and the handler
            ' returns without reading, so received bytes stay in the port buffer.
            If valida_registro = False Then
                dbs.Execute("update puerto set estado7 = 'False', mensaje7 = 'Registro Tellatra Bloqueado'")
                Exit Sub
            End If

            Dim trama As String = Nothing
            Dim Msg As Object
            rs2 = New ADODB.Recordset
            ' Read-only dynamic cursor; only the first row of puerto is consulted, and rs2 must be
            ' closed at cierra_rs or in the outer Catch.
            rs2.Open("select surgard7,fbi7,d65007,sia7,ademco7,Silent7 from puerto", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If rs2.EOF = False Then

                ' A flag counts only when its text is exactly "True"; a null value turns into ""
                ' through ToString, so it also fails the test.
                If IsDBNull(rs2.Fields("surgard7").Value) = False And rs2.Fields("surgard7").Value.ToString <> "" And rs2.Fields("surgard7").Value.ToString = "True" Then


                    Dim cont_loc As Integer
                    Try

                        ' If nothing is buffered, no row is written and no reply is sent; control
                        ' still goes to cierra_rs.
                        If serialport7.BytesToRead > 0 Then

                            trama = ""
DacR8:
                            ' Reads in passes of up to 21 characters and stops at character code
                            ' 20. Example: a 30-character frame ending in that code fills 21
                            ' characters, finds no terminator, jumps back to DacR8, and stops
                            ' after 9 more.
                            For cont_loc = 1 To 21
                                trama = trama & Chr(serialport7.ReadChar)
                                If InStr(trama, Chr(20), vbBinaryCompare) > 0 Then Exit For
                                ' Past 500 characters the frame is stored as it is, without a
                                ' terminator; ReadChar blocks until a character arrives or the
                                ' port raises an exception.
                                If Len(trama) > 500 Then GoTo FinR8
                            Next cont_loc

                            If InStr(trama, Chr(20), vbBinaryCompare) <= 0 Then

                                GoTo DacR8
                            End If
FinR8:

                            ' Every stored frame passes through valida_code_s7 first; whatever it
                            ' returns is what is inserted, logged and shown in mensaje7.
                            trama = valida_code_s7(trama)

                            ' tipo 1 marks this protocol in receiber_serial; single quotes are
                            ' doubled so the frame text stays inside the SQL literal.
                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(trama, "'", "''") & "','" & CStr(1) & "','S7','" & replica_txt & "')")


                            ' A fresh thread is created for each frame, so registra_fich can run
                            ' while later frames are read; threaf_reg_arch only keeps the most
                            ' recent one.
                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)

                            Dim arreglo(1) As String
                            ' registra_fich receives a two-element array: the log text, with the
                            ' local date in yyyy-MM-dd and dd/MM/yyyy forms before the frame, and
                            ' the channel number "7".
                            arreglo(0) = "Rcb-Serial7 - " & Format((Now.ToUniversalTime).ToLocalTime, "yyyy-MM-dd") & " - " & Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy") & " - " & trama
                            arreglo(1) = "7"
                            threaf_reg_arch.Start(arreglo)


                            Msg = trama
                            dbs.Execute("update puerto set estado7 = 'True', mensaje7 = '" & Replace(CStr(Msg), "'", "''") & "'")

                            ' Character code 6 is sent back only after the insert and status
                            ' update succeed; an exception in either skips the reply.
                            serialport7.Write(Chr(6))
                            ' Zeroing contador_serial7 marks a successful frame; the outer Catch
                            ' is the place that increases it.
                            contador_serial7 = 0

                        End If
                    Catch ex As Exception
                        ' Read or write errors here are swallowed, and the handler still closes
                        ' the recordset without calling conf_puerto7.
                        Err.Clear()
                    End Try

                    ' Each protocol branch ends here, so a second enabled flag further down is
                    ' never used.
                    GoTo cierra_rs
                End If


                If IsDBNull(rs2.Fields("fbi7").Value) = False And rs2.Fields("fbi7").Value.ToString <> "" And rs2.Fields("fbi7").Value.ToString = "True" Then


                    Dim cont_loc As Integer
                    Try

                        If serialport7.BytesToRead > 0 Then

                            trama = ""
DacRa:
                            For cont_loc = 1 To 21
                                trama = trama & Chr(serialport7.ReadChar)
                                ' This protocol pauses 20 ms after each character and ends a frame
                                ' at a carriage return instead of character code 20.
                                Thread.Sleep(20)
                                If InStr(trama, vbCr, vbBinaryCompare) > 0 Then Exit For
                                If Len(trama) > 500 Then GoTo FinRa
                            Next cont_loc

                            If InStr(trama, vbCr, vbBinaryCompare) <= 0 Then

                                GoTo DacRa
                            End If
FinRa:
                            trama = valida_code_s7(trama)


                            ' tipo 3 identifies this protocol's rows.
                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(trama, "'", "''") & "','" & CStr(3) & "','S7','" & replica_txt & "')")


                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)
                            Dim arreglo(1) As String
                            arreglo(0) = "Rcb-Serial7 - " & Format((Now.ToUniversalTime).ToLocalTime, "yyyy-MM-dd") & " - " & Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy") & " - " & trama
                            arreglo(1) = "7"
                            threaf_reg_arch.Start(arreglo)


                            Msg = trama
                            dbs.Execute("update puerto set estado7 = 'True', mensaje7 = '" & Replace(CStr(Msg), "'", "''") & "'")
                            serialport7.Write(Chr(6))

                            contador_serial7 = 0

                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    GoTo cierra_rs
                End If

                ' Uses the same terminator and read pattern as the first branch, but rows are
                ' stored with tipo 5.
                If IsDBNull(rs2.Fields("d65007").Value) = False And rs2.Fields("d65007").Value.ToString <> "" And rs2.Fields("d65007").Value.ToString = "True" Then


                    Dim cont_loc As Integer
                    Try

                        If serialport7.BytesToRead > 0 Then

                            trama = ""
DacR9:
                            For cont_loc = 1 To 21
                                trama = trama & Chr(serialport7.ReadChar)

                                If InStr(trama, Chr(20), vbBinaryCompare) > 0 Then Exit For
                                If Len(trama) > 500 Then GoTo FinR9
                            Next cont_loc

                            If InStr(trama, Chr(20), vbBinaryCompare) <= 0 Then

                                GoTo DacR9
                            End If
FinR9:
                            trama = valida_code_s7(trama)


                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(trama, "'", "''") & "','" & CStr(5) & "','S7','" & replica_txt & "')")


                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)
                            Dim arreglo(1) As String
                            arreglo(0) = "Rcb-Serial7 - " & Format((Now.ToUniversalTime).ToLocalTime, "yyyy-MM-dd") & " - " & Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy") & " - " & trama
                            arreglo(1) = "7"
                            threaf_reg_arch.Start(arreglo)


                            Msg = trama
                            dbs.Execute("update puerto set estado7 = 'True', mensaje7 = '" & Replace(CStr(Msg), "'", "''") & "'")
                            serialport7.Write(Chr(6))
                            contador_serial7 = 0

                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    GoTo cierra_rs
                End If

                If IsDBNull(rs2.Fields("sia7").Value) = False And rs2.Fields("sia7").Value.ToString <> "" And rs2.Fields("sia7").Value.ToString = "True" Then

                    Dim cont_loc As Integer
                    Try

                        If serialport7.BytesToRead > 0 Then

                            trama = ""
DacR10:
                            For cont_loc = 1 To 21
                                trama = trama & Chr(serialport7.ReadChar)

                                ' The frame ends at character code 19.
                                If InStr(trama, Chr(19), vbBinaryCompare) > 0 Then Exit For
                                If Len(trama) > 500 Then GoTo FinR10
                            Next cont_loc

                            If InStr(trama, Chr(19), vbBinaryCompare) <= 0 Then
                                GoTo DacR10
                            End If

                            ' Frames accepted by trama_sia are answered with trama_sia1's reply
                            ' and not stored one by one. Only a placeholder row is inserted, on
                            ' every eleventh such frame: the counter goes 1 through 11, the insert
                            ' happens, and it drops back to 0.
                            If trama_sia(trama) = True Then
                                serialport7.Write(trama_sia1(trama))
                                contador_local_s7 = contador_local_s7 + 1
                                If contador_local_s7 > 10 Then
                                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('@','" & CStr(7) & "','S7','" & replica_txt & "')")
                                    contador_local_s7 = 0
                                End If

                                ' This goes straight to cierra_rs, so the status update and reply
                                ' further down never run for this frame.
                                GoTo cierra_rs
                            End If
' A frame longer than 500 characters jumps here straight from the read loop, so it is never
' checked by trama_sia.
FinR10:
                            trama = valida_code_s7(trama)

                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(trama, "'", "''") & "','" & CStr(7) & "','S7','" & replica_txt & "')")

                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)
                            Dim arreglo(1) As String
                            arreglo(0) = "Rcb-Serial7 - " & Format((Now.ToUniversalTime).ToLocalTime, "yyyy-MM-dd") & " - " & Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy") & " - " & trama
                            arreglo(1) = "7"
                            threaf_reg_arch.Start(arreglo)


                            Msg = trama
                            dbs.Execute("update puerto set estado7 = 'True', mensaje7 = '" & Replace(CStr(Msg), "'", "''") & "'")


                            ' This branch answers with trama_sia1's output instead of character
                            ' code 6 and leaves contador_serial7 unchanged.
                            serialport7.Write(trama_sia1(trama))

                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    GoTo cierra_rs
                End If

                ' Carriage-return-terminated like the fbi branch but without the per-character
                ' pause; rows get tipo 2.
                If IsDBNull(rs2.Fields("ademco7").Value) = False And rs2.Fields("ademco7").Value.ToString <> "" And rs2.Fields("ademco7").Value.ToString = "True" Then

                    Dim cont_loc As Integer
                    Try

                        If serialport7.BytesToRead > 0 Then

                            trama = ""
DacR11:
                            For cont_loc = 1 To 21
                                trama = trama & Chr(serialport7.ReadChar)

                                If InStr(trama, vbCr, vbBinaryCompare) > 0 Then Exit For
                                If Len(trama) > 500 Then GoTo FinR11
                            Next cont_loc

                            If InStr(trama, vbCr, vbBinaryCompare) <= 0 Then
                                GoTo DacR11
                            End If
FinR11:

                            trama = valida_code_s7(trama)

                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(trama, "'", "''") & "','" & CStr(2) & "','S7','" & replica_txt & "')")


                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)
                            Dim arreglo(1) As String
                            arreglo(0) = "Rcb-Serial7 - " & Format((Now.ToUniversalTime).ToLocalTime, "yyyy-MM-dd") & " - " & Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy") & " - " & trama
                            arreglo(1) = "7"
                            threaf_reg_arch.Start(arreglo)


                            Msg = trama
                            dbs.Execute("update puerto set estado7 = 'True', mensaje7 = '" & Replace(CStr(Msg), "'", "''") & "'")

                            serialport7.Write(Chr(6))
                            contador_serial7 = 0

                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    GoTo cierra_rs
                End If

                ' Rows from this protocol are stored with tipo 4.
                If IsDBNull(rs2.Fields("Silent7").Value) = False And rs2.Fields("Silent7").Value.ToString <> "" And rs2.Fields("Silent7").Value.ToString = "True" Then


                    Try

                        If serialport7.BytesToRead > 0 Then

                            Dim cont_loc As Integer

                            trama = ""
DacR5:
                            For cont_loc = 1 To 21
                                ' Each character is filtered before appending: a double quote
                                ' becomes "*", and single quotes and "{" are dropped, so they
                                ' never count toward the 500-character limit.
                                Dim variab As String
                                variab = Chr(serialport7.ReadChar)
                                If variab = """" Then
                                    variab = "*"
                                ElseIf variab = "'" Then
                                    variab = ""
                                ElseIf variab = "{" Then
                                    variab = ""
                                End If

                                trama = trama & variab
                                Thread.Sleep(20)
                                If InStr(trama, vbCr, vbBinaryCompare) > 0 Then Exit For
                                If Len(trama) > 500 Then GoTo FinR5
                            Next cont_loc

                            If InStr(trama, vbCr, vbBinaryCompare) <= 0 Then

                                GoTo DacR5
                            End If

                            ' Frames that heart_b accepts are acknowledged with character code 6
                            ' and counted. Like the sia branch, only every eleventh one leaves a
                            ' placeholder "@" row, here with tipo 4.
                            If heart_b(trama) = True Then

                                serialport7.Write(Chr(6))
                                contador_serial7 = 0
                                contador_local_s7 = contador_local_s7 + 1
                                If contador_local_s7 > 10 Then
                                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('@','" & CStr(4) & "','S7','" & replica_txt & "')")
                                    contador_local_s7 = 0
                                End If

                                GoTo cierra_rs
                            End If
' Reached by frames heart_b rejects and by frames that passed 500 characters without a carriage
' return.
FinR5:
                            trama = valida_code_s7(trama)

                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(trama, "'", "''") & "','" & CStr(4) & "','S7','" & replica_txt & "')")

                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)
                            Dim arreglo(1) As String
                            arreglo(0) = "Rcb-Serial7 - " & Format((Now.ToUniversalTime).ToLocalTime, "yyyy-MM-dd") & " - " & Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy") & " - " & trama
                            arreglo(1) = "7"
                            threaf_reg_arch.Start(arreglo)


                            Msg = trama
                            dbs.Execute("update puerto set estado7 = 'True', mensaje7 = '" & Replace(CStr(Msg), "'", "''") & "'")

                            serialport7.Write(Chr(6))
                            contador_serial7 = 0

                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try


                    GoTo cierra_rs

                End If
            End If

' Normal exit path for every branch, including when puerto has no rows or no flag is "True".
cierra_rs:
            If Not rs2 Is Nothing Then
                If rs2.State > 0 Then rs2.Close()
                rs2 = Nothing
            End If

        Catch ex As Exception
            ' The recordset is closed here as well, because an exception may skip cierra_rs.
            If Not rs2 Is Nothing Then
                If rs2.State > 0 Then rs2.Close()
                rs2 = Nothing
            End If

            ' conf_puerto7 is called only from this outer Catch, so errors swallowed by the inner
            ' Catch blocks never reach it.
            conf_puerto7()

            ' contador_serial7 counts failed events in a row; every successful frame in the
            ' surgard, fbi, d6500, ademco and Silent branches resets it to 0.
            contador_serial7 = contador_serial7 + 1

            Dim Msg As Object
            ' The status message is the local date and time followed by Err.Description. estado7
            ' is still set to 'True', so an error is visible only through mensaje7.
            Msg = Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy") & " " & Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss") & " " & Err.Description
            dbs.Execute("update puerto set estado7 = 'True', mensaje7 = '" & Replace(CStr(Msg), "'", "''") & "'")

            ' The exception is also written with errors_log, tagged with the service and handler
            ' name. An exception in the dbs.Execute above would leave this Catch before the call.
            errors_log(ex.Message, "Servicio Receiber - receiber_Serial - Seria7_DataReceived")

            Err.Clear()
        End Try


    End Sub


End Module

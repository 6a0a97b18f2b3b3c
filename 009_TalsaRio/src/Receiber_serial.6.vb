' Handles data arriving on serial port 4: it reads one frame from the port, stores it in the
' database and writes a line to a log file through a background thread. Which framing applies is
' decided by the first column of the single `puerto` row that holds the text "True". On success
' the status columns `estado4` and `mensaje4` of `puerto` are updated and the panel gets a reply
' byte or frame. Any error that escapes the per-protocol handlers reconfigures the port, counts
' the failure in `contador_serial4` and records the error text in `mensaje4`.
Imports ADODB
Imports System.IO.Ports

Partial Module receiber_serial



    ''' <summary>
    ''' Event handler for serial port 4. It reads at most one frame per call, so bytes still
    ''' buffered after the terminator wait for the next event.
    ''' </summary>
    Private Sub SerialPort4_DataReceived(sender As Object, e As SerialDataReceivedEventArgs)
        Dim rs As ADODB.Recordset

        Dim Input As String

        ' Waits 200 ms before reading, so more of the frame is already buffered when reading
        ' starts.
        System.Threading.Thread.Sleep(200)
        Dim texto As Object

        Dim x As Integer

        Dim replica As String

        Try
            ' Text form of `Module1.replica`, written as the `replica` column of every inserted
            ' row.
            replica = "False"

            If Module1.replica Then replica = "True"

            ' When registration is not valid, the port is marked inactive with a blocking message
            ' and nothing is read, so incoming bytes stay in the port buffer.
            If Module1.valida_registro = False Then
                dbs.Execute("update puerto set estado4 = 'False', mensaje4 = 'Registro Tellatra Bloqueado'")

                Exit Sub
            End If


            rs = New ADODB.Recordset


            ' Read-only query of the six protocol flags. Only the first row is examined.
            rs.Open("select surgard4,fbi4,d65004,sia4,ademco4,Silent4 from puerto", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If rs.EOF = False Then

                ' The ElseIf chain gives priority in this order: surgard4, fbi4, d65004, sia4,
                ' ademco4, Silent4. The first flag whose text is exactly "True" wins. If none
                ' matches, the port is not read at all.
                If Not IsDBNull(rs.Fields("surgard4").Value) And rs.Fields("surgard4").Value.ToString() <> "" And rs.Fields("surgard4").Value.ToString() = "True" Then
                    Try
                        ' Does nothing when the event fired but the buffer is already empty.
                        If serialport4.BytesToRead > 0 Then
                            Input = ""
                            Do

                                ' Reads characters one by one until the terminator appears or the
                                ' text passes 500 characters. A frame with no terminator therefore
                                ' stops at 501 characters. The inner For of 21 only splits the
                                ' reads, since the Do keeps looping until one of those exits.
                                For x = 1 To 21
                                    Input &= Chr(serialport4.ReadChar())
                                    If InStr(Input, Chr(20)) > 0 Then Exit Do
                                    If Len(Input) > 500 Then Exit Do
                                Next x
                            Loop While InStr(Input, Chr(20)) <= 0


                            ' The frame is stored and logged in the form returned by
                            ' `valida_code_s4`, not as received.
                            Input = valida_code_s4(Input)
                            ' Single quotes are doubled so the frame can sit inside the SQL
                            ' literal. Each protocol branch writes its own fixed `tipo` value with
                            ' channel 'S4'.
                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(Input, "'", "''") & "','" & 1 & "','S4','" & replica & "')")

                            ' The file log runs on its own thread, so slow disk access does not
                            ' hold up the reply to the panel. `registra_fich` receives the line
                            ' text and "4" as a two-element array.
                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)
                            threaf_reg_arch.Start(New String() {"Rcb-Serial4 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & Input, "4"})

                            texto = Input
                            ' Shows the last frame received as the port's status message.
                            dbs.Execute("update puerto set estado4 = 'True', mensaje4 = '" & Replace(texto, "'", "''") & "'")
                            ' Sends ACK (Chr(6)) to the panel and resets the error counter that
                            ' the outer Catch increments.
                            serialport4.Write(Chr(6))
                            contador_serial4 = 0

                        End If
                    Catch ex As Exception
                        ' Read or database errors inside a branch are swallowed here, so they
                        ' never reach the outer handler that reconfigures the port.
                        Err.Clear()
                    End Try

                ElseIf Not IsDBNull(rs.Fields("fbi4").Value) And rs.Fields("fbi4").Value.ToString() <> "" And rs.Fields("fbi4").Value.ToString() = "True" Then
                    Try
                        If serialport4.BytesToRead > 0 Then
                            Input = ""
                            Do

                                For x = 1 To 21
                                    Input &= Chr(serialport4.ReadChar())
                                    ' This framing ends at carriage return, Chr(13), where the
                                    ' first branch ends at Chr(20).
                                    If InStr(Input, Chr(13)) > 0 Then Exit Do
                                    If Len(Input) > 500 Then Exit Do
                                Next x
                            Loop While InStr(Input, Chr(13)) <= 0

                            Input = valida_code_s4(Input)
                            ' Identical to the first branch apart from the terminator and `tipo`
                            ' 3.
                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(Input, "'", "''") & "','" & 3 & "','S4','" & replica & "')")
                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)
                            threaf_reg_arch.Start(New String() {"Rcb-Serial4 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & Input, "4"})

                            texto = Input
                            dbs.Execute("update puerto set estado4 = 'True', mensaje4 = '" & Replace(texto, "'", "''") & "'")
                            serialport4.Write(Chr(6))
                            contador_serial4 = 0

                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                ElseIf Not IsDBNull(rs.Fields("d65004").Value) And rs.Fields("d65004").Value.ToString() <> "" And rs.Fields("d65004").Value.ToString() = "True" Then
                    Try
                        If serialport4.BytesToRead > 0 Then
                            Input = ""

                            Do

                                For x = 1 To 21
                                    Input &= Chr(serialport4.ReadChar())
                                    ' Same terminator as the first branch; only `tipo` 5 differs.
                                    If InStr(Input, Chr(20)) > 0 Then Exit Do
                                    If Len(Input) > 500 Then Exit Do
                                Next x
                            Loop While InStr(Input, Chr(20)) <= 0

                            Input = valida_code_s4(Input)
                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(Input, "'", "''") & "','" & 5 & "','S4','" & replica & "')")

                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)
                            threaf_reg_arch.Start(New String() {"Rcb-Serial4 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & Input, "4"})

                            texto = Input
                            dbs.Execute("update puerto set estado4 = 'True', mensaje4 = '" & Replace(texto, "'", "''") & "'")
                            serialport4.Write(Chr(6))
                            contador_serial4 = 0

                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                ElseIf Not IsDBNull(rs.Fields("sia4").Value) And rs.Fields("sia4").Value.ToString() <> "" And rs.Fields("sia4").Value.ToString() = "True" Then
                    Try
                        If serialport4.BytesToRead > 0 Then
                            Input = ""
                            Do

                                For x = 1 To 21
                                    Input &= Chr(serialport4.ReadChar())
                                    ' SIA frames end at Chr(19).
                                    If InStr(Input, Chr(19)) > 0 Then Exit Do
                                    If Len(Input) > 500 Then Exit Do
                                Next x
                            Loop While InStr(Input, Chr(19)) <= 0

                            ' Frames matched by `trama_sia` get the reply from `trama_sia1` but
                            ' are neither stored nor logged.
                            If trama_sia(Input) Then
                                serialport4.Write(trama_sia1(Input))
                                contador_local_s4 = contador_local_s4 + 1
                                ' Only every eleventh matched frame leaves a trace. Starting from
                                ' 0, the eleventh match raises the counter to 11, inserts a
                                ' placeholder row with trama '@' and resets it to 0.
                                If contador_local_s4 > 10 Then
                                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('@','" & 7 & "','S4','" & replica & "')")
                                    contador_local_s4 = 0
                                End If
                                ' Jumps past the remaining branches straight to closing the
                                ' recordset.
                                GoTo salir
                            End If

                            Input = valida_code_s4(Input)
                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(Input, "'", "''") & "','" & 7 & "','S4','" & replica & "')")

                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)
                            threaf_reg_arch.Start(New String() {"Rcb-Serial4 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & Input, "4"})

                            texto = Input
                            dbs.Execute("update puerto set estado4 = 'True', mensaje4 = '" & Replace(texto, "'", "''") & "'")

                            ' The SIA branch answers with the frame built by `trama_sia1` instead
                            ' of ACK and leaves `contador_serial4` unchanged.
                            serialport4.Write(trama_sia1(Input))


                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                ElseIf Not IsDBNull(rs.Fields("ademco4").Value) And rs.Fields("ademco4").Value.ToString() <> "" And rs.Fields("ademco4").Value.ToString() = "True" Then
                    Try

                        If serialport4.BytesToRead > 0 Then
                            Input = ""
                            Do

                                For x = 1 To 21
                                    Input &= Chr(serialport4.ReadChar())
                                    ' Carriage-return framing like the fbi branch, stored with
                                    ' `tipo` 2.
                                    If InStr(Input, Chr(13)) > 0 Then Exit Do
                                    If Len(Input) > 500 Then Exit Do
                                Next x
                            Loop While InStr(Input, Chr(13)) <= 0
                            Input = valida_code_s4(Input)
                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(Input, "'", "''") & "','" & 2 & "','S4','" & replica & "')")

                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)
                            threaf_reg_arch.Start(New String() {"Rcb-Serial4 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & Input, "4"})

                            texto = Input
                            dbs.Execute("update puerto set estado4 = 'True', mensaje4 = '" & Replace(texto, "'", "''") & "'")
                            serialport4.Write(Chr(6))
                            contador_serial4 = 0

                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                ElseIf Not IsDBNull(rs.Fields("Silent4").Value) And rs.Fields("Silent4").Value.ToString() <> "" And rs.Fields("Silent4").Value.ToString() = "True" Then
                    Try

                        If serialport4.BytesToRead > 0 Then
                            Input = ""
                            Do
                                For x = 1 To 21
                                    ' Each character is translated before appending: a double
                                    ' quote becomes "*", while single quotes and "{" are dropped.
                                    ' The terminator check then runs on the translated text.
                                    Dim val As String = Chr(serialport4.ReadChar())
                                    If val = Chr(34) Then
                                        val = "*"
                                    ElseIf val = Chr(39) Then
                                        val = ""
                                    ElseIf val = Chr(123) Then
                                        val = "" 'Inicio
                                    End If

                                    Input &= val
                                    If InStr(Input, Chr(13)) > 0 Then Exit Do
                                    If Len(Input) > 500 Then Exit Do
                                Next x
                            Loop While InStr(Input, Chr(13)) <= 0


                            ' Frames recognised by `heart_b` are acknowledged and reset the error
                            ' counter. Like the SIA case, only every eleventh one inserts an '@'
                            ' row, here with `tipo` 4.
                            If heart_b(Input) Then
                                serialport4.Write(Chr(6))
                                contador_serial4 = 0

                                contador_local_s4 = contador_local_s4 + 1
                                If contador_local_s4 > 10 Then
                                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('@','" & 4 & "','S4','" & replica & "')")
                                    contador_local_s4 = 0
                                End If

                                GoTo salir
                            End If

                            Input = valida_code_s4(Input)
                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(Input, "'", "''") & "','" & 4 & "','S4','" & replica & "')")

                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)
                            threaf_reg_arch.Start(New String() {"Rcb-Serial4 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & Input, "4"})

                            texto = Input
                            dbs.Execute("update puerto set estado4 = 'True', mensaje4 = '" & Replace(texto, "'", "''") & "'")
                            serialport4.Write(Chr(6))

                            contador_serial4 = 0
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                End If

            End If

' Common exit for both the normal path and the GoTo shortcuts. The recordset is closed only if it
' is still open.
salir:
            If Not rs Is Nothing Then
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If

        Catch ex As Exception
            ' Reached only by errors outside the per-branch handlers, such as opening the
            ' recordset. The recordset is released first, then the port is reconfigured.
            If Not rs Is Nothing Then
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If
            conf_puerto4()
            ' Counts consecutive handler failures. Successful frames in most branches reset it to
            ' 0.
            contador_serial4 = contador_serial4 + 1

            ' Builds the status message as local date and time followed by the error description,
            ' e.g. "05/03/2024 14:02:11 <description>".
            texto = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " " & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " " & Err.Description


            ' `estado4` stays 'True' even on error; only the message shows the failure.
            dbs.Execute("update puerto set estado4 = 'True', mensaje4 = '" & Replace(texto, "'", "''") & "'")
            errors_log(ex.Message, "Servicio Receiber - receiber_Serial - Serial4_DataReceived")
            Err.Clear()
        End Try
    End Sub

End Module

' Handles incoming data on the second serial port. The DataReceived handler reads the flags in the
' puerto table to pick one alarm receiver protocol, reads characters until that protocol's
' terminator, and stores each frame in receiber_serial through parameterized ADODB commands. After
' storing a frame, it hands a log line to registra_fich on a new thread, writes the frame as the
' port status in puerto, resets contador_serial2 and answers the sender. SIA and Silent heartbeat
' frames are answered without being stored, and every eleventh one writes a '@' placeholder row.
' State lives in the module-level dbs, serialport2, contador_serial2 and contador_local_s2.
Imports System.IO.Ports
Imports System.Threading


Partial Module receiber_serial

    ''' <summary>
    ''' Decides whether a SIA frame is empty by measuring the gap between the first "[" and the
    ''' first "]". InStr is 1-based and returns 0 when a bracket is absent, so a missing bracket
    ''' leaves its position at 0. The result is True when at most one character sits between them:
    ''' "[]" at 17 and 18 gives 1 and "[x]" gives 2, both True, while "[ab]" gives 3 and returns
    ''' False. With no brackets both positions are 0 and the result is True; a "]" at 10 with no "["
    ''' gives 10 and returns False.
    ''' </summary>
    Friend Function trama_sia(ByVal trama As String) As Boolean
        Dim Inicial_sia As Integer
        Dim Final_sia As Integer

        If InStr(trama, "[") <> 0 Then Inicial_sia = InStr(trama, "[")
        If InStr(trama, "]") <> 0 Then Final_sia = InStr(trama, "]")

        If Final_sia - Inicial_sia > 2 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Builds the SIA reply from the first 16 characters of the received frame, followed by an
    ''' empty "[]" and Chr(19), which is the same character the SIA reader uses as its terminator. A
    ''' frame shorter than 16 characters is copied whole, because Mid stops at the end of the
    ''' string.
    ''' </summary>
    Friend Function trama_sia1(ByVal trama As String) As String
        Dim trama_sal As String
        trama_sal = Mid(trama, 1, 16) & "[]" & Chr(19)
        Return trama_sal
    End Function

    ''' <summary>
    ''' Runs sql on dbs with each value bound, in order, to the "?" placeholders as an input
    ''' wide-string parameter, so frame text passed here is not concatenated into the SQL. Nothing
    ''' becomes an empty string, and the declared size is at least 1 so that an empty value still
    ''' gets a valid parameter length.
    ''' </summary>
    Friend Sub ejecuta_con_trama(ByVal sql As String, ByVal ParamArray valores() As String)
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each v As String In valores
            Dim valor As String = If(v, "")
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
        Next
        cmd.Execute()
    End Sub

    ''' <summary>
    ''' Only the first row of puerto is read, and only the first protocol flag holding the text
    ''' "True" is served, in the order SurGard, FBI, D6500, SIA, Ademco, Silent. Those branches
    ''' store with tipo 1, 3, 5, 7, 2 and 4 respectively.
    ''' </summary>
    Private Sub SerialPort2_DataReceived(sender As Object, e As SerialDataReceivedEventArgs)
        ' Waits 200 ms so that more of the frame is in the buffer before reading starts.
        Thread.Sleep(200)

        Dim rst As ADODB.Recordset
        Dim mensaje As Object
        Dim i As Integer
        Dim trama As String
        Dim ainsert As String
        Dim replica As String
        Dim frameData() As String

        Try
            ' replica is kept as the text "True" or "False" because it is concatenated into the
            ' insert statements as a quoted literal.
            replica = "False"
            If Module1.replica = True Then
                replica = "True"
            End If
            ' When the registration check fails, the port status records a blocked registration
            ' and nothing is read. This exit comes before rst is opened, so there is nothing to
            ' close.
            If valida_registro = False Then
                dbs.Execute("update puerto set estado2 = 'False', mensaje2 = 'Registro Tellatra Bloqueado'")
                Exit Sub
            End If

            rst = New ADODB.Recordset
            rst.Open("select surgard2,fbi2,d65002,sia2,ademco2,Silent2 from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not rst.EOF Then
                ' The flag counts only when the column text is exactly "True"; And evaluates all
                ' three tests, and the last one alone decides.
                If Not IsDBNull(rst.Fields("surgard2").Value) And rst.Fields("surgard2").Value.ToString <> "" And rst.Fields("surgard2").Value.ToString = "True" Then
                    Try
                        If serialport2.BytesToRead > 0 Then
                            trama = ""
                            ' Reads one character at a time until Chr(20) appears. The For of 21
                            ' only groups the reads, because the Do repeats until the terminator
                            ' arrives. Past 500 characters the read stops and the partial frame is
                            ' stored as it is.
                            Do
                                For i = 1 To 21
                                    trama = trama & Chr(serialport2.ReadChar)
                                    If InStr(trama, Chr(20)) > 0 Then Exit For
                                    If Len(trama) > 500 Then Exit Do
                                Next
                            Loop While InStr(trama, Chr(20)) <= 0
                            ' The stored row, the file log and the status all use the value
                            ' returned by valida_code_s2, not the raw characters.
                            trama = valida_code_s2(trama)
                            ' Only the frame is a bound parameter; tipo, canal and replica are
                            ' literals built into the SQL text.
                            ainsert = "insert into receiber_serial (trama,tipo,canal,replica) values (?,'" & 1 & "','S2','" & replica & "')"
                            ejecuta_con_trama(ainsert, trama)
                            ' registra_fich runs on its own thread and receives a two-element
                            ' string array. It holds the log line, dated in both yyyy-MM-dd and
                            ' dd/MM/yyyy forms, and "2" for this port. threaf_reg_arch is
                            ' overwritten on each frame, so it refers only to the latest thread.
                            threaf_reg_arch = New Thread(AddressOf registra_fich)
                            frameData = {"Rcb-Serial2 - " & Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & trama, "2"}
                            threaf_reg_arch.Start(frameData)
                            ' mensaje2 keeps the last frame received. contador_serial2 is cleared
                            ' after each stored frame, while the outer Catch increments it on
                            ' failures.
                            ejecuta_con_trama("update puerto set estado2 = 'True', mensaje2 = ?", trama)
                            contador_serial2 = 0
                            ' Chr(6) acknowledges the frame to the sender, only after it has been
                            ' stored.
                            serialport2.Write(Chr(6))
                        End If
                    Catch ed As Exception
                        Err.Clear()
                        errors_log(ed.Message, "Servicio Receiber - receiber_Serial - SG 2")
                    End Try

                ElseIf Not IsDBNull(rst.Fields("fbi2").Value) And rst.Fields("fbi2").Value.ToString <> "" And rst.Fields("fbi2").Value.ToString = "True" Then
                    ' Same flow as the SurGard branch, but with Chr(13) as the terminator and tipo
                    ' 3. Here the acknowledgement is written before contador_serial2 is cleared.
                    Try
                        If serialport2.BytesToRead > 0 Then
                            trama = ""
                            Do
                                For i = 1 To 21
                                    trama = trama & Chr(serialport2.ReadChar)
                                    If InStr(trama, Chr(13)) > 0 Then Exit For
                                    If Len(trama) > 500 Then Exit Do
                                Next
                            Loop While InStr(trama, Chr(13)) <= 0
                            trama = valida_code_s2(trama)
                            ainsert = "insert into receiber_serial (trama,tipo,canal,replica) values (?,'" & 3 & "','S2','" & replica & "')"
                            ejecuta_con_trama(ainsert, trama)
                            threaf_reg_arch = New Thread(AddressOf registra_fich)
                            threaf_reg_arch.Start({"Rcb-Serial2 - " & Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & trama, "2"})
                            ejecuta_con_trama("update puerto set estado2 = 'True', mensaje2 = ?", trama)
                            serialport2.Write(Chr(6))
                            contador_serial2 = 0
                        End If
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servicio Receiber - receiber_Serial - FBI 2")
                    End Try

                ElseIf Not IsDBNull(rst.Fields("d65002").Value) And rst.Fields("d65002").Value.ToString <> "" And rst.Fields("d65002").Value.ToString = "True" Then
                    ' Same as the SurGard branch, including the Chr(20) terminator, but stores
                    ' with tipo 5.
                    Try
                        If serialport2.BytesToRead > 0 Then
                            trama = ""
                            Do
                                For i = 1 To 21
                                    trama = trama & Chr(serialport2.ReadChar)
                                    If InStr(trama, Chr(20)) > 0 Then Exit For
                                    If Len(trama) > 500 Then Exit Do
                                Next
                            Loop While InStr(trama, Chr(20)) <= 0
                            trama = valida_code_s2(trama)
                            ainsert = "insert into receiber_serial (trama,tipo,canal,replica) values (?,'" & 5 & "','S2','" & replica & "')"
                            ejecuta_con_trama(ainsert, trama)
                            threaf_reg_arch = New Thread(AddressOf registra_fich)
                            threaf_reg_arch.Start({"Rcb-Serial2 - " & Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & trama, "2"})
                            ejecuta_con_trama("update puerto set estado2 = 'True', mensaje2 = ?", trama)
                            contador_serial2 = 0
                            serialport2.Write(Chr(6))
                        End If
                    Catch oe As Exception
                        Err.Clear()
                        errors_log(oe.Message, "Servicio Receiber - receiber_Serial - D6500 2")
                    End Try

                ElseIf Not IsDBNull(rst.Fields("sia2").Value) And rst.Fields("sia2").Value.ToString <> "" And rst.Fields("sia2").Value.ToString = "True" Then
                    Try
                        If serialport2.BytesToRead > 0 Then
                            trama = ""
                            ' SIA frames end with Chr(19). An over-long read jumps straight to
                            ' registra_sia and skips the heartbeat check, so such a frame is
                            ' stored.
                            Do
                                For i = 1 To 21
                                    trama = trama & Chr(serialport2.ReadChar)
                                    If InStr(trama, Chr(19)) > 0 Then Exit For
                                    If Len(trama) > 500 Then GoTo registra_sia
                                Next
                            Loop While InStr(trama, Chr(19)) <= 0
                            ' A frame with at most one character inside its brackets counts as a
                            ' heartbeat. It is answered with the trama_sia1 echo but not stored or
                            ' logged. The counter runs from 1 to 11; at 11 a '@' row with tipo 7
                            ' is inserted and the counter returns to 0.
                            If trama_sia(trama) = True Then
                                serialport2.Write(trama_sia1(trama))
                                contador_local_s2 = contador_local_s2 + 1
                                If contador_local_s2 > 10 Then
                                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('@','" & 7 & "','S2','" & replica & "')")
                                    contador_local_s2 = 0
                                End If
                                ' Jumps past the storing code to the recordset cleanup;
                                ' contador_serial2 is not cleared on this path.
                                GoTo salir
                            End If
registra_sia:
                            trama = valida_code_s2(trama)
                            ainsert = "insert into receiber_serial (trama,tipo,canal,replica) values (?,'" & 7 & "','S2','" & replica & "')"
                            ejecuta_con_trama(ainsert, trama)
                            threaf_reg_arch = New Thread(AddressOf registra_fich)
                            threaf_reg_arch.Start({"Rcb-Serial2 - " & Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & trama, "2"})
                            ejecuta_con_trama("update puerto set estado2 = 'True', mensaje2 = ?", trama)
                            contador_serial2 = 0
                            ' SIA data frames are answered with the trama_sia1 echo instead of
                            ' Chr(6), built from the value returned by valida_code_s2.
                            serialport2.Write(trama_sia1(trama))
                        End If
                    Catch ex2 As Exception
                        Err.Clear()
                        errors_log(ex2.Message, "Servicio Receiber - receiber_Serial - SIA 2")
                    End Try

                ElseIf Not IsDBNull(rst.Fields("ademco2").Value) And rst.Fields("ademco2").Value.ToString <> "" And rst.Fields("ademco2").Value.ToString = "True" Then
                    ' Same flow with Chr(13) and tipo 2; exceptions here are cleared without a
                    ' call to errors_log.
                    Try
                        If serialport2.BytesToRead > 0 Then
                            trama = ""
                            Do
                                For i = 1 To 21
                                    trama = trama & Chr(serialport2.ReadChar)
                                    If InStr(trama, Chr(13)) > 0 Then Exit For
                                    If Len(trama) > 500 Then Exit Do
                                Next
                            Loop While InStr(trama, Chr(13)) <= 0
                            trama = valida_code_s2(trama)
                            ainsert = "insert into receiber_serial (trama,tipo,canal,replica) values (?,'" & 2 & "','S2','" & replica & "')"
                            ejecuta_con_trama(ainsert, trama)
                            threaf_reg_arch = New Thread(AddressOf registra_fich)
                            threaf_reg_arch.Start({"Rcb-Serial2 - " & Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & trama, "2"})
                            ejecuta_con_trama("update puerto set estado2 = 'True', mensaje2 = ?", trama)
                            contador_serial2 = 0
                            serialport2.Write(Chr(6))
                        End If
                    Catch ex3 As Exception
                        Err.Clear()
                    End Try

                ElseIf Not IsDBNull(rst.Fields("Silent2").Value) And rst.Fields("Silent2").Value.ToString <> "" And rst.Fields("Silent2").Value.ToString = "True" Then
                    Try
                        If serialport2.BytesToRead > 0 Then

                            trama = ""

                            ' Each character is filtered as it is read: a double quote becomes
                            ' "*", and single quotes and "{" are dropped. This happens before the
                            ' Chr(13) check and before the 500-character limit, which jumps to
                            ' registra_silent.
                            Do
                                For i = 1 To 21
                                    Dim x As String
                                    x = Chr(serialport2.ReadChar)
                                    If x = """" Then
                                        x = "*"
                                    ElseIf x = "'" Then
                                        x = ""
                                    ElseIf x = "{" Then
                                        x = ""
                                    End If
                                    trama = trama & x
                                    If InStr(trama, Chr(13)) > 0 Then Exit For
                                    If Len(trama) > 500 Then GoTo registra_silent
                                Next
                            Loop While InStr(trama, Chr(13)) <= 0
                            ' Frames that heart_b accepts are acknowledged with Chr(6) and clear
                            ' contador_serial2, but they are not stored. The eleventh consecutive
                            ' count writes a '@' row with tipo 4 and resets the counter.
                            If heart_b(trama) = True Then
                                serialport2.Write(Chr(6))
                                contador_serial2 = 0
                                contador_local_s2 = contador_local_s2 + 1
                                If contador_local_s2 > 10 Then
                                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('@','" & 4 & "','S2','" & replica & "')")
                                    contador_local_s2 = 0
                                End If
                                GoTo salir
                            End If

registra_silent:
                            trama = valida_code_s2(trama)
                            ainsert = "insert into receiber_serial (trama,tipo,canal,replica) values (?,'" & 4 & "','S2','" & replica & "')"
                            ejecuta_con_trama(ainsert, trama)
                            threaf_reg_arch = New Thread(AddressOf registra_fich)
                            frameData = {"Rcb-Serial2 - " & Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & trama, "2"}
                            threaf_reg_arch.Start(frameData)
                            ejecuta_con_trama("update puerto set estado2 = 'True', mensaje2 = ?", trama)
                            serialport2.Write(Chr(6))
                            contador_serial2 = 0
                        End If
                    Catch at As Exception
                        Err.Clear()
                        errors_log(at.Message, "Servicio Receiber - receiber_Serial - Silent 2")
                    End Try
                End If

            End If

' Reached when a branch finishes, when no flag is set, or by GoTo from a heartbeat. The recordset
' is closed only if it is still open.
salir:
            If Not rst Is Nothing Then
                If rst.State > 0 Then rst.Close()
                rst = Nothing
            End If
        Catch ex As Exception
            ' An error outside the per-protocol handlers, such as one while opening puerto, closes
            ' the recordset, calls conf_puerto2 and counts the failure in contador_serial2.
            If Not rst Is Nothing Then
                If rst.State > 0 Then rst.Close()
                rst = Nothing
            End If
            conf_puerto2()
            contador_serial2 = contador_serial2 + 1
            ' Single quotes in Err.Description are doubled because the message, stamped with the
            ' date and time, is concatenated into the quoted SQL literal below.
            mensaje = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " " & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " " & Replace(Err.Description, "'", "''")
            dbs.Execute("update puerto set estado2 = 'True', mensaje2 = '" & mensaje & "'")
            errors_log(ex.Message, "Servicio Receiber - receiber_Serial - Seria2_DataReceived")
            Err.Clear()
        End Try
    End Sub

End Module

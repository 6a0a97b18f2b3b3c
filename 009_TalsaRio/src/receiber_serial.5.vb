' Handles incoming data on the third serial port. It reads which receiver protocol is switched on
' in the puerto table, collects one terminated frame from the port and records it. Each accepted
' frame is normalised by valida_code_s3, then inserted into receiber_serial with a protocol code
' and channel "S3". It is also handed to a background registra_fich thread for file logging,
' copied into puerto.mensaje3 and acknowledged on the port. Errors outside the per-protocol
' handlers reconfigure the port through conf_puerto3 and are recorded in mensaje3 and errors_log.
Imports System
Imports System.IO.Ports
Imports System.Threading
Imports ADODB
Partial Module receiber_serial

    Private Sub SerialPort3_DataReceived(ByVal sender As Object, ByVal e As SerialDataReceivedEventArgs)
        Dim Reg_Cli As ADODB.Recordset = Nothing
        Dim tramardx3 As String
        Dim aa As Object
        Dim i As Integer
        Dim replic As String
        Dim datos(1) As String
        Dim dfecha As Date
        ' The 200 ms pause lets more of the frame arrive in the input buffer before BytesToRead is
        ' checked and reading starts.
        Thread.Sleep(200)
        Try

            ' replic is written into the replica column of every row this handler inserts, as the
            ' literal text "True" or "False".
            replic = "False"
            If replica = True Then
                replic = "True"
            End If
            ' When valida_registro is False nothing is read: the status row is marked blocked, the
            ' handler returns and the received bytes stay in the input buffer. Reg_Cli has not
            ' been created yet, so there is nothing to close.
            If valida_registro = False Then
                dbs.Execute("update puerto set estado3 = 'False', mensaje3 = 'Registro Tellatra Bloqueado'")
                Exit Sub
            End If
            Reg_Cli = New Recordset
            ' Only the first row of puerto is read, and its six columns act as protocol switches.
            ' If the table is empty or no switch matches, the handler just closes the recordset
            ' and leaves the data unread.
            Reg_Cli.Open("select surgard3,fbi3,d65003,sia3,ademco3,Silent3 from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not Reg_Cli.EOF Then
                ' The ElseIf chain takes the first column whose text is exactly "True", in the
                ' order surgard3, fbi3, d65003, sia3, ademco3, Silent3. If several are "True",
                ' only the earliest is used, and values such as "true" or "1" fall through.
                If Not IsDBNull(Reg_Cli.Fields("surgard3").Value) And Reg_Cli.Fields("surgard3").Value.ToString <> "" And Reg_Cli.Fields("surgard3").Value.ToString = "True" Then
                    Try
                        If serialport3.BytesToRead > 0 Then
                            tramardx3 = ""
                            Do
                                ' Characters are appended one by one until the terminator Chr(20)
                                ' appears. The For of 21 is only a chunk size, because Loop Until
                                ' repeats it while no terminator has been seen. A 10-character
                                ' frame ending in Chr(20) leaves the For on its tenth pass and the
                                ' Do after one round. Past 500 characters with no terminator, Exit
                                ' Do stops reading and the partial text is still processed below.
                                For i = 1 To 21
                                    tramardx3 = tramardx3 & Chr(serialport3.ReadChar)
                                    If InStr(tramardx3, Chr(20)) > 0 Then
                                        Exit For
                                    Else
                                        If Len(tramardx3) > 500 Then
                                            Exit Do
                                        End If
                                    End If
                                Next
                            Loop Until InStr(tramardx3, Chr(20)) > 0
                            ' All later steps store, log and echo the value returned by
                            ' valida_code_s3, not the raw frame.
                            tramardx3 = valida_code_s3(tramardx3)

                            ' tipo 1 marks this protocol; the other branches use 3, 5, 7, 2 and 4.
                            ' Single quotes are doubled so the frame stays inside the SQL string
                            ' literal.
                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(tramardx3, "'", "''") & "','" & 1 & "','" & "S3" & "','" & replic & "')")
                            ' Each frame gets a new thread, so the handler does not wait for file
                            ' logging. registra_fich receives the array as its start parameter,
                            ' with the log line first and the port number "3" second.
                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)
                            ' The log line carries the same local date twice, as yyyy-MM-dd and as
                            ' dd/MM/yyyy. Converting Now to UTC and back leaves the local time
                            ' unchanged.
                            datos(0) = "Rcb-Serial3 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & tramardx3
                            datos(1) = "3"
                            threaf_reg_arch.Start(datos)
                            ' estado3 'True' marks the port as working, and mensaje3 shows the
                            ' last received frame.
                            dbs.Execute("update puerto set estado3 = 'True', mensaje3 = '" & Replace(tramardx3, "'", "''") & "'")
                            ' Chr(6) is the ASCII ACK byte, sent only after the frame has been
                            ' stored. Resetting contador_serial3 clears the failure count that the
                            ' outer Catch increments.
                            serialport3.Write(chr(6))
                            contador_serial3 = 0
                        End If
                    Catch ex As Exception
                        ' Any error in this protocol handler, such as a read timeout or a failed
                        ' insert, is discarded here and never reaches the outer Catch. The port is
                        ' not reconfigured, and no ACK goes out if the failure comes before the
                        ' Write.
                        Err.Clear()
                    End Try

                ElseIf Not IsDBNull(Reg_Cli.Fields("fbi3").Value) And Reg_Cli.Fields("fbi3").Value.ToString <> "" And Reg_Cli.Fields("fbi3").Value.ToString = "True" Then
                    Try
                        If serialport3.BytesToRead > 0 Then
                            tramardx3 = ""
                            Do
                                ' Same read loop as above, but the frame ends at a carriage
                                ' return, Chr(13).
                                For i = 1 To 21
                                    tramardx3 = tramardx3 & Chr(serialport3.ReadChar)
                                    If InStr(tramardx3, Chr(13)) > 0 Then
                                        Exit For
                                    Else
                                        If Len(tramardx3) > 500 Then
                                            Exit Do
                                        End If
                                    End If
                                Next
                            Loop Until InStr(tramardx3, Chr(13)) > 0
                            tramardx3 = valida_code_s3(tramardx3)

                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(tramardx3, "'", "''") & "','" & 3 & "','" & "S3" & "','" & replic & "')")
                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)
                            datos(0) = "Rcb-Serial3 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & tramardx3
                            datos(1) = "3"
                            threaf_reg_arch.Start(datos)
                            aa = tramardx3
                            dbs.Execute("update puerto set estado3 = 'True', mensaje3 = '" & Replace(aa, "'", "''") & "'")
                            serialport3.Write(Chr(6))

                        End If
                        ' Here the reset sits outside the BytesToRead check, so contador_serial3
                        ' returns to zero even when there was nothing to read.
                        contador_serial3 = 0
                    Catch ex As Exception
                        Err.Clear()
                    End Try
                ElseIf Not IsDBNull(Reg_Cli.Fields("d65003").Value) And Reg_Cli.Fields("d65003").Value.ToString <> "" And Reg_Cli.Fields("d65003").Value.ToString = "True" Then
                    Try
                        If serialport3.BytesToRead > 0 Then
                            tramardx3 = ""
                            ' Same Chr(20) terminator as the first branch; these frames are stored
                            ' with tipo 5.
                            Do
                                For i = 1 To 21
                                    tramardx3 = tramardx3 & Chr(serialport3.ReadChar)
                                    If InStr(tramardx3, Chr(20)) > 0 Then
                                        Exit For
                                    Else
                                        If Len(tramardx3) > 500 Then
                                            Exit Do
                                        End If
                                    End If
                                Next
                            Loop Until InStr(tramardx3, Chr(20)) > 0
                            tramardx3 = valida_code_s3(tramardx3)
                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(tramardx3, "'", "''") & "','" & 5 & "','" & "S3" & "','" & replic & "')")
                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)
                            datos(0) = "Rcb-Serial3 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & tramardx3
                            datos(1) = "3"
                            threaf_reg_arch.Start(datos)
                            dbs.Execute("update puerto set estado3 = 'True', mensaje3 = '" & Replace(tramardx3, "'", "''") & "'")
                            serialport3.Write(chr(6))
                            contador_serial3 = 0
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try
                ElseIf Not IsDBNull(Reg_Cli.Fields("sia3").Value) And Reg_Cli.Fields("sia3").Value.ToString <> "" And Reg_Cli.Fields("sia3").Value.ToString = "True" Then
                    Try
                        If serialport3.BytesToRead > 0 Then
                            tramardx3 = ""
                            Do
                                ' SIA frames end at Chr(19); the 500-character cap applies as
                                ' elsewhere.
                                For i = 1 To 21
                                    tramardx3 = tramardx3 & Chr(serialport3.ReadChar)
                                    If InStr(tramardx3, Chr(19)) > 0 Then
                                        Exit For
                                    Else
                                        If Len(tramardx3) > 500 Then
                                            Exit Do
                                        End If
                                    End If
                                Next
                            Loop Until InStr(tramardx3, Chr(19)) > 0


                            ' A terminated frame that trama_sia accepts is answered with the reply
                            ' built by trama_sia1 and is not stored, logged or copied to mensaje3.
                            ' Only an "@" row with tipo 7 is inserted, on every 11th such frame.
                            ' For example, with the count at 10 the next frame raises it to 11,
                            ' passes the > 10 test, inserts the row and resets the count to 0.
                            If InStr(tramardx3, Chr(19)) > 0 AndAlso trama_sia(tramardx3) Then
                                serialport3.Write(trama_sia1(tramardx3))
                                contador_local_s3 = contador_local_s3 + 1
                                If contador_local_s3 > 10 Then
                                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & "@" & "','" & 7 & "','" & "S3" & "','" & replic & "')")
                                    contador_local_s3 = 0
                                End If
                                ' GoTo salir skips the storage steps but still reaches the shared
                                ' recordset cleanup. contador_serial3 is not reset on this path.
                                GoTo salir
                            End If
                            tramardx3 = valida_code_s3(tramardx3)
                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(tramardx3, "'", "''") & "','" & 7 & "','" & "S3" & "','" & replic & "')")
                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)
                            datos(0) = "Rcb-Serial3 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & tramardx3
                            datos(1) = "3"
                            threaf_reg_arch.Start(datos)
                            dbs.Execute("update puerto set estado3 = 'True', mensaje3 = '" & Replace(tramardx3, "'", "''") & "'")
                            ' Stored SIA frames are answered with the trama_sia1 reply instead of
                            ' ACK, and contador_serial3 is left unchanged in this branch.
                            serialport3.Write(trama_sia1(tramardx3))

                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try
                ElseIf Not IsDBNull(Reg_Cli.Fields("ademco3").Value) And Reg_Cli.Fields("ademco3").Value.ToString <> "" And Reg_Cli.Fields("ademco3").Value.ToString = "True" Then
                    Try
                        If serialport3.BytesToRead > 0 Then
                            tramardx3 = ""
                            ' Frames end at Chr(13) as in the fbi3 branch and are stored with tipo
                            ' 2.
                            Do
                                For i = 1 To 21
                                    tramardx3 = tramardx3 & Chr(serialport3.ReadChar)
                                    If InStr(tramardx3, Chr(13)) > 0 Then
                                        Exit For
                                    Else
                                        If Len(tramardx3) > 500 Then
                                            Exit Do
                                        End If
                                    End If
                                Next
                            Loop Until InStr(tramardx3, Chr(13)) > 0
                            tramardx3 = valida_code_s3(tramardx3)
                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(tramardx3, "'", "''") & "','" & 2 & "','" & "S3" & "','" & replic & "')")
                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)
                            datos(0) = "Rcb-Serial3 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & tramardx3
                            datos(1) = "3"
                            threaf_reg_arch.Start(datos)
                            dbs.Execute("update puerto set estado3 = 'True', mensaje3 = '" & Replace(tramardx3, "'", "''") & "'")
                            serialport3.Write(chr(6))
                            contador_serial3 = 0
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try
                ElseIf Not IsDBNull(Reg_Cli.Fields("Silent3").Value) And Reg_Cli.Fields("Silent3").Value.ToString <> "" And Reg_Cli.Fields("Silent3").Value.ToString = "True" Then
                    Try
                        If serialport3.BytesToRead > 0 Then
                            tramardx3 = ""
                            Do
                                For i = 1 To 21
                                    ' Each character is filtered before it is appended. A double
                                    ' quote becomes "*", and a single quote or "{" is dropped, so
                                    ' these never reach heart_b, valida_code_s3 or the database.
                                    ' Dropped characters do not count toward the 500 cap.
                                    Dim ghj As String = Chr(serialport3.ReadChar)
                                    If ghj = chr(34) Then
                                        ghj = "*"
                                    ElseIf ghj = "'" Then
                                        ghj = ""
                                    ElseIf ghj = "{" Then
                                        ghj = ""
                                    End If
                                    tramardx3 = tramardx3 & ghj
                                    If InStr(tramardx3, Chr(13)) > 0 Then
                                        Exit For
                                    Else
                                        If Len(tramardx3) > 500 Then
                                            Exit Do
                                        End If
                                    End If
                                Next
                            Loop Until InStr(tramardx3, Chr(13)) > 0
                            ' A terminated frame that heart_b accepts is handled as a heartbeat.
                            ' It is acknowledged and clears contador_serial3, and it is not
                            ' stored. Only an "@" row with tipo 4 goes in on every 11th such
                            ' frame, counted with the same contador_local_s3 as the SIA branch.
                            If InStr(tramardx3, Chr(13)) > 0 AndAlso heart_b(tramardx3) Then
                                serialport3.Write(chr(6))
                                contador_serial3 = 0
                                contador_local_s3 = contador_local_s3 + 1
                                If contador_local_s3 > 10 Then
                                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & "@" & "','" & 4 & "','" & "S3" & "','" & replic & "')")
                                    contador_local_s3 = 0
                                End If
                                GoTo salir
                            End If
                            tramardx3 = valida_code_s3(tramardx3)
                            dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & Replace(tramardx3, "'", "''") & "','" & 4 & "','" & "S3" & "','" & replic & "')")
                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)
                            ' This branch gives the logging thread its own datos1 array instead of
                            ' datos.
                            Dim datos1(1) As String
                            datos1(0) = "Rcb-Serial3 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & tramardx3
                            datos1(1) = "3"
                            threaf_reg_arch.Start(datos1)
                            dbs.Execute("update puerto set estado3 = 'True', mensaje3 = '" & Replace(tramardx3, "'", "''") & "'")
                            serialport3.Write(chr(6))
                            contador_serial3 = 0
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try
                End If
            End If
' Shared exit, also reached by both GoTo jumps. The recordset is closed if it is in any state
' above closed, then released.
salir:
            If Not Reg_Cli Is Nothing Then
                If Reg_Cli.State > ObjectStateEnum.adStateClosed Then
                    Reg_Cli.Close()
                End If
                Reg_Cli = Nothing
            End If
        Catch ex As Exception

            ' This is reached only for errors outside the protocol handlers, such as the
            ' blocked-status update or opening the puerto recordset. The recordset is released
            ' here because salir is skipped.
            If Not Reg_Cli Is Nothing Then
                If Reg_Cli.State > ObjectStateEnum.adStateClosed Then
                    Reg_Cli.Close()
                End If
                Reg_Cli = Nothing
            End If
            ' Port 3 is set up again by conf_puerto3. contador_serial3 counts these failures until
            ' a stored frame resets it.
            conf_puerto3()
            contador_serial3 = contador_serial3 + 1

            ' The error text is stamped with local date and time. estado3 is still set to 'True',
            ' so the failure shows only through mensaje3.
            aa = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " " & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " " & Err.Description
            dbs.Execute("update puerto set estado3 = 'True', mensaje3 = '" & Replace(aa, "'", "''") & "'")
            ' errors_log receives the exception message and a label naming this handler.
            errors_log(ex.Message, "Servicio Receiber - receiber_Serial - Seria3_DataReceived")

            Err.Clear()
        End Try
    End Sub


End Module

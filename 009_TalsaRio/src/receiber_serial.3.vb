' Receives alarm frames on serialport1 and, depending on which protocol flag is "True" in the
' puerto table, reads up to that protocol's terminator character. Each frame is normalized by
' ValIda_Code_S1 and stored in receiber_serial on channel "S1" with a per-protocol tipo code. It
' is then written to a file log on a new thread, mirrored into puerto.mensaje1, and acknowledged
' on the port. SIA and Silent heartbeats are answered without being logged. They share
' contador_local_s1, which periodically records an "@" row. Errors inside a protocol branch are
' only logged. Errors outside one bump contador_serial1, call conf_puerto1 and mark the port down,
' and ejecuta_sql_param runs every parameterized write through the shared dbs connection.
Imports ADODB
Imports System.Threading.Thread
Partial Module receiber_serial


    ''' <summary>
    ''' The 200 ms pause runs before any BytesToRead check, so bytes that arrive during it are
    ''' counted and can be read in the same call.
    ''' </summary>
    Private Sub SerialPort1_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs)

        Dim rs As Recordset
        Dim trama As String
        Dim out_trama As Object
        Threading.Thread.Sleep(200)
        ' The replica column receives the text "True" or "False", not a boolean, in every insert
        ' below.
        Dim replica_txt As String = "False"

        If replica = True Then

            replica_txt = "True"

        End If

        Try

            ' When registration fails, the status row is marked blocked and the handler returns
            ' without reading, so any bytes received stay in the port buffer.
            If valida_registro = False Then

                dbs.Execute("update puerto set estado1 = 'False', mensaje1 = 'Registro Tellatra Bloqueado'")

                Exit Sub

            End If

            rs = New Recordset

            ' Only the first row is examined, and the ElseIf chain picks the first flag that
            ' equals "True" in this order: surgard1, fbi1, d65001, sia1, ademco1, Silent1. With no
            ' flag set, nothing is read.
            rs.Open("select surgard1,fbi1,d65001,sia1,ademco1,Silent1 from puerto", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            If rs.EOF = False Then

                ' And does not short-circuit, but DBNull.Value.ToString returns an empty string,
                ' so a null field simply fails the "True" comparison instead of throwing.
                If IsDBNull(rs.Fields("surgard1").Value) = False And rs.Fields("surgard1").Value.ToString <> "" And rs.Fields("surgard1").Value.ToString = "True" Then

                    Try

                        ' With no bytes waiting, nothing is stored, logged or acknowledged.
                        If serialport1.BytesToRead > 0 Then

                            trama = ""


                            Do


                                ' Each pass of the For reads up to 21 characters and rescans the
                                ' whole frame for the terminator Chr(20) after every one. The Do
                                ' repeats passes until that terminator appears. ReadChar blocks,
                                ' so a sender that stops mid-frame surfaces as a timeout exception
                                ' in the Catch below.
                                For i As Integer = 1 To 20 + 1

                                    trama = trama + Chr(serialport1.ReadChar)

                                    If InStr(trama, Chr(20), CompareMethod.Binary) > 0 Then

                                        Exit For

                                    End If

                                    ' Past 500 characters the Do is left without a terminator, and
                                    ' the oversized frame is still processed and stored below.
                                    If Len(trama) > 500 Then

                                        Exit Do

                                    End If

                                Next


                            Loop Until InStr(trama, Chr(20), CompareMethod.Binary) > 0


                            ' The returned value replaces the raw frame and is the text stored,
                            ' logged and written into mensaje1.
                            trama = ValIda_Code_S1(trama)


                            ' The tipo values used are 1 here, 3 for fbi1, 5 for d65001, 7 for
                            ' sia1, 2 for ademco1 and 4 for Silent1.
                            ejecuta_sql_param("insert into receiber_serial (trama,tipo,canal,replica) values (?,?,?,?)", trama, CStr(1), "S1", replica_txt)

                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)

                            ' registra_fich receives a two-element array: the log line and "1".
                            ' ToUniversalTime.ToLocalTime gives the local time, and the date
                            ' appears twice in two formats.
                            threaf_reg_arch.Start(New String() {"Rcb-Serial1 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & trama, "1"})

                            out_trama = trama

                            ejecuta_sql_param("update puerto set estado1 = 'True', mensaje1 = ?", out_trama)
                            ' A successful frame clears the failure counter that the outer Catch
                            ' increments.
                            contador_serial1 = 0

                            ' The ACK Chr(6) goes out only after both database writes succeed; a
                            ' failing write jumps to the Catch and no acknowledgement is sent.
                            serialport1.Write(Chr(6))

                        End If

                    Catch ex As Exception
                        ' This inner Catch handles the error, so the outer Catch does not run:
                        ' contador_serial1 is not incremented, conf_puerto1 is not called and
                        ' estado1 is left as it was.
                        Err.Clear()

                        errors_log(ex.Message, "Servicio Receiber - receiber_Serial - SG 1")

                    End Try


                ElseIf IsDBNull(rs.Fields("fbi1").Value) = False And rs.Fields("fbi1").Value.ToString <> "" And rs.Fields("fbi1").Value.ToString = "True" Then

                    Try

                        If serialport1.BytesToRead > 0 Then

                            trama = ""


                            Do


                                For i As Integer = 1 To 20 + 1

                                    trama = trama + Chr(serialport1.ReadChar)

                                    ' FBI frames end at carriage return Chr(13); the rest of the
                                    ' flow matches the surgard1 branch with tipo 3.
                                    If InStr(trama, Chr(13), CompareMethod.Binary) > 0 Then

                                        Exit For

                                    End If

                                    If Len(trama) > 500 Then

                                        Exit Do

                                    End If

                                Next


                            Loop Until InStr(trama, Chr(13), CompareMethod.Binary) > 0


                            trama = ValIda_Code_S1(trama)


                            ejecuta_sql_param("insert into receiber_serial (trama,tipo,canal,replica) values (?,?,?,?)", trama, CStr(3), "S1", replica_txt)

                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)

                            threaf_reg_arch.Start(New String() {"Rcb-Serial1 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & trama, "1"})


                            ejecuta_sql_param("update puerto set estado1 = 'True', mensaje1 = ?", trama)
                            serialport1.Write(Chr(6))

                            contador_serial1 = 0
                        End If

                    Catch ex As Exception
                        Err.Clear()

                        errors_log(ex.Message, "Servicio Receiber - receiber_Serial - FBI 1")

                    End Try

                ElseIf IsDBNull(rs.Fields("d65001").Value) = False And rs.Fields("d65001").Value.ToString <> "" And rs.Fields("d65001").Value.ToString = "True" Then

                    Try

                        If serialport1.BytesToRead > 0 Then

                            trama = ""


                            Do


                                For i As Integer = 1 To 20 + 1

                                    trama = trama + Chr(serialport1.ReadChar)

                                    ' d65001 uses the same Chr(20) terminator as surgard1, and its
                                    ' rows get tipo 5.
                                    If InStr(trama, Chr(20), CompareMethod.Binary) > 0 Then

                                        Exit For

                                    End If

                                    If Len(trama) > 500 Then

                                        Exit Do

                                    End If

                                Next


                            Loop Until InStr(trama, Chr(20), CompareMethod.Binary) > 0

                            trama = ValIda_Code_S1(trama)

                            ejecuta_sql_param("insert into receiber_serial (trama,tipo,canal,replica) values (?,?,?,?)", trama, CStr(5), "S1", replica_txt)

                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)

                            threaf_reg_arch.Start(New String() {"Rcb-Serial1 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & trama, "1"})

                            ejecuta_sql_param("update puerto set estado1 = 'True', mensaje1 = ?", trama)

                            contador_serial1 = 0

                            serialport1.Write(Chr(6))


                        End If

                    Catch ex As Exception
                        Err.Clear()

                        errors_log(ex.Message, "Servicio Receiber - receiber_Serial - D6500 1")

                    End Try

                ElseIf IsDBNull(rs.Fields("sia1").Value) = False And rs.Fields("sia1").Value.ToString <> "" And rs.Fields("sia1").Value.ToString = "True" Then

                    Try

                        If serialport1.BytesToRead > 0 Then

                            trama = ""


                            Do


                                For i As Integer = 1 To 20 + 1

                                    trama = trama + Chr(serialport1.ReadChar)

                                    ' SIA frames end at Chr(19).
                                    If InStr(trama, Chr(19), CompareMethod.Binary) > 0 Then

                                        Exit For

                                    End If

                                    If Len(trama) > 500 Then

                                        ' An oversized SIA frame jumps past the heartbeat test
                                        ' straight to normal storage.
                                        GoTo sigue_sia1

                                    End If

                                Next


                            Loop Until InStr(trama, Chr(19), CompareMethod.Binary) > 0


                            '---------------------trama heart beat-------------
                            If trama_sia(trama) Then

                                ' A heartbeat is answered with trama_sia1 of the raw frame instead
                                ' of an ACK, and it is neither logged to file nor written into
                                ' mensaje1.
                                serialport1.Write(trama_sia1(trama))

                                contador_local_s1 = contador_local_s1 + 1

                                ' contador_local_s1 counts heartbeats from 1 to 11. On the 11th it
                                ' exceeds 10, so one "@" row with tipo 7 is inserted and the
                                ' counter returns to 0; that is one row per 11 heartbeats. The
                                ' Silent branch uses the same counter.
                                If contador_local_s1 > 10 Then

                                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & "@" & "','" & 7 & "','" & "S1" & "','" & replica_txt & "')")

                                    contador_local_s1 = 0

                                End If

                                ' Goes straight to recordset cleanup; unlike the Silent heartbeat,
                                ' contador_serial1 is not reset here.
                                GoTo salir

                            End If
                            '---------------------------------------------------------

sigue_sia1:
                            trama = ValIda_Code_S1(trama)


                            ejecuta_sql_param("insert into receiber_serial (trama,tipo,canal,replica) values (?,?,?,?)", trama, CStr(7), "S1", replica_txt)

                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)

                            threaf_reg_arch.Start(New String() {"Rcb-Serial1 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & trama, "1"})


                            ejecuta_sql_param("update puerto set estado1 = 'True', mensaje1 = ?", trama)
                            contador_serial1 = 0


                            ' SIA events are acknowledged with trama_sia1 of the normalized frame
                            ' rather than Chr(6).
                            serialport1.Write(trama_sia1(trama))

                        End If

                    Catch es As Exception
                        Err.Clear()

                        errors_log(es.Message, "Servicio Receiber - receiber_Serial - SIA 1")

                    End Try

                ElseIf IsDBNull(rs.Fields("ademco1").Value) = False And rs.Fields("ademco1").Value.ToString <> "" And rs.Fields("ademco1").Value.ToString = "True" Then

                    Try

                        If serialport1.BytesToRead > 0 Then

                            trama = ""


                            Do


                                For i As Integer = 1 To 20 + 1

                                    trama = trama + Chr(serialport1.ReadChar)

                                    If InStr(trama, Chr(13), CompareMethod.Binary) > 0 Then

                                        Exit For

                                    End If

                                    If Len(trama) > 500 Then

                                        Exit Do

                                    End If

                                Next


                            Loop Until InStr(trama, Chr(13), CompareMethod.Binary) > 0


                            trama = ValIda_Code_S1(trama)

                            ejecuta_sql_param("insert into receiber_serial (trama,tipo,canal,replica) values (?,?,?,?)", trama, CStr(2), "S1", replica_txt)

                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)

                            threaf_reg_arch.Start(New String() {"Rcb-Serial1 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & trama, "1"})


                            ejecuta_sql_param("update puerto set estado1 = 'True', mensaje1 = ?", trama)
                            contador_serial1 = 0

                            serialport1.Write(Chr(6))

                        End If

                    Catch ex As Exception

                        ' Only the Ademco branch also writes the exception message to the file log
                        ' before recording it in errors_log.
                        threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)

                        threaf_reg_arch.Start(New String() {"Recive trama " & ex.Message, "1"})


                        Err.Clear()

                        errors_log(ex.Message, "Servicio Receiber - receiber_Serial - Ademco 1")


                    End Try

                ElseIf IsDBNull(rs.Fields("Silent1").Value) = False And rs.Fields("Silent1").Value.ToString <> "" And rs.Fields("Silent1").Value.ToString = "True" Then

                    Try

                        If serialport1.BytesToRead > 0 Then

                            trama = ""


                            Do


                                For i As Integer = 1 To 20 + 1
                                    ' Each character is filtered before it is appended: a double
                                    ' quote becomes "*", and single quotes and "{" are dropped.
                                    ' Dropped characters still use up one of the 21 reads in the
                                    ' pass, but they do not count toward the 500-character limit.
                                    Dim line_caract As String = Chr(serialport1.ReadChar)

                                    If line_caract = """" Then
                                        line_caract = "*"
                                    ElseIf line_caract = "'" Then
                                        line_caract = ""
                                    ElseIf line_caract = "{" Then
                                        line_caract = ""
                                    End If

                                    trama = trama + line_caract

                                    If InStr(trama, Chr(13), CompareMethod.Binary) > 0 Then

                                        Exit For

                                    End If

                                    If Len(trama) > 500 Then

                                        ' An oversized Silent frame skips the heartbeat test and
                                        ' is stored as a normal event.
                                        GoTo sigue_silent1

                                    End If

                                Next


                            Loop Until InStr(trama, Chr(13), CompareMethod.Binary) > 0


                            ' A Silent heartbeat resets contador_serial1, feeds the shared counter
                            ' (an "@" row with tipo 4 every 11th), is acknowledged with Chr(6) and
                            ' skips storage.
                            If heart_b(trama) Then

                                contador_serial1 = 0

                                contador_local_s1 = contador_local_s1 + 1

                                If contador_local_s1 > 10 Then

                                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & "@" & "','" & 4 & "','" & "S1" & "','" & replica_txt & "')")

                                    contador_local_s1 = 0

                                End If

                                serialport1.Write(Chr(6))

                                GoTo salir
                            End If

sigue_silent1:
                            trama = ValIda_Code_S1(trama)


                            ejecuta_sql_param("insert into receiber_serial (trama,tipo,canal,replica) values (?,?,?,?)", trama, CStr(4), "S1", replica_txt)

                            threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)

                            threaf_reg_arch.Start(New String() {"Rcb-Serial1 - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " - " & trama, "1"})


                            ejecuta_sql_param("update puerto set estado1 = 'True', mensaje1 = ?", trama)
                            contador_serial1 = 0

                            serialport1.Write(Chr(6))

                        End If

                    Catch es As Exception

                        Err.Clear()

                        errors_log(es.Message, "Servicio Receiber - receiber_Serial - Silent 1")


                    End Try


                End If

            End If

' Reached by normal fall-through and by both heartbeat GoTo jumps. State greater than 0 means the
' recordset is open, so Close is never called on one that is already closed.
salir:
            If Not rs Is Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If

        Catch ex As Exception

            ' rs can still be Nothing here when the failure happens before the recordset is
            ' created, for example in the blocked-status update.
            If Not rs Is Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If


            ' Outer failures accumulate in contador_serial1 until a successful frame or a Silent
            ' heartbeat resets it, and each one calls conf_puerto1 again.
            contador_serial1 = contador_serial1 + 1
            conf_puerto1()

            ' Inside a Catch, Err holds the caught exception, so mensaje1 gets a "dd/MM/yyyy
            ' HH:mm:ss" timestamp followed by its description.
            Dim msgs = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & " " & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " " & Err.Description
            ejecuta_sql_param("update puerto set estado1 = 'False', mensaje1 = ?", msgs)

            errors_log(ex.Message, "Servicio Receiber - receiber_Serial - Seria1_DataReceived")

            Err.Clear()

        End Try

    End Sub

    ''' <summary>
    ''' Binds the values, in order, to the "?" placeholders of sql through the Parameters argument
    ''' of Command.Execute. A new Command is created on the shared dbs connection for each call, and
    ''' the affected-row count lands in afectados without being read. There is no error handling
    ''' here, so a failure propagates to the caller's Catch.
    ''' </summary>
    Private Sub ejecuta_sql_param(ByVal sql As String, ByVal ParamArray valores() As Object)

        Dim cmd As New Command
        Dim afectados As Object = Nothing
        ' The array is passed as Object so that it reaches the COM Execute call as a single
        ' variant array of parameter values.
        Dim parametros As Object = valores

        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        cmd.Execute(afectados, parametros)

    End Sub



End Module

Imports System.IO.Ports
Imports System.Threading

Partial Module receiber_serial

    ''' <summary>
    ''' These fields are reassigned to new SerialPort instances whenever the matching conf_puertoN
    ''' sub runs, so other code should read the field when it needs the port rather than keep an
    ''' older instance.
    ''' </summary>
    Public serialport1 As New SerialPort
    Public serialport2 As New SerialPort
    Public serialport3 As New SerialPort
    Public serialport4 As New SerialPort
    Public serialport5 As New SerialPort
    Public serialport6 As New SerialPort
    Public serialport7 As New SerialPort
    Public serialport8 As New SerialPort

    Dim threaf_reg_arch As System.Threading.Thread
    Dim contador_local_s1, contador_local_s2, contador_local_s3, contador_local_s4, contador_local_s5, contador_local_s6, contador_local_s7, contador_local_s8 As Integer

    Private Const tram_blank As String = ("@    " & Chr(20))

    ''' <summary>
    ''' Can be called again to apply changed settings, because an open port is closed and replaced
    ''' before the table is read.
    ''' </summary>
    Friend Sub conf_puerto1()
        Dim rs As ADODB.Recordset
        Try

            ' Closing first frees the OS port so the same PortName can be opened again below;
            ' SerialPort.Open throws if this process still holds it.
            If serialport1.IsOpen Then
                serialport1.Close()
                serialport1 = New SerialPort
            End If

            rs = New ADODB.Recordset
            ' Only the first row is read.
            rs.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            ' An empty table leaves the port closed and writes no status at all.
            If rs.EOF = False Then
                If IsDBNull(rs.Fields("puerto1").Value) = False Then
                    ' A blank port name marks the line as unused; as with EOF, no status columns
                    ' are written.
                    If rs.Fields("puerto1").Value.ToString <> "" Then
                        ' The flag is compared as text, so only the exact string "True" selects
                        ' the modem path; null, "False" or any other value falls through to a
                        ' direct serial connection.
                        If IsDBNull(rs.Fields("modem_pto1").Value) = False AndAlso rs.Fields("modem_pto1").Value.ToString = "True" Then
                            Dim var_modem As New receiver_modem
                            ' This branch does not touch serialport1, so after a reconfiguration
                            ' the field stays as the unopened replacement created above.
                            var_modem.conf_puerto1(rs.Fields("puerto1").Value.ToString, 1)
                        Else
                            ' A fresh instance gets exactly one DataReceived handler; re-adding
                            ' the handler to an instance that already had one would attach it
                            ' twice.
                            serialport1 = New SerialPort
                            AddHandler serialport1.DataReceived, AddressOf SerialPort1_DataReceived
                            serialport1.PortName = rs.Fields("puerto1").Value.ToString
                            ' The string values rely on implicit conversion; a non-numeric baud
                            ' rate, data-bit count or stop-bit value throws, which lands in the
                            ' Catch and is reported as a failed connection.
                            serialport1.BaudRate = rs.Fields("velocidad1").Value.ToString
                            serialport1.Parity = tip_par(rs.Fields("pariedad1").Value.ToString)
                            serialport1.DataBits = rs.Fields("num_bits1").Value.ToString
                            serialport1.StopBits = rs.Fields("bits1").Value.ToString
                            ' With a threshold of one, DataReceived fires as soon as any byte is
                            ' buffered, so the handler may see partial frames.
                            serialport1.ReceivedBytesThreshold = "1"
                            ' Open throws if the port does not exist or is held by another
                            ' process. The success update below is then skipped, and serialport1
                            ' is left as an unopened instance with its handler attached.
                            serialport1.Open()

                            ' The update has no WHERE clause, so it writes to every row of puerto.
                            ' conectar1 is reset to 'False' here and in the Catch, whatever the
                            ' outcome.
                            dbs.Execute("update puerto set estado1 = 'True', mensaje1 = 'Conectado', conectar1 = 'False'")
                        End If
                    End If
                End If
            End If

            ' Close is called only when State is non-zero, because ADO raises an error when
            ' closing a recordset that is not open.
            If Not (rs Is Nothing) Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If

        Catch ex As Exception
            ' rs can still be Nothing here if the exception came from closing serialport1 before
            ' the recordset was created.
            If Not (rs Is Nothing) Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            ' Clears the VB Err object, which also holds this exception while the Catch runs.
            Err.Clear()
            ' The exception text passes through valida_textbox before being concatenated into the
            ' SQL. If this update itself throws, the exception leaves the sub and errors_log is
            ' not reached.
            dbs.Execute("update puerto set estado1 = 'False', mensaje1 = '" & valida_textbox(ex.Message) & "', conectar1 = 'False'")
            errors_log(ex.Message, "Servicio Receiber - receiber_Serial - conf_puerto1")
        End Try
    End Sub

    Friend Sub conf_puerto2()
        Dim rs As ADODB.Recordset
        Try

            If serialport2.IsOpen Then
                serialport2.Close()
                serialport2 = New SerialPort
            End If

            rs = New ADODB.Recordset
            rs.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.EOF = False Then
                If IsDBNull(rs.Fields("puerto2").Value) = False Then
                    If rs.Fields("puerto2").Value.ToString <> "" Then
                        If IsDBNull(rs.Fields("modem_pto2").Value) = False AndAlso rs.Fields("modem_pto2").Value.ToString = "True" Then
                            Dim var_modem As New receiver_modem
                            var_modem.conf_puerto1(rs.Fields("puerto2").Value.ToString, 2)
                        Else
                            serialport2 = New SerialPort
                            AddHandler serialport2.DataReceived, AddressOf SerialPort2_DataReceived
                            serialport2.PortName = rs.Fields("puerto2").Value.ToString
                            serialport2.BaudRate = rs.Fields("velocidad2").Value.ToString
                            serialport2.Parity = tip_par(rs.Fields("pariedad2").Value.ToString)
                            serialport2.DataBits = rs.Fields("num_bits2").Value.ToString
                            serialport2.StopBits = rs.Fields("bits2").Value.ToString
                            serialport2.ReceivedBytesThreshold = "1"
                            ' A failure here skips the success update, and the Catch writes
                            ' estado2 = 'False' with the exception text instead.
                            serialport2.Open()

                            dbs.Execute("update puerto set estado2 = 'True', mensaje2 = 'Conectado', conectar2 = 'False'")
                        End If
                    End If
                End If
            End If

            If Not (rs Is Nothing) Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If

        Catch ex As Exception
            If Not (rs Is Nothing) Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            Err.Clear()
            dbs.Execute("update puerto set estado2 = 'False', mensaje2 = '" & valida_textbox(ex.Message) & "', conectar2 = 'False'")
            errors_log(ex.Message, "Servicio Receiber - receiber_Serial - conf_puerto2")
        End Try
    End Sub

    Friend Sub conf_puerto3()
        Dim rs As ADODB.Recordset
        Try

            If serialport3.IsOpen Then
                serialport3.Close()
                serialport3 = New SerialPort
            End If

            rs = New ADODB.Recordset
            rs.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.EOF = False Then
                If IsDBNull(rs.Fields("puerto3").Value) = False Then
                    If rs.Fields("puerto3").Value.ToString <> "" Then
                        ' Only the text "True" takes the modem path; a null flag is tested first
                        ' so that ToString is never called on DBNull.
                        If IsDBNull(rs.Fields("modem_pto3").Value) = False AndAlso rs.Fields("modem_pto3").Value.ToString = "True" Then
                            Dim var_modem As New receiver_modem
                            var_modem.conf_puerto1(rs.Fields("puerto3").Value.ToString, 3)
                        Else
                            serialport3 = New SerialPort
                            AddHandler serialport3.DataReceived, AddressOf SerialPort3_DataReceived
                            serialport3.PortName = rs.Fields("puerto3").Value.ToString
                            serialport3.BaudRate = rs.Fields("velocidad3").Value.ToString
                            serialport3.Parity = tip_par(rs.Fields("pariedad3").Value.ToString)
                            serialport3.DataBits = rs.Fields("num_bits3").Value.ToString
                            serialport3.StopBits = rs.Fields("bits3").Value.ToString
                            serialport3.ReceivedBytesThreshold = "1"
                            ' An exception from here or from any conversion above ends the Try, so
                            ' estado3 is only ever set to 'True' after a successful Open.
                            serialport3.Open()

                            dbs.Execute("update puerto set estado3 = 'True', mensaje3 = 'Conectado', conectar3 = 'False'")
                        End If
                    End If
                End If

            End If

            If Not (rs Is Nothing) Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If

        Catch ex As Exception
            If Not (rs Is Nothing) Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            Err.Clear()
            dbs.Execute("update puerto set estado3 = 'False', mensaje3 = '" & valida_textbox(ex.Message) & "', conectar3='False'")
            errors_log(ex.Message, "Servicio Receiber - receiber_Serial - conf_puerto3")
        End Try
    End Sub

    Friend Sub conf_puerto4()
        Dim rs As ADODB.Recordset
        Try

            If serialport4.IsOpen Then
                serialport4.Close()
                serialport4 = New SerialPort
            End If

            rs = New ADODB.Recordset
            rs.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.EOF = False Then
                If IsDBNull(rs.Fields("puerto4").Value) = False Then
                    If rs.Fields("puerto4").Value.ToString <> "" Then
                        If IsDBNull(rs.Fields("modem_pto4").Value) = False AndAlso rs.Fields("modem_pto4").Value.ToString = "True" Then
                            Dim var_modem As New receiver_modem
                            var_modem.conf_puerto1(rs.Fields("puerto4").Value.ToString, 4)
                        Else
                            ' A new object is created on the direct path even when the field was
                            ' just replaced by the close step above, so the handler always starts
                            ' on an instance that has none.
                            serialport4 = New SerialPort
                            AddHandler serialport4.DataReceived, AddressOf SerialPort4_DataReceived
                            serialport4.PortName = rs.Fields("puerto4").Value.ToString
                            serialport4.BaudRate = rs.Fields("velocidad4").Value.ToString
                            serialport4.Parity = tip_par(rs.Fields("pariedad4").Value.ToString)
                            serialport4.DataBits = rs.Fields("num_bits4").Value.ToString
                            serialport4.StopBits = rs.Fields("bits4").Value.ToString
                            serialport4.ReceivedBytesThreshold = "1"
                            serialport4.Open()

                            dbs.Execute("update puerto set estado4 = 'True', mensaje4 = 'Conectado', conectar4 = 'False'")
                        End If
                    End If
                End If

            End If

            If Not (rs Is Nothing) Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If

        Catch ex As Exception
            If Not (rs Is Nothing) Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            Err.Clear()
            dbs.Execute("update puerto set estado4 = 'False', mensaje4 = '" & valida_textbox(ex.Message) & "', conectar4 = 'False'")
            errors_log(ex.Message, "Servicio Receiber - receiber_Serial - conf_puerto4")
        End Try
    End Sub

    Friend Sub conf_puerto5()
        Dim rs As ADODB.Recordset
        Try

            If serialport5.IsOpen Then
                serialport5.Close()
                serialport5 = New SerialPort
            End If

            rs = New ADODB.Recordset
            rs.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.EOF = False Then
                If IsDBNull(rs.Fields("puerto5").Value) = False Then
                    If rs.Fields("puerto5").Value.ToString <> "" Then
                        If IsDBNull(rs.Fields("modem_pto5").Value) = False AndAlso rs.Fields("modem_pto5").Value.ToString = "True" Then
                            Dim var_modem As New receiver_modem
                            ' On the modem path no status update is written here, so estado5 and
                            ' mensaje5 keep whatever receiver_modem or an earlier run left in
                            ' them.
                            var_modem.conf_puerto1(rs.Fields("puerto5").Value.ToString, 5)
                        Else
                            serialport5 = New SerialPort
                            AddHandler serialport5.DataReceived, AddressOf SerialPort5_DataReceived
                            serialport5.PortName = rs.Fields("puerto5").Value.ToString
                            serialport5.BaudRate = rs.Fields("velocidad5").Value.ToString
                            serialport5.Parity = tip_par(rs.Fields("pariedad5").Value.ToString)
                            serialport5.DataBits = rs.Fields("num_bits5").Value.ToString
                            serialport5.StopBits = rs.Fields("bits5").Value.ToString
                            serialport5.ReceivedBytesThreshold = "1"
                            ' With ReceivedBytesThreshold set to one before Open, data arriving
                            ' straight after opening already raises SerialPort5_DataReceived.
                            serialport5.Open()

                            dbs.Execute("update puerto set estado5 = 'True', mensaje5 = 'Conectado', conectar5 = 'False'")
                        End If
                    End If
                End If
            End If

            If Not (rs Is Nothing) Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If

        Catch ex As Exception
            If Not (rs Is Nothing) Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            Err.Clear()
            dbs.Execute("update puerto set estado5 = 'False', mensaje5 = '" & valida_textbox(ex.Message) & "', conectar5= 'False'")
            errors_log(ex.Message, "Servicio Receiber - receiber_Serial - conf_puerto5")
        End Try
    End Sub

    Friend Sub conf_puerto6()
        Dim rs As ADODB.Recordset
        Try

            If serialport6.IsOpen Then
                serialport6.Close()
                serialport6 = New SerialPort
            End If

            rs = New ADODB.Recordset
            rs.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.EOF = False Then
                If IsDBNull(rs.Fields("puerto6").Value) = False Then
                    If rs.Fields("puerto6").Value.ToString <> "" Then
                        If IsDBNull(rs.Fields("modem_pto6").Value) = False AndAlso rs.Fields("modem_pto6").Value.ToString = "True" Then
                            Dim var_modem As New receiver_modem
                            var_modem.conf_puerto1(rs.Fields("puerto6").Value.ToString, 6)
                        Else
                            serialport6 = New SerialPort
                            AddHandler serialport6.DataReceived, AddressOf SerialPort6_DataReceived
                            serialport6.PortName = rs.Fields("puerto6").Value.ToString
                            serialport6.BaudRate = rs.Fields("velocidad6").Value.ToString
                            serialport6.Parity = tip_par(rs.Fields("pariedad6").Value.ToString)
                            serialport6.DataBits = rs.Fields("num_bits6").Value.ToString
                            serialport6.StopBits = rs.Fields("bits6").Value.ToString
                            serialport6.ReceivedBytesThreshold = "1"
                            ' A successful Open is followed by the connected status; any exception
                            ' before this point leaves estado6 to be set to 'False' by the Catch.
                            serialport6.Open()

                            dbs.Execute("update puerto set estado6 = 'True', mensaje6 = 'Conectado', conectar6 = 'False'")
                        End If
                    End If
                End If
            End If

            If Not (rs Is Nothing) Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
        Catch ex As Exception
            If Not (rs Is Nothing) Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            Err.Clear()
            dbs.Execute("update puerto set estado6 = 'False', mensaje6 = '" & valida_textbox(ex.Message) & "', conectar6 = 'False'")
            errors_log(ex.Message, "Servicio Receiber - receiber_Serial - conf_puerto6")
        End Try
    End Sub

End Module

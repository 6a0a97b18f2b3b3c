' Configures serial receiver ports 7 and 8 from the first row of the puerto table. Each port is
' either handed to a receiver_modem or opened as a SerialPort whose DataReceived handler takes
' over reading. Success or the exception text is written back into puerto's estadoN, mensajeN and
' conectarN columns. conf_puertos runs the setup for ports 1 to 8 in order, using the shared dbs
' connection and the module-level serialport7 and serialport8 fields. heart_b tests a received
' string for a fixed arrangement of asterisks and zeros.
Imports System.IO.Ports
Partial Module receiber_serial
    Friend Sub conf_puerto7()
        Dim rs As ADODB.Recordset
        Try
            ' Only an open port is closed and dropped before reconfiguring, so a second call
            ' replaces a live port 7 with one built from the current settings.
            If serialport7 IsNot Nothing AndAlso serialport7.IsOpen Then
                serialport7.Close()
                serialport7 = Nothing
            End If
            rs = New ADODB.Recordset
            rs.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            ' Only the first row is read; an empty table or a null or blank puerto7 leaves port 7
            ' unconfigured and writes no status.
            If rs.EOF <> True Then
                If IsDBNull(rs.Fields("puerto7").Value) <> True Then
                    If rs.Fields("puerto7").Value.ToString <> "" Then
                        ' The flag is compared as the text "True"; any other value, null included,
                        ' takes the plain serial branch.
                        If IsDBNull(rs.Fields("modem_pto7").Value) <> True AndAlso rs.Fields("modem_pto7").Value.ToString = "True" Then
                            Dim receiber As New receiver_modem
                            ' Modem handling is passed the port name and the number 7, and this
                            ' branch writes no status row itself.
                            receiber.conf_puerto1(rs.Fields("puerto7").Value.ToString, 7)
                        Else
                            serialport7 = New SerialPort
                            AddHandler serialport7.DataReceived, AddressOf SerialPort7_DataReceived
                            serialport7.PortName = rs.Fields("puerto7").Value.ToString
                            ' Column values are assigned as text and converted implicitly; an
                            ' empty or non-numeric value throws, and the Catch stores the message
                            ' in mensaje7.
                            serialport7.BaudRate = rs.Fields("velocidad7").Value.ToString
                            serialport7.Parity = tip_par(rs.Fields("pariedad7").Value.ToString)
                            serialport7.DataBits = rs.Fields("num_bits7").Value.ToString
                            serialport7.StopBits = rs.Fields("bits7").Value.ToString
                            ' With a threshold of one, DataReceived is raised as soon as any byte
                            ' is buffered.
                            serialport7.ReceivedBytesThreshold = "1"
                            serialport7.Open()
                            ' Status is written only after Open succeeds, and conectar7 is reset
                            ' to 'False' on both success and failure.
                            dbs.Execute("update puerto set estado7 = 'True', mensaje7 = 'Conectado', conectar7 = 'False'")
                        End If
                    End If
                End If
            End If
            If rs IsNot Nothing Then
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If
        Catch ex As Exception
            If rs IsNot Nothing Then
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If
            Err.Clear()
            ' The exception text goes through valida_textbox before it is embedded in the SQL
            ' string literal.
            dbs.Execute("update puerto set estado7 = 'False', mensaje7 = '" & valida_textbox(ex.Message) & "', conectar7 = 'False'")
            errors_log(ex.Message, "Servicio Receiber - receiber_Serial - conf_puerto7")
        End Try
    End Sub
    Friend Sub conf_puertos()
        Dim rs As ADODB.Recordset
        Try
            rs = New ADODB.Recordset
            ' This recordset only checks that puerto has a row; each conf_puertoN opens its own.
            rs.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.EOF <> True Then
                rs.MoveFirst()
                ' Ports are set up in order 1 to 8; conf_puerto7 and conf_puerto8 catch their own
                ' exceptions, so a failure there reaches neither this Catch nor the ports after
                ' them.
                conf_puerto1()
                conf_puerto2()
                conf_puerto3()
                conf_puerto4()
                conf_puerto5()
                conf_puerto6()
                conf_puerto7()
                conf_puerto8()
            End If
            If rs IsNot Nothing Then
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If
        Catch ex As Exception
            If rs IsNot Nothing Then
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If
            errors_log(ex.Message, "Servicio Receiber - receiber_Serial - conf_puertos")
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Same steps as conf_puerto7, using port 8's columns and passing 8 to the modem receiver.
    ''' </summary>
    Friend Sub conf_puerto8()
        Dim rs As ADODB.Recordset
        Try
            If serialport8 IsNot Nothing AndAlso serialport8.IsOpen Then
                serialport8.Close()
                serialport8 = Nothing
            End If
            rs = New ADODB.Recordset
            rs.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.EOF <> True Then
                If IsDBNull(rs.Fields("puerto8").Value) <> True Then
                    If rs.Fields("puerto8").Value.ToString <> "" Then
                        If IsDBNull(rs.Fields("modem_pto8").Value) <> True AndAlso rs.Fields("modem_pto8").Value.ToString = "True" Then
                            Dim receiber As New receiver_modem
                            receiber.conf_puerto1(rs.Fields("puerto8").Value.ToString, 8)
                        Else
                            serialport8 = New SerialPort
                            AddHandler serialport8.DataReceived, AddressOf SerialPort8_DataReceived
                            serialport8.PortName = rs.Fields("puerto8").Value.ToString
                            serialport8.BaudRate = rs.Fields("velocidad8").Value.ToString
                            serialport8.Parity = tip_par(rs.Fields("pariedad8").Value.ToString)
                            serialport8.DataBits = rs.Fields("num_bits8").Value.ToString
                            serialport8.StopBits = rs.Fields("bits8").Value.ToString
                            serialport8.ReceivedBytesThreshold = "1"
                            serialport8.Open()
                            dbs.Execute("update puerto set estado8 = 'True', mensaje8 = 'Conectado', conectar8 = 'False'")
                        End If
                    End If
                End If
            End If
            If rs IsNot Nothing Then
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If
        Catch ex As Exception
            If rs IsNot Nothing Then
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If
            Err.Clear()
            dbs.Execute("update puerto set estado8 = 'False', mensaje8 = '" & valida_textbox(ex.Message) & "', conectar8='False'")
            errors_log(ex.Message, "Servicio Receiber - receiber_Serial - conf_puerto8")
        End Try
    End Sub
    Private Sub basedat_serial()
    End Sub
    ''' <summary>
    ''' Returns True when an asterisk lies exactly ten characters after the first asterisk and is
    ''' followed by "0000".
    ''' </summary>
    Private Function heart_b(ByVal code1 As String) As Boolean
        Dim pos_heart As Integer = 0
        ' With no asterisk, execution reaches the end without a Return and yields False, the
        ' Boolean default.
        If InStr(code1, "*") <> 0 Then
            pos_heart = InStr(code1, "*")
            ' mx is the position exactly ten characters after the first asterisk.
            Dim mx As Integer = pos_heart + 10
            Do While True
                ' For example, in "*123456789*0000" the asterisks are at 1 and 11, so mx is 11.
                ' Mid from 12 then gives "0000", and the function returns True.
                If Mid(code1, pos_heart + 1, 4) = "0000" And pos_heart = mx Then
                    Return True
                End If
                pos_heart = pos_heart + 1
                ' Searching resumes one past the current asterisk; once no asterisk remains, the
                ' loop exits and False is returned.
                If InStr(pos_heart, code1, "*") <> 0 Then pos_heart = InStr(pos_heart, code1, "*") Else Exit Do

            Loop
            Return False
        End If
    End Function
End Module

Imports System.IO.Ports
Imports System.Threading

''' <summary>
''' Voice-modem receiver of a serial port set to modem mode (puerto.modem_ptoN = 'True'), started by
''' receiber_serial.conf_puertoN with the port's name and number. Its logic follows the modem code
''' in 012's Frm_pruebas (conf_puerto1, modem_serial1_DataReceived, answer,
''' handshake_dtmf, colgar, extraedigito; error tag "receiber_modem_Serial"): the modem answers the panel's call
''' (DLE R), every DLE-shielded DTMF digit is collected, and each 16 digits with "18" at positions 4-5 (Contact ID)
''' become a frame of canal S-MODEM; DLE b, d or e (busy, dial tone, end) hang up.
''' </summary>
Public Class receiver_modem
    Private Shared modems As New Collections.Concurrent.ConcurrentDictionary(Of Integer, SerialPort)
    Private modem_serial As SerialPort
    Private indice As Integer
    Private xtra_dig As String = ""
    Private senial As Boolean = False
    Private dle As Boolean = False

    Public Sub conf_puerto1(ByVal puerto As String, ByVal indice As Integer)
        Me.indice = indice
        Try
            Dim anterior As SerialPort = Nothing
            If modems.TryRemove(indice, anterior) AndAlso anterior.IsOpen Then anterior.Close()
            modem_serial = New SerialPort
            modem_serial.PortName = puerto
            ' 115200 baud, 8 data bits, no parity, one stop bit, RTS/CTS flow control.
            modem_serial.BaudRate = 115200
            modem_serial.DataBits = 8
            modem_serial.StopBits = StopBits.One
            modem_serial.Parity = Parity.None
            modem_serial.Handshake = Handshake.RequestToSend
            AddHandler modem_serial.DataReceived, AddressOf modem_serial_DataReceived
            modem_serial.Open()
            modems(indice) = modem_serial
            ' Echo on, then voice mode, which the answer and tone commands rely on.
            modem_serial.Write("at" & vbCrLf)
            modem_serial.Write("ate1" & vbCrLf)
            modem_serial.Write("at+fclass=8" & vbCrLf)
            dbs.Execute("update puerto set estado" & indice & " = 'True', mensaje" & indice & " = 'Conectado', conectar" & indice & " = 'False'")
        Catch ex As Exception
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = dbs
            cmd.CommandText = "update puerto set estado" & indice & " = 'False', mensaje" & indice & " = ?, conectar" & indice & " = 'False'"
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(ex.Message)), ex.Message))
            cmd.Execute()
            errors_log(ex.Message, "Servicio Receiber - receiber_modem_Serial - conf_puerto")
        End Try
    End Sub

    Private Sub modem_serial_DataReceived(sender As Object, e As SerialDataReceivedEventArgs)
        Try
            Do While modem_serial.BytesToRead > 0
                Dim caracter As String = Chr(modem_serial.ReadChar)
                If Not dle Then
                    dle = (caracter = Chr(16))
                    Continue Do
                End If
                dle = False
                If caracter = "R" Then
                    ' Ring: take the line in voice mode and send the acknowledgement tones.
                    modem_serial.Write("at+vls=1" & vbCrLf)
                    modem_serial.Write("at+vtd=1" & vbCrLf)
                    Thread.Sleep(1000)
                    For i As Integer = 1 To 2
                        modem_serial.Write("at+vts=[1400,0,10]" & vbCrLf)
                        modem_serial.Write("at+vts=[0,0,10]" & vbCrLf)
                        modem_serial.Write("at+vts=[2300,0,10]" & vbCrLf)
                        If i = 1 Then Thread.Sleep(250)
                    Next
                    senial = False
                ElseIf caracter = "b" OrElse caracter = "d" OrElse caracter = "e" Then
                    colgar()
                ElseIf "0123456789ABCDEFabcdef#*".Contains(caracter) Then
                    If senial = False Then xtra_dig = ""
                    senial = True
                    xtra_dig &= caracter.ToUpper
                    If xtra_dig.Length = 16 Then
                        If xtra_dig.Substring(4, 2) = "18" Then guarda_trama(xtra_dig)
                        xtra_dig = ""
                    End If
                End If
            Loop
        Catch ex As Exception
            errors_log(ex.Message, "Servicio Receiber - receiber_modem_Serial - DataReceived " & indice)
        End Try
    End Sub

    ''' <summary>
    ''' Digits 1234 18 1 602 00 130 5 give "50000001234E60200130" followed by Chr(20): qualifier 1 is E, 3 is R.
    ''' </summary>
    Private Sub guarda_trama(ByVal digitos As String)
        Dim ev As String = digitos.Substring(6, 1)
        If ev = "1" Then ev = "E"
        If ev = "3" Then ev = "R"
        Dim trama As String = "5000000" & digitos.Substring(0, 4) & ev & digitos.Substring(7, 3) & "00" & digitos.Substring(12, 3) & Chr(20)
        ejecuta_con_trama("insert into receiber_serial (trama,tipo,canal,replica) values (?,'1','S-MODEM',?)", trama, If(replica, "True", "False"))
    End Sub

    Private Sub colgar()
        modem_serial.Write("at+vts=[1400,0,90]" & vbCrLf)
        Thread.Sleep(1000)
        modem_serial.Write("at+vls=0" & vbCrLf)
        modem_serial.Write("ath" & vbCrLf)
        modem_serial.Write("at+fclass=8" & vbCrLf)
        senial = False
    End Sub

End Class

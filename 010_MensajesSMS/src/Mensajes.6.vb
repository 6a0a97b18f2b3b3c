Imports System.Configuration.Install
Imports System.IO.Ports
Partial Public Class mensajes
    Inherits System.ServiceProcess.ServiceBase


    ''' <summary>
    ''' Handles data on the third modem's port. Each call counts the event and writes a heartbeat
    ''' row every so often. It then reads whatever text has arrived and looks for one +CME or +CMS
    ''' error reply. A matched code is logged with the label "Módem 3", and a few codes also act on
    ''' the modem. SerialPort raises this event on a secondary thread, not on the thread that opened
    ''' the port.
    ''' </summary>
    Private Sub SerialPort3_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs)



        ' Every step sits inside this Try, including the heartbeat insert, the port read, the
        ' history writes and the modem calls. An exception from any of them ends this call with
        ' nothing raised to the caller. Steps already done stay done, such as the counter
        ' increment or a history row written before a failing modem call. The next event starts
        ' again from the top.
        Try

            ' The counter goes up for every event, not for every reply or error. A single event
            ' can carry several replies, only part of one, or text that holds no error at all, and
            ' each still counts once.
            contador3 = contador3 + 1

            ' Increment first, then test with > 100. Starting from 0, events 1 to 100 write
            ' nothing and the 101st writes the row and sets the counter back to 0. So there is one
            ' heartbeat row per 101 events.
            If contador3 > 100 Then
                ' The row always holds the same constant, so what matters is that a row is added
                ' each time the counter passes the limit. This insert runs before the port is
                ' read. If it throws, the Catch skips ReadExisting, and the bytes stay in the
                ' port's buffer until a later call reads them along with newer data. The counter
                ' is also left above 100, so the insert is tried again on every following event
                ' until one succeeds.
                dbs.Execute("insert into sms_msj_3(cuenta)values('@')")
                ' The counter goes back to 0 only after the insert has returned. A failed insert
                ' therefore never resets it.
                contador3 = 0
            End If

            ' ReadExisting does not wait. It returns everything buffered at this moment, decoded
            ' with the port's Encoding. The result can be empty, hold several modem replies, or
            ' hold only part of one. An empty read matches neither check below, so nothing is
            ' logged.
            Dim buff As String = serialport3.ReadExisting()
            ' Trim removes whitespace, including the carriage return and line feed pairs that
            ' surround modem replies, from both ends of the whole chunk. Whitespace between
            ' replies inside the chunk is kept. The colon position below is measured on this
            ' trimmed text.
            buff = buff.Trim
            buff = buff.ToString
            ' Holds the 1-based position of the colon that ends the error prefix, as found by
            ' InStr. Each error check below sets it from its own prefix.
            Dim busy As Integer

            ' InStr returns a 1-based position, or 0 when the text is absent, so > 0 means the
            ' prefix appears anywhere in the chunk. The search text includes the colon, so a reply
            ' without the colon right after "ERROR" does not match.
            If InStr(buff, "+CME ERROR:") > 0 Then
                ' This is the colon of the "+CME ERROR" prefix, wherever the reply sits in the
                ' chunk. For example, "+CME ERROR:" is eleven characters, so in "+CME ERROR: 21"
                ' the colon is at 11.
                busy = InStr(buff, "+CME ERROR:") + Len("+CME ERROR")
                ' Takes at most four characters after the colon and turns them into a number.
                ' Continuing the example, Mid$ from position 12 gives " 21", and Val gives 21.
                ' With one space after the colon, at most three digits are read, as in " 772". Val
                ' skips blanks and stops at the first character that cannot be part of a number.
                ' Text after the colon with no leading number therefore gives 0. The Double that
                ' Val returns is converted to Integer on assignment.
                Dim cde As Integer = Val(Mid$(buff, busy + 1, 4))
                ' Codes are matched one by one down this chain. A code that is not listed writes
                ' no row and takes no action. Code 0, which also covers unreadable text after the
                ' colon, logs and resets the modem. Every branch passes the local moment
                ' as the date yyyy-MM-dd and the time HH:mm:ss. Only codes 0, 1 and 21 act on
                ' the modem; every other code only writes a history row.
                If cde = 0 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Phone failure")
                    ' The history row is written before reset_modem(3). If the reset throws, the
                    ' Catch swallows it and the row is still in the database. Keep this order if
                    ' the reset call moves.
                    reset_modem(3)
                ElseIf cde = 1 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - No connection to phone")
                    ' Code 1 is handled like code 0: the row is logged first, then reset_modem(3)
                    ' is called for this modem.
                    reset_modem(3)
                ElseIf cde = 2 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error -Modem -  Phone adapter link reserved") = True Then
                    End If
                ElseIf cde = 3 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error -Modem -  Operation not allowed") = True Then
                    End If
                ElseIf cde = 4 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem -  Operation not supported") = True Then
                    End If
                ElseIf cde = 5 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - PH_SIM PIN required") = True Then
                    End If
                ElseIf cde = 6 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - PH_FSIM PIN required") = True Then
                    End If
                ElseIf cde = 7 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - PH_FSIM PUK required") = True Then
                    End If
                ElseIf cde = 10 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - SIM not inserted ") = True Then
                    End If
                ElseIf cde = 11 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - SIM PIN required") = True Then
                    End If
                ElseIf cde = 12 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - SIM PUK required ") = True Then
                    End If
                ElseIf cde = 13 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - SIM failure") = True Then
                    End If
                ElseIf cde = 14 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - SIM busy") = True Then
                    End If
                ElseIf cde = 15 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - SIM wrong") = True Then
                    End If
                ElseIf cde = 16 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Incorrect password") = True Then
                    End If
                ElseIf cde = 17 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - SIM PIN2 required ") = True Then
                    End If
                ElseIf cde = 18 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - SIM PUK2 required") = True Then
                    End If
                ElseIf cde = 20 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Memory full") = True Then
                    End If
                ElseIf cde = 21 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Invalid index")
                    ' Code 21 is the only code that calls reinicia_modem instead of reset_modem.
                    ' As with codes 0 and 1, it logs first so the row survives a failing restart.
                    ' This handler never calls both modem methods for the same code.
                    reinicia_modem(3)
                ElseIf cde = 22 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Not found") = True Then
                    End If
                ElseIf cde = 23 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Memory failure") = True Then
                    End If
                ElseIf cde = 24 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Text string too long") = True Then
                    End If
                ElseIf cde = 25 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Invalid characters in text string") = True Then
                    End If
                ElseIf cde = 26 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Dial string too long") = True Then
                    End If
                ElseIf cde = 27 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Invalid characters in dial string") = True Then
                    End If
                ElseIf cde = 30 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - No network service") = True Then
                    End If
                ElseIf cde = 31 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Network timeout") = True Then
                    End If
                ElseIf cde = 32 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Network personalization PIN required") = True Then
                    End If
                ElseIf cde = 40 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE

                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Phone adapter link reserved") = True Then
                    End If
                ElseIf cde = 41 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Network personalization PUK required") = True Then
                    End If
                ElseIf cde = 42 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Network subset personalization PIN required") = True Then
                    End If
                ElseIf cde = 43 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Network subset personalization PUK required") = True Then
                    End If
                ElseIf cde = 44 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Service provider personalization PIN required") = True Then
                    End If
                ElseIf cde = 45 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Service provider personalization PUK required") = True Then
                    End If
                ElseIf cde = 46 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Corporate personalization PIN required") = True Then
                    End If
                ElseIf cde = 47 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE

                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Corporate personalization PUK require") = True Then

                    End If
                ElseIf cde = 48 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE

                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - PH-SIM PUK required") = True Then
                    End If
                ElseIf cde = 100 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Unknown error") = True Then
                    End If
                ElseIf cde = 103 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Illegal MS") = True Then
                    End If
                ElseIf cde = 106 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Illegal ME") = True Then
                    End If
                ElseIf cde = 107 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - GPRS services not allowed") = True Then
                    End If
                ElseIf cde = 111 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - PLMN not allowed") = True Then
                    End If
                ElseIf cde = 112 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Location area not allowed") = True Then
                    End If
                ElseIf cde = 113 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Roaming not allowed in this location area") = True Then
                    End If
                ElseIf cde = 126 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Operation temporary not allowed") = True Then
                    End If
                ElseIf cde = 132 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Service operation not supported") = True Then
                    End If
                ElseIf cde = 133 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Requested service option not subscribed") = True Then
                    End If
                ElseIf cde = 134 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Service option temporary out of order") = True Then
                    End If
                ElseIf cde = 148 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Unspecified GPRS error") = True Then
                    End If
                ElseIf cde = 149 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - PDP authentication failur") = True Then
                    End If
                ElseIf cde = 150 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Invalid mobile class") = True Then
                    End If
                ElseIf cde = 256 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Operation temporarily not allowed") = True Then
                    End If
                ElseIf cde = 257 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Call barred") = True Then
                    End If
                ElseIf cde = 258 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Phone is busy") = True Then
                    End If
                ElseIf cde = 259 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - User abort") = True Then
                    End If
                ElseIf cde = 260 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Invalid dial string") = True Then
                    End If
                ElseIf cde = 261 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - SS not executed") = True Then
                    End If
                ElseIf cde = 262 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - SIM Blocked") = True Then
                    End If
                ElseIf cde = 263 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - Invalid block ") = True Then
                    End If
                ElseIf cde = 772 Then
                    'SE DETECTO UN ERROR EN EL MODELM DE ENVIO , SE REGISTRA EN LA BASE
                    carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Modem - SIM powered down")

                End If
            End If


            ' This check is a separate If, not an ElseIf of the +CME block. It runs even when that
            ' block has already matched, so a chunk holding both prefixes goes through both lists.
            ' Rows from this list use the "Red Celular" label, while the +CME list uses "Modem",
            ' which keeps the two sources apart in the history.
            If InStr(buff, "+CMS ERROR:") > 0 Then
                ' Same rule as the +CME check: this is the colon of the "+CMS ERROR" prefix.
                ' The value is recomputed here because the +CME block may not have run.
                busy = InStr(buff, "+CMS ERROR:") + Len("+CMS ERROR")

                ' Parsed exactly like the +CME code: up to four characters after the colon, read
                ' with Val. Int32 is the same type as Integer. For example, in "+CMS ERROR: 500"
                ' the text after the colon is " 500", which gives 500.
                Dim cds As Int32 = Val(Mid$(buff, busy + 1, 4))
                ' This list has no branch for 0. Text with no leading number after the colon
                ' therefore writes nothing here, while the same text in a +CME reply logs and
                ' resets the modem. No code in this list calls reset_modem or reinicia_modem; each
                ' one only writes a history row. A code that is not listed is not recorded.
                If cds = 1 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Unassigned number") = True Then
                    End If
                ElseIf cds = 8 Then

                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Operator determined barring") = True Then
                    End If
                ElseIf cds = 10 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Call bared") = True Then
                    End If
                ElseIf cds = 21 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Short message transfer rejected") = True Then
                    End If
                ElseIf cds = 27 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Destination out of service") = True Then
                    End If
                ElseIf cds = 28 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Unindentified subscriber ") = True Then
                    End If
                ElseIf cds = 29 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Facility rejected ") = True Then
                    End If
                ElseIf cds = 30 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Unknown subscriber") = True Then
                    End If
                ElseIf cds = 38 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Network out of order") = True Then
                    End If
                ElseIf cds = 41 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Temporary failure") = True Then
                    End If
                ElseIf cds = 42 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Congestion ") = True Then
                    End If
                ElseIf cds = 47 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Recources unavailable") = True Then
                    End If
                ElseIf cds = 50 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Requested facility not subscribed") = True Then
                    End If
                ElseIf cds = 69 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Requested facility not implemented") = True Then
                    End If
                ElseIf cds = 81 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Invalid short message transfer reference value") = True Then
                    End If
                ElseIf cds = 95 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Invalid message unspecified") = True Then
                    End If
                ElseIf cds = 96 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Invalid mandatory information") = True Then
                    End If
                ElseIf cds = 97 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Message type non existent or not implemented") = True Then
                    End If
                ElseIf cds = 98 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Message not compatible with short message protocol") = True Then
                    End If
                ElseIf cds = 99 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Information element non-existent or not implemente") = True Then
                    End If
                ElseIf cds = 111 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Protocol error, unspecified") = True Then
                    End If
                ElseIf cds = 127 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Internetworking , unspecified") = True Then
                    End If
                ElseIf cds = 128 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Telematic internetworking not supported") = True Then
                    End If
                ElseIf cds = 129 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Short message type 0 not supported") = True Then
                    End If
                ElseIf cds = 130 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Cannot replace short message") = True Then
                    End If
                ElseIf cds = 143 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Unspecified TP-PID error") = True Then
                    End If
                ElseIf cds = 144 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Data code scheme not supported") = True Then
                    End If
                ElseIf cds = 145 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Message class not supported") = True Then
                    End If
                ElseIf cds = 159 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Unspecified TP-DCS error") = True Then
                    End If
                ElseIf cds = 160 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Command cannot be actioned") = True Then
                    End If
                ElseIf cds = 161 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Command unsupported") = True Then
                    End If
                ElseIf cds = 175 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Unspecified TP-Command error") = True Then
                    End If
                ElseIf cds = 176 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - TPDU not supported") = True Then
                    End If
                ElseIf cds = 192 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - SC busy") = True Then
                    End If
                ElseIf cds = 193 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - No SC subscription") = True Then
                    End If
                ElseIf cds = 194 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - SC System failure") = True Then
                    End If
                ElseIf cds = 195 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Invalid SME address") = True Then
                    End If
                ElseIf cds = 196 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Destination SME barred") = True Then
                    End If
                ElseIf cds = 197 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - SM Rejected-Duplicate SM") = True Then
                    End If
                ElseIf cds = 198 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - TP-VPF not supported") = True Then
                    End If
                ElseIf cds = 199 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - TP-VP not supported") = True Then
                    End If
                ElseIf cds = 208 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - D0 SIM SMS Storage full") = True Then
                    End If
                ElseIf cds = 209 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - No SMS Storage capability in SIM") = True Then
                    End If
                ElseIf cds = 210 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Error in MS") = True Then
                    End If
                ElseIf cds = 211 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Memory capacity exceeded") = True Then
                    End If
                ElseIf cds = 212 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Sim application toolkit busy") = True Then
                    End If
                ElseIf cds = 213 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - SIM data download error") = True Then
                    End If
                ElseIf cds = 255 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Unspecified error cause") = True Then
                    End If
                ElseIf cds = 300 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - ME Failure") = True Then
                    End If
                ElseIf cds = 301 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - SMS service of ME reserved") = True Then
                    End If
                ElseIf cds = 302 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Operation not allowed") = True Then
                    End If
                ElseIf cds = 303 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Operation not supported ") = True Then
                    End If
                ElseIf cds = 304 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Invalid PDU mode parameter") = True Then
                    End If
                ElseIf cds = 305 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Invalid Text mode parameter") = True Then
                    End If
                ElseIf cds = 310 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - SIM not inserted") = True Then
                    End If
                ElseIf cds = 311 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - SIM PIN required") = True Then
                    End If
                ElseIf cds = 312 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - PH-SIM PIN required") = True Then
                    End If
                ElseIf cds = 313 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - SIM failure") = True Then
                    End If
                ElseIf cds = 314 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - SIM busy") = True Then
                    End If
                ElseIf cds = 315 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - SIM wrong") = True Then
                    End If
                ElseIf cds = 316 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - SIM PUK required") = True Then
                    End If
                ElseIf cds = 317 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - SIM PIN2 required") = True Then
                    End If
                ElseIf cds = 318 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - SIM PUK2 required") = True Then
                    End If
                ElseIf cds = 320 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Memory failure") = True Then
                    End If
                ElseIf cds = 321 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Invalid memory index") = True Then
                    End If
                ElseIf cds = 322 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Memory full") = True Then
                    End If
                ElseIf cds = 330 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - No network service") = True Then
                    End If
                ElseIf cds = 331 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - No network service") = True Then
                    End If
                ElseIf cds = 332 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Network timeout") = True Then
                    End If
                ElseIf cds = 340 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - No +CNMA expected") = True Then
                    End If
                ElseIf cds = 500 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Unknown error") = True Then
                    End If

                ElseIf cds = 512 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - User abort") = True Then
                    End If
                ElseIf cds = 513 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Unable to store") = True Then
                    End If
                ElseIf cds = 514 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Invalid Status") = True Then
                    End If
                ElseIf cds = 515 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Device busy or Invalid Character in string") = True Then
                    End If

                ElseIf cds = 516 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Invalid length") = True Then
                    End If
                ElseIf cds = 517 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Invalid character in PDU") = True Then
                    End If
                ElseIf cds = 518 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Invalid parameter") = True Then
                    End If
                ElseIf cds = 519 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Invalid length or character") = True Then
                    End If

                ElseIf cds = 520 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Invalid character in text") = True Then
                    End If
                ElseIf cds = 521 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Timer expired") = True Then
                    End If
                ElseIf cds = 522 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Operation temporary not allowed") = True Then
                    End If
                ElseIf cds = 532 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - SIM not ready") = True Then
                    End If
                ElseIf cds = 534 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Cell Broadcast error unknown") = True Then
                    End If
                ElseIf cds = 535 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    If carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Protocol stack busy") = True Then
                    End If
                ElseIf cds = 538 Then
                    'SE DETECTO UN ERROR EN EL PROCESO DE ENVIO, SE REGISTRA EN LA BASE
                    carga_hst_db("Módem 3",
                                 Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"),
                                 Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"),
                                 "Error - Red Celular - Invalid parameter")
                End If

            End If
        Catch ex As Exception
        End Try


    End Sub
End Class

' Watches the replies coming back from the second GSM modem and turns AT error reports into
' history rows. Each DataReceived event first adds to the shared contador2 counter, and every 101
' events it writes a row to sms_msj_2 through dbs. It then reads whatever text is buffered on
' serialport2 and checks it first for a "+CME ERROR:" prefix and then for a "+CMS ERROR:" prefix,
' reading the number that follows each one. That number picks a single branch, which calls
' carga_hst_db with the name "Módem 2", the local date, the local time and a fixed description.
' For a few CME codes, a reset_modem(2) or reinicia_modem(2) call follows the history row.
Imports System.Security.Cryptography
Imports ADODB
Imports System.Threading
Imports System.IO.Ports

Partial Public Class mensajes
    Inherits System.ServiceProcess.ServiceBase


    ''' <summary>
    ''' Handles bytes arriving on the second modem's port. SerialPort raises DataReceived on a
    ''' secondary thread, not the service's main thread. The database writes and modem resets below
    ''' run on that thread.
    ''' </summary>
    Private Sub SerialPort2_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs)

        ' Any exception ends handling of this chunk, whether it comes from the database, the port
        ' or a reset. Nothing is recorded and nothing is rethrown, so the service stays up and
        ' waits for the next event.
        Try

            ' Counts every DataReceived event, whatever it holds. The insert runs before the port
            ' is read, so if it throws, control jumps to the Catch and this event's bytes stay
            ' buffered for the next event. The counter is reset only after Execute returns. After
            ' a failed insert it stays above 100, and the next event tries the insert again.
            contador2 += 1
            ' With the counter at 0 after a reset, the 101st event takes it to 101 and writes the
            ' row. So each row stands for 101 receptions.
            If contador2 > 100 Then
                ' The row holds only a fixed value. The row itself is the record of another 101
                ' receptions.
                dbs.Execute("insert into sms_msj_2(cuenta)values('@')")
                ' contador2 is declared on the class rather than in this method, so its count
                ' carries over from one event to the next. This line is the only place in the
                ' handler that lowers it.
                contador2 = 0
            End If
            ' Holds the one trimmed chunk that both the CME search and the CMS search read. It is
            ' a local, so each event works only on the bytes it read itself and keeps nothing for
            ' later events.
            Dim data_gsm7 As String


            ' ReadExisting returns only what has arrived so far, and a response split across two
            ' events is seen in two pieces. A prefix whose digits come in the next chunk reads as
            ' code 0 here, and the digits alone match nothing later. Trim removes surrounding
            ' whitespace, including line breaks.
            data_gsm7 = serialport2.ReadExisting().Trim().ToString()
            ' Val returns a Double, which is converted to Integer on assignment. The whole numbers
            ' the modem sends pass unchanged.
            Dim msj_pos As Integer, Cod_Error As Integer

            ' InStr returns 0 when the prefix is absent, and also when ReadExisting returned
            ' nothing. So an empty or unrelated chunk skips both error blocks, and the event only
            ' counts toward contador2. If the prefix appears twice in one chunk, InStr finds the
            ' first one, and only that code is read.
            If InStr(data_gsm7, "+CME ERROR:") > 0 Then
                ' msj_pos is the colon that ends the "+CME ERROR" prefix, so an earlier reply with
                ' a colon in the same chunk does not move the read. InStr is 1-based, so msj_pos + 1
                ' is the first character after that colon.
                msj_pos = InStr(data_gsm7, "+CME ERROR:") + Len("+CME ERROR")
                ' Val skips leading spaces, reads digits, and stops at the first other character,
                ' so ": 10" gives 10 and ": 772" gives 772. Mid takes only four characters, which
                ' leaves room for three digits after one space. If the modem reports the error as
                ' words, or the digits have not arrived yet, Val finds no number and returns 0.
                ' That lands in the code 0 branch below, which logs "Phone failure" and resets the
                ' modem.
                Cod_Error = Val(Mid(data_gsm7, msj_pos + 1, 4))
                ' Only codes 0, 1, 13, 15, 22 and 30 call reset_modem, and code 21 calls
                ' reinicia_modem. Every other listed code is only logged. A code with no branch,
                ' here or in the CMS block, writes nothing at all.
                If Cod_Error = 0 Then
                    ' The history row is written before reset_modem is called, so the row exists
                    ' even if the reset throws. The same moment is passed as the date "yyyy-MM-dd"
                    ' and the time "HH:mm:ss". In the date MM is the month; mm is minutes.
                    carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Phone failure")
                    ' The modem number 2 passed here matches the "Módem 2" name in the history
                    ' row.
                    reset_modem(2)
                ElseIf Cod_Error = 1 Then
                    ' Code 1 follows the same order as code 0: the history row first, then the
                    ' reset. Converting Now to UTC and back gives local time again, so the stored
                    ' date and time are in the machine's time zone. Now is read separately for the
                    ' date and for the time.
                    carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - No connection to phone")
                    ' Every CME branch that resets passes the same modem number, 2, which keeps
                    ' the reset tied to the port this handler reads.
                    reset_modem(2)
                ElseIf Cod_Error = 2 Then
                    ' The result of carga_hst_db is tested but the branch is empty. Handling goes
                    ' on the same way whether or not the history row was written.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error -Modem -  Phone adapter link reserved") = True Then

                    End If
                ElseIf Cod_Error = 3 Then
                    ' From code 2 onward, most branches only write the history row. The modem is
                    ' left as it is, and the next event is handled in the usual way.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error -Modem -  Operation not allowed") = True Then

                    End If
                ElseIf Cod_Error = 4 Then
                    ' CMS code 303 writes nearly the same "Operation not supported" wording under
                    ' "Red Celular". In the history, the category in the text is what tells the
                    ' two apart.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem -  Operation not supported") = True Then

                    End If
                ElseIf Cod_Error = 5 Then
                    ' Codes 5, 6 and 7 write "PH_SIM" or "PH_FSIM" with an underscore, while code
                    ' 48 writes "PH-SIM" with a hyphen. A search of the history by text has to
                    ' allow for both spellings.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - PH_SIM PIN required") = True Then

                    End If
                ElseIf Cod_Error = 6 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - PH_FSIM PIN required") = True Then

                    End If
                ElseIf Cod_Error = 7 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - PH_FSIM PUK required") = True Then

                    End If
                ElseIf Cod_Error = 10 Then
                    ' Codes 8 and 9 have no branch, so a CME error with either number writes no
                    ' row. CME code 10 has nothing to do with CMS code 10 further down, which logs
                    ' a barring text.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - SIM not inserted") = True Then

                    End If
                ElseIf Cod_Error = 11 Then
                    ' CMS code 311 writes the same "SIM PIN required" text under "Red Celular".
                    ' Neither branch acts on the modem.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - SIM PIN required") = True Then

                    End If
                ElseIf Cod_Error = 12 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - SIM PUK required") = True Then

                    End If
                ElseIf Cod_Error = 13 Then
                    ' A CME SIM failure resets the modem after its row is written, while CMS code
                    ' 313, which has the same "SIM failure" text, only writes a row.
                    carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - SIM failure")
                    reset_modem(2)
                ElseIf Cod_Error = 14 Then
                    ' A busy SIM (code 14) is logged only. Unlike codes 13 and 15 on either side
                    ' of it, it is not followed by a reset.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - SIM busy") = True Then

                    End If
                ElseIf Cod_Error = 15 Then
                    ' CME code 15 resets after logging. CMS code 315, with the same "SIM wrong"
                    ' text, does not.
                    carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - SIM wrong")
                    reset_modem(2)
                ElseIf Cod_Error = 16 Then
                    ' Codes 16, 17 and 18 concern passwords and PIN2/PUK2 and are only logged. CMS
                    ' codes 316 to 318 log similar texts.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Incorrect password") = True Then

                    End If
                ElseIf Cod_Error = 17 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - SIM PIN2 required") = True Then

                    End If
                ElseIf Cod_Error = 18 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - SIM PUK2 required") = True Then

                    End If
                ElseIf Cod_Error = 20 Then
                    ' Code 19 has no branch and writes nothing. Code 20 writes "Memory full", the
                    ' same text that CMS code 322 writes under "Red Celular".
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Memory full") = True Then

                    End If
                ElseIf Cod_Error = 21 Then
                    ' Code 21 is the only one sent to reinicia_modem rather than reset_modem. Its
                    ' history row is still written first.
                    carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Invalid index")
                    ' This is the only call to reinicia_modem in the handler. CMS code 321, whose
                    ' text is "Invalid memory index", only writes a row.
                    reinicia_modem(2)
                ElseIf Cod_Error = 22 Then
                    ' Code 22 is reset after its row, in the same way as codes 0, 1, 13, 15 and
                    ' 30.
                    carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Not found")
                    reset_modem(2)
                ElseIf Cod_Error = 23 Then
                    ' Codes 23 to 27 cover memory and text or dial-string problems and are only
                    ' logged.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Memory failure") = True Then

                    End If
                ElseIf Cod_Error = 24 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Text string too long") = True Then

                    End If
                ElseIf Cod_Error = 25 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Invalid characters in text string") = True Then

                    End If
                ElseIf Cod_Error = 26 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Dial string too long") = True Then

                    End If
                ElseIf Cod_Error = 27 Then
                    ' Codes 28 and 29 have no branch, so the next code handled after 27 is 30.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Invalid characters in dial string") = True Then

                    End If
                ElseIf Cod_Error = 30 Then
                    ' CME code 30 resets after its row. CMS codes 330 and 331, which write the
                    ' same "No network service" text, only log.
                    carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - No network service")
                    reset_modem(2)
                ElseIf Cod_Error = 31 Then
                    ' A network timeout (31) is only logged, unlike the loss of network service
                    ' (30) just above. CMS code 332 logs the same text.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Network timeout") = True Then

                    End If
                ElseIf Cod_Error = 32 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Network personalization PIN required") = True Then

                    End If
                ElseIf Cod_Error = 40 Then
                    ' Codes 33 to 39 have no branch. Code 40 writes the same "Phone adapter link
                    ' reserved" description as code 2, apart from spacing, so a history row with
                    ' that text can come from either code.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Phone adapter link reserved") = True Then

                    End If

                ElseIf Cod_Error = 41 Then
                    ' Codes 41 to 47 each log a personalization PIN or PUK text, and none of them
                    ' acts on the modem.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Network personalization PUK required") = True Then

                    End If
                ElseIf Cod_Error = 42 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Network subset personalization PIN required") = True Then

                    End If
                ElseIf Cod_Error = 43 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Network subset personalization PUK required") = True Then

                    End If
                ElseIf Cod_Error = 44 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Service provider personalization PIN required") = True Then

                    End If
                ElseIf Cod_Error = 45 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Service provider personalization PUK required") = True Then

                    End If
                ElseIf Cod_Error = 46 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Corporate personalization PIN required") = True Then

                    End If
                ElseIf Cod_Error = 47 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Corporate personalization PUK require") = True Then

                    End If

                ElseIf Cod_Error = 48 Then
                    ' Code 48 writes "PH-SIM PUK required". Codes 49 to 99 have no branch.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - PH-SIM PUK required") = True Then

                    End If
                ElseIf Cod_Error = 100 Then
                    ' Mid reads at most four characters after the colon. A four-digit code sent
                    ' after a space, for example " 1000", is read as " 100" and lands in this
                    ' branch. CMS code 500 writes the same "Unknown error" text under "Red
                    ' Celular".
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Unknown error") = True Then

                    End If
                ElseIf Cod_Error = 103 Then
                    ' Codes 101 and 102 have no branch, and neither do 104 and 105 between this
                    ' branch and the next.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Illegal MS") = True Then

                    End If

                ElseIf Cod_Error = 106 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Illegal ME") = True Then

                    End If
                ElseIf Cod_Error = 107 Then
                    ' Codes 107 to 150 are GPRS and network registration errors. Each is logged
                    ' with no reset.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - GPRS services not allowed") = True Then

                    End If
                ElseIf Cod_Error = 111 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - PLMN not allowed") = True Then

                    End If
                ElseIf Cod_Error = 112 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Location area not allowed") = True Then

                    End If
                ElseIf Cod_Error = 113 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Roaming not allowed in this location area") = True Then

                    End If
                ElseIf Cod_Error = 126 Then
                    ' Code 126 writes "Operation temporary not allowed". CMS code 522 writes the
                    ' same text under "Red Celular", and CME code 256 below writes "temporarily".
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Operation temporary not allowed") = True Then

                    End If
                ElseIf Cod_Error = 132 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Service operation not supported") = True Then

                    End If
                ElseIf Cod_Error = 133 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Requested service option not subscribed") = True Then

                    End If
                ElseIf Cod_Error = 134 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Service option temporary out of order") = True Then

                    End If
                ElseIf Cod_Error = 148 Then
                    ' Codes 135 to 147 have no branch, so the code handled after 134 is 148.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Unspecified GPRS erro") = True Then

                    End If
                ElseIf Cod_Error = 149 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - PDP authentication failur") = True Then

                    End If


                ElseIf Cod_Error = 150 Then
                    ' Codes 151 to 255 have no branch. The next CME code handled is 256.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Invalid mobile class") = True Then

                    End If
                ElseIf Cod_Error = 256 Then
                    ' Codes 126 and 256 write near-identical texts, "temporary" and "temporarily",
                    ' so both codes appear in the history under almost the same wording.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Operation temporarily not allowed") = True Then

                    End If
                ElseIf Cod_Error = 257 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Call barred") = True Then

                    End If
                ElseIf Cod_Error = 258 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Phone is busy") = True Then

                    End If
                ElseIf Cod_Error = 259 Then
                    ' CMS code 512 logs the same "User abort" text under "Red Celular".
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - User abort") = True Then

                    End If
                ElseIf Cod_Error = 260 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Invalid dial string") = True Then

                    End If
                ElseIf Cod_Error = 261 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - SS not executed") = True Then

                    End If
                ElseIf Cod_Error = 262 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - SIM Blocked") = True Then

                    End If
                ElseIf Cod_Error = 263 Then
                    ' The description for code 263 ends with a space, and it is passed to
                    ' carga_hst_db with that space. Codes 264 to 771 have no branch.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - Invalid block ") = True Then

                    End If
                ElseIf Cod_Error = 772 Then
                    ' Code 772 is logged with no reset or restart.
                    carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Modem - SIM powered down")
                End If
            End If


            ' This is a separate If, not ElseIf, so a chunk holding both prefixes is handled by
            ' both blocks. Each reads the number after the colon of its own prefix.
            If InStr(data_gsm7, "+CMS ERROR:") > 0 Then
                ' Len("+CMS ERROR") is 10. For a chunk that begins with "+CMS ERROR:", msj_pos is
                ' 11, the position of the colon. When a chunk holds both prefixes, this line and
                ' the next replace the msj_pos and Cod_Error that the CME block has already used.
                msj_pos = InStr(data_gsm7, "+CMS ERROR:") + Len("+CMS ERROR")
                ' For "+CMS ERROR: 538", Mid(data_gsm7, 12, 4) is " 538", and Val gives 538, which
                ' is the last branch. For "+CMS ERROR: 5", Mid returns only the " 5" that exists,
                ' Val gives 5, and no branch matches.
                Cod_Error = Val(Mid(data_gsm7, msj_pos + 1, 4))
                ' Errors with the "+CMS ERROR:" prefix are logged as "Red Celular" faults, and
                ' none of them resets or restarts the modem. Code 0 has no branch here. A CMS
                ' error whose number cannot be read is therefore dropped without a record.
                If Cod_Error = 1 Then
                    ' The CMS branches pass the same first three arguments as the CME ones. Only
                    ' the description changes, and every description here starts with "Error - Red
                    ' Celular -".
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Unassigned number") = True Then

                    End If
                ElseIf Cod_Error = 8 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Operator determined barring") = True Then

                    End If
                ElseIf Cod_Error = 10 Then
                    ' CMS code 10 shares its number with CME code 10, but the two are unrelated.
                    ' This branch logs a barring text, while the CME one logs "SIM not inserted".
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Call bared") = True Then

                    End If
                ElseIf Cod_Error = 21 Then
                    ' CMS code 21 only logs, whereas CME code 21 above also restarts the modem.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Short message transfer rejected") = True Then

                    End If
                ElseIf Cod_Error = 27 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Destination out of service") = True Then

                    End If
                ElseIf Cod_Error = 28 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Unindentified subscriber ") = True Then

                    End If
                ElseIf Cod_Error = 29 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Facility rejected ") = True Then

                    End If
                ElseIf Cod_Error = 30 Then
                    ' CMS code 30 writes "Unknown subscriber" and only logs, while CME code 30
                    ' logs a network loss and resets.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Unknown subscriber") = True Then

                    End If
                ElseIf Cod_Error = 38 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Network out of order") = True Then

                    End If
                ElseIf Cod_Error = 41 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Temporary failure") = True Then

                    End If
                ElseIf Cod_Error = 42 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Congestion ") = True Then

                    End If
                ElseIf Cod_Error = 47 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Recources unavailable") = True Then

                    End If
                ElseIf Cod_Error = 50 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Requested facility not subscribed") = True Then

                    End If
                ElseIf Cod_Error = 69 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Requested facility not implemented") = True Then

                    End If
                ElseIf Cod_Error = 81 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Invalid short message transfer reference value") = True Then

                    End If
                ElseIf Cod_Error = 95 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Invalid message unspecified") = True Then

                    End If
                ElseIf Cod_Error = 96 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Invalid mandatory information") = True Then

                    End If
                ElseIf Cod_Error = 97 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Message type non existent or not implemented") = True Then

                    End If
                ElseIf Cod_Error = 98 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Message not compatible with short message protocol") = True Then

                    End If
                ElseIf Cod_Error = 99 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Information element non-existent or not implemente") = True Then

                    End If
                ElseIf Cod_Error = 111 Then
                    ' CMS code 111 and CME code 111 write different texts, "Protocol error" here
                    ' and "PLMN not allowed" above. Which one is written depends only on the
                    ' prefix found.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Protocol error, unspecified") = True Then

                    End If
                ElseIf Cod_Error = 127 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Internetworking , unspecified") = True Then

                    End If
                ElseIf Cod_Error = 128 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Telematic internetworking not supported") = True Then

                    End If
                ElseIf Cod_Error = 129 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Short message type 0 not supported") = True Then

                    End If
                ElseIf Cod_Error = 130 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Cannot replace short message") = True Then

                    End If
                ElseIf Cod_Error = 143 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Unspecified TP-PID error") = True Then

                    End If
                ElseIf Cod_Error = 144 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Data code scheme not supported") = True Then

                    End If
                ElseIf Cod_Error = 145 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Message class not supported") = True Then

                    End If
                ElseIf Cod_Error = 159 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Unspecified TP-DCS error") = True Then

                    End If
                ElseIf Cod_Error = 160 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Command cannot be actioned") = True Then

                    End If
                ElseIf Cod_Error = 161 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Command unsupported") = True Then

                    End If
                ElseIf Cod_Error = 175 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Unspecified TP-Command error") = True Then

                    End If
                ElseIf Cod_Error = 176 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - TPDU not supported") = True Then

                    End If
                ElseIf Cod_Error = 192 Then
                    ' Codes 192 to 199 are consecutive. Each one logs a service-centre or
                    ' message-parameter text, and none of them acts on the modem.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - SC busy") = True Then

                    End If
                ElseIf Cod_Error = 193 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - No SC subscription") = True Then

                    End If
                ElseIf Cod_Error = 194 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - SC System failure") = True Then

                    End If
                ElseIf Cod_Error = 195 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Invalid SME address") = True Then

                    End If
                ElseIf Cod_Error = 196 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Destination SME barred") = True Then

                    End If
                ElseIf Cod_Error = 197 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - SM Rejected-Duplicate SM") = True Then

                    End If
                ElseIf Cod_Error = 198 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - TP-VPF not supported") = True Then

                    End If
                ElseIf Cod_Error = 199 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - TP-VP not supported") = True Then

                    End If
                ElseIf Cod_Error = 208 Then
                    ' Codes 200 to 207 have no branch. Codes 208 to 213 are the SIM storage and
                    ' toolkit codes.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - D0 SIM SMS Storage full") = True Then

                    End If
                ElseIf Cod_Error = 209 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - No SMS Storage capability in SIM") = True Then

                    End If
                ElseIf Cod_Error = 210 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Error in MS") = True Then

                    End If
                ElseIf Cod_Error = 211 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Memory capacity exceeded") = True Then

                    End If
                ElseIf Cod_Error = 212 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Sim application toolkit busy") = True Then

                    End If
                ElseIf Cod_Error = 213 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - SIM data download error") = True Then

                    End If
                ElseIf Cod_Error = 255 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Unspecified error cause") = True Then

                    End If
                ElseIf Cod_Error = 300 Then
                    ' Codes 256 to 299 have no branch in this block. Codes 300 to 305 are the
                    ' first of the 3xx range.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - ME Failure") = True Then

                    End If
                ElseIf Cod_Error = 301 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - SMS service of ME reserved") = True Then

                    End If
                ElseIf Cod_Error = 302 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Operation not allowed") = True Then

                    End If
                ElseIf Cod_Error = 303 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Operation not supported ") = True Then

                    End If
                ElseIf Cod_Error = 304 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Invalid PDU mode parameter") = True Then

                    End If
                ElseIf Cod_Error = 305 Then
                    ' Code 305 calls carga_hst_db twice in a row. One response therefore writes
                    ' two history rows: "Invalid Text mode parameter" and then "SIM not inserted".
                    ' Only the second call's result is tested.
                    carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Invalid Text mode parameter")
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - SIM not inserted") = True Then

                    End If

                ElseIf Cod_Error = 311 Then
                    ' Code 310 has no branch of its own. The only CMS row with "SIM not inserted"
                    ' text comes from code 305 above.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - SIM PIN required") = True Then

                    End If
                ElseIf Cod_Error = 312 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - PH-SIM PIN required") = True Then

                    End If
                ElseIf Cod_Error = 313 Then
                    ' CMS code 313 only writes a row, unlike CME code 13 with the same text, which
                    ' resets the modem.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - SIM failure") = True Then

                    End If
                ElseIf Cod_Error = 314 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - SIM busy") = True Then

                    End If
                ElseIf Cod_Error = 315 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - SIM wrong") = True Then

                    End If
                ElseIf Cod_Error = 316 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - SIM PUK required") = True Then

                    End If
                ElseIf Cod_Error = 317 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - SIM PIN2 required") = True Then

                    End If
                ElseIf Cod_Error = 318 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - SIM PUK2 required") = True Then

                    End If
                ElseIf Cod_Error = 320 Then
                    ' Code 319 has no branch. Codes 320 to 322 log memory texts that resemble, but
                    ' do not match, CME codes 20 to 22.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Memory failure") = True Then

                    End If
                ElseIf Cod_Error = 321 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Invalid memory index") = True Then

                    End If
                ElseIf Cod_Error = 322 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Memory full") = True Then

                    End If
                ElseIf Cod_Error = 330 Then
                    ' Codes 330 and 331 write the identical description, so a "No network service"
                    ' row under "Red Celular" does not show which of the two arrived.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - No network service") = True Then

                    End If
                ElseIf Cod_Error = 331 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - No network service") = True Then

                    End If
                ElseIf Cod_Error = 332 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Network timeout") = True Then

                    End If
                ElseIf Cod_Error = 340 Then
                    ' Code 340 writes "No +CNMA expected". Codes 341 to 499 have no branch.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - No +CNMA expected") = True Then

                    End If
                ElseIf Cod_Error = 500 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Unknown error") = True Then

                    End If


                ElseIf Cod_Error = 512 Then
                    ' Codes 501 to 511 have no branch. Codes 512 to 522 run without gaps.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - User abort") = True Then

                    End If
                ElseIf Cod_Error = 513 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Unable to store") = True Then

                    End If
                ElseIf Cod_Error = 514 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Invalid Status") = True Then

                    End If
                ElseIf Cod_Error = 515 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Device busy or Invalid Character in string") = True Then

                    End If
                ElseIf Cod_Error = 516 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Invalid length") = True Then

                    End If
                ElseIf Cod_Error = 517 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Invalid character in PDU") = True Then

                    End If
                ElseIf Cod_Error = 518 Then
                    ' Code 518 writes "Invalid parameter", the same description as code 538 below,
                    ' so a row with that text can come from either code.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Invalid parameter") = True Then

                    End If
                ElseIf Cod_Error = 519 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Invalid length or character") = True Then

                    End If
                ElseIf Cod_Error = 520 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Invalid character in text") = True Then

                    End If
                ElseIf Cod_Error = 521 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Timer expired") = True Then

                    End If
                ElseIf Cod_Error = 522 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Operation temporary not allowed") = True Then

                    End If
                ElseIf Cod_Error = 532 Then
                    ' Codes 523 to 531 and code 533 have no branch.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - SIM not ready") = True Then

                    End If
                ElseIf Cod_Error = 534 Then
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Cell Broadcast error unknown") = True Then

                    End If
                ElseIf Cod_Error = 535 Then
                    ' Codes 536 and 537 have no branch. 538, below, is the last code handled.
                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Protocol stack busy") = True Then

                    End If
                ElseIf Cod_Error = 538 Then
                    ' This is the last listed CMS code; any higher code is not logged.
                    carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.tolocaltime, "HH:mm:ss"), "Error - Red Celular - Invalid parameter")
                End If


            End If
        Catch ex As Exception
        End Try

    End Sub

End Class

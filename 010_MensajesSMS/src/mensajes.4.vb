' Turns the replies a modem sends over a serial port into database rows. Each DataReceived event
' bumps a counter that writes a heartbeat row every 101 events, then reads the buffered text and
' looks for a "+CME ERROR" and a "+CMS ERROR" number in it. For the first match of each prefix, it
' maps the number to a fixed description and writes one history row through carga_hst_db; nine CME
' codes then call reset_modem and one calls reinicia_modem. The handler, part of the mensajes
' service class, shares the fields contador1, dbs and serialport1 with the class's other files. It
' has no Handles clause, so it runs only once it is attached with AddHandler, and it always reads
' serialport1, whatever port the sender argument names.
Imports System
Imports System.IO.Ports
Imports System.Security.AccessControl
Imports System.Threading

Partial Public Class mensajes
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Handles one DataReceived event of the modem's serial port. It keeps the heartbeat count,
    ''' reads the buffered reply text, and turns a "+CME ERROR" or "+CMS ERROR" number into a
    ''' history row through carga_hst_db. System.IO.Ports raises this event on a secondary thread,
    ''' not the one that opened the port, so contador1 and the database are used from that thread.
    ''' </summary>
    Private Sub SerialPort1_DataReceived(sender As Object, e As IO.Ports.SerialDataReceivedEventArgs)
        ' Any exception from the heartbeat insert, the read, the logging or a reset is swallowed
        ' by the empty Catch, and the rest of this chunk is dropped. Nothing records the failure,
        ' and the next event starts again at the counter step.
        Try
            ' Counts DataReceived events, not modem replies or errors. It goes up even when the
            ' read or parsing below later throws.
            contador1 = contador1 + 1
            ' si holds the whole trimmed chunk for both the CME and the CMS checks. It is set once
            ' per event and not changed afterwards, so both blocks search exactly the same text.
            Dim si As String

            ' The heartbeat row is written on the 101st event and the count then restarts at 0,
            ' giving one row per 101 events. If the insert throws, the Catch ends this event
            ' before the reset and before the port is read. The counter stays above 100, so the
            ' insert is tried again on every later event until it succeeds. Meanwhile the unread
            ' bytes stay in the buffer for a later ReadExisting.
            If contador1 > 100 Then
                ' The row holds only the literal '@' in cuenta. Nothing read from the modem goes
                ' into this statement.
                dbs.Execute("insert into sms_msj_1(cuenta)values('@')")
                ' contador1 is a class field, so the count carries over from one event to the
                ' next. Any other code in the class that writes it shifts the point at which the
                ' next heartbeat row is written.
                contador1 = 0
            End If



            ' ReadExisting returns whatever bytes are buffered at this moment. That can be part of
            ' a reply or several replies together. Each chunk is checked on its own, so an error
            ' line split across two events matches in neither. Trim only strips the two ends, so
            ' line breaks inside the chunk stay in place.
            si = serialport1.ReadExisting.Trim.ToString
            ' InStr is 1-based and returns 0 when the text is absent. The CME and CMS checks are
            ' separate Ifs, so a chunk that holds both is handled by both blocks, each starting
            ' from the colon of its own prefix.
            If InStr(si, "+CME ERROR:") > 0 Then
                ' inicio is the colon that ends the "+CME ERROR" prefix, so an earlier reply with
                ' a colon in the same chunk does not move the read to the wrong place.
                Dim inicio = InStr(si, "+CME ERROR:") + Len("+CME ERROR")

                ' Mid takes the four characters after that colon, and Val reads the number at
                ' their start, skipping spaces. For "+CME ERROR: 10" the colon is at position 11,
                ' Mid returns " 10" and error_cel is 10. A three-digit code such as " 772" just
                ' fits, but a longer one is cut short: " 1234" reads as 123. Val returns 0 when
                ' the text there does not begin with a digit. A reply that gives the error as
                ' words instead of a number therefore lands in the code-0 branch below, which logs
                ' a phone failure and resets the modem.
                Dim error_cel As Integer = CInt(Val(Mid(si, inicio + 1, 4)))

                ' Only CME codes 0, 1, 10, 13, 15, 22, 30, 31 and 100 are followed by
                ' reset_modem(1), and code 21 by reinicia_modem(1). Every other listed code, 772
                ' included, is logged with no reset. Which codes reset is set branch by branch, so
                ' moving a code from one group to the other means editing its branch. Every row is
                ' labelled "Módem 1" and every reset targets modem 1, so this handler serves that
                ' one modem only.
                If error_cel = 0 Then
                    ' The date goes in as "yyyy-MM-dd" and the time as "HH:mm:ss".
                    ' ToUniversalTime followed by ToLocalTime ends in local time. Now is read
                    ' separately for each argument.
                    carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Phone failure")
                    ' The row is written before the reset. That way the fault is on record even if
                    ' the reset throws and the Catch ends the event.
                    reset_modem(1)
                ElseIf error_cel = 1 Then
                    ' Code 1 follows the same pattern as code 0: a row first, then reset_modem(1).
                    ' The reset runs whatever carga_hst_db reports, because its return value is
                    ' not read here.
                    carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - No connection to phone")
                    ' If this reset throws, the Catch ends the event before the CMS check below
                    ' runs. A CMS error that arrived in the same chunk is then not logged, and the
                    ' same holds for every other reset branch.
                    reset_modem(1)
                ElseIf error_cel = 2 Then
                    ' A branch in this form only logs. The value carga_hst_db returns is compared
                    ' with True and nothing follows, so a write reported as failed ends the same
                    ' way as one that succeeded. The branches that call carga_hst_db as a plain
                    ' statement log the same way; what sets them apart is the reset call after it.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error -Modem -  Phone adapter link reserved") = True Then
                    End If
                ElseIf error_cel = 3 Then
                    ' The prefix in this text and in code 2's is "Error -Modem -  ", with no space
                    ' after the first dash and two before the message. Most other CME texts use
                    ' "Error - Modem - ", so an exact match on that form does not find rows from
                    ' codes 2 and 3.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error -Modem -  Operation not allowed") = True Then
                    End If
                ElseIf error_cel = 4 Then
                    ' Code 4 uses "Error - Modem -  ", with two spaces before the message.
                    ' Together with codes 2 and 3 that gives three spellings of the CME prefix,
                    ' which matters to any query that splits or compares the description on it.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem -  Operation not supported") = True Then
                    End If
                ElseIf error_cel = 5 Then
                    ' Codes 5, 6 and 7 each write one row and leave the modem as it is. Each
                    ' ElseIf is an equality test on error_cel, so the order of the branches does
                    ' not change which one runs, and a new code can be added anywhere in the
                    ' chain.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - PH_SIM PIN required") = True Then
                    End If
                ElseIf error_cel = 6 Then
                    ' Code 6's text is written with an underscore ("PH_FSIM"), while code 48 below
                    ' uses a hyphen ("PH-SIM"). Descriptions are stored exactly as given here, so
                    ' both forms show up in the history.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - PH_FSIM PIN required") = True Then
                    End If
                ElseIf error_cel = 7 Then
                    ' Nothing here remembers codes from earlier events. If the modem reports the
                    ' same error again in a later chunk, another identical row is written.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - PH_FSIM PUK required") = True Then
                    End If
                ElseIf error_cel = 10 Then
                    ' Code 10 stores "SIM not inserted " with a trailing space. The CMS table
                    ' stores the same words for code 310 without that space, and only this CME
                    ' branch goes on to a reset.
                    carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - SIM not inserted ")
                    ' Nothing limits how often these resets happen, by count or by delay. Each
                    ' event whose chunk carries CME 10 writes a row and calls reset_modem(1)
                    ' again.
                    reset_modem(1)
                ElseIf error_cel = 11 Then
                    ' Nothing in this handler answers a PIN or PUK request. These codes are only
                    ' recorded, and the modem stays in that state until something outside this
                    ' handler deals with it.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - SIM PIN required") = True Then
                    End If
                ElseIf error_cel = 12 Then
                    ' Code 12's text ends in a space, as code 10's does. An exact comparison on
                    ' the stored description has to include that space to match.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - SIM PUK required ") = True Then
                    End If
                ElseIf error_cel = 13 Then
                    ' Code 13 (SIM failure) resets the modem, while CMS code 313, which stores the
                    ' same words under the "Red Celular" prefix, only logs.
                    carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - SIM failure")
                    ' This call runs only after carga_hst_db returns. Both run one after the other
                    ' on the thread that raised the event, so a slow database write delays the
                    ' reset.
                    reset_modem(1)
                ElseIf error_cel = 14 Then
                    ' SIM busy only logs, while its neighbours 13 (SIM failure) and 15 (SIM wrong)
                    ' reset. When adding a code, pick the form of the branch that gives the action
                    ' wanted: either a call followed by a reset, or a log alone.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - SIM busy") = True Then
                    End If
                ElseIf error_cel = 15 Then
                    ' Code 15 uses a plain carga_hst_db call followed by reset_modem(1). Every
                    ' resetting branch in this block has that shape.
                    carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - SIM wrong")
                    reset_modem(1)
                ElseIf error_cel = 16 Then
                    ' Code 16 only logs. The handler sends nothing back to the modem, so each
                    ' report of a wrong password writes a new row and nothing more.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Incorrect password") = True Then
                    End If
                ElseIf error_cel = 17 Then
                    ' Codes 17 and 18 are the PIN2 and PUK2 requests. Like codes 11 and 12, they
                    ' only write rows.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - SIM PIN2 required ") = True Then
                    End If
                ElseIf error_cel = 18 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - SIM PUK2 required") = True Then
                    End If
                ElseIf error_cel = 20 Then
                    ' Code 20 stores "Memory full", the same words as CMS code 322. Each block
                    ' adds its own prefix, so rows from the two sources stay apart in the history.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Memory full") = True Then
                    End If
                ElseIf error_cel = 21 Then
                    ' CMS code 321 stores a similar text, "Invalid memory index", but leads to no
                    ' restart. Only this CME code 21 reaches reinicia_modem.
                    carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Invalid index")
                    ' Code 21 is the only branch that calls reinicia_modem instead of reset_modem.
                    ' The routine is chosen per branch, so keep this call as it is when the reset
                    ' branches are edited.
                    reinicia_modem(1)
                ElseIf error_cel = 22 Then
                    ' Code 22 (Not found) is one of nine CME codes that call reset_modem: 0, 1,
                    ' 10, 13, 15, 22, 30, 31 and 100. Together with code 21, these are the only
                    ' codes in the whole handler that call a reset routine.
                    carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Not found")
                    reset_modem(1)
                ElseIf error_cel = 23 Then
                    ' Memory failure (23) only logs, while SIM failure (13) resets. The two
                    ' storage-related faults therefore take different paths.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Memory failure") = True Then
                    End If
                ElseIf error_cel = 24 Then
                    ' A text reported as too long is only recorded. Nothing in this handler
                    ' shortens or resends the message that drew the error.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Text string too long") = True Then
                    End If
                ElseIf error_cel = 25 Then
                    ' carga_hst_db receives only fixed strings and the current date and time. None
                    ' of the raw reply in si is stored, so the history row cannot show which text
                    ' or command caused the error.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Invalid characters in text string") = True Then
                    End If
                ElseIf error_cel = 26 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Dial string too long") = True Then
                    End If
                ElseIf error_cel = 27 Then
                    ' Codes 26 and 27 concern dial strings. Like codes 24 and 25, they write a row
                    ' and nothing more.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Invalid characters in dial string") = True Then
                    End If
                ElseIf error_cel = 30 Then
                    ' Network codes 30 and 31 reset the modem here. The CMS codes 331 and 332
                    ' below store similar texts but only log, so the same kind of fault can be
                    ' treated differently depending on which reply reports it.
                    carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - No network service")
                    ' Every chunk carrying CME 30 or 31 triggers a fresh reset. If the modem keeps
                    ' reporting these codes, each reporting event writes a row and resets again.
                    reset_modem(1)
                ElseIf error_cel = 31 Then
                    carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Network timeout")
                    reset_modem(1)
                ElseIf error_cel = 32 Then
                    ' Code 32 and the personalisation codes 41 to 48 that follow only log, unlike
                    ' the network codes 30 and 31 just above.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Network personalization PIN required") = True Then
                    End If
                ElseIf error_cel = 40 Then
                    ' Code 40 stores "Phone adapter link reserved", the same words as code 2. Only
                    ' the spacing of the prefix differs, so that spacing is the one thing that
                    ' tells rows from 2 and 40 apart.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Phone adapter link reserved") = True Then
                    End If
                ElseIf error_cel = 41 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Network personalization PUK required") = True Then
                    End If
                ElseIf error_cel = 42 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Network subset personalization PIN required") = True Then
                    End If
                ElseIf error_cel = 43 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Network subset personalization PUK required") = True Then
                    End If
                ElseIf error_cel = 44 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Service provider personalization PIN required") = True Then
                    End If
                ElseIf error_cel = 45 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Service provider personalization PUK required") = True Then
                    End If
                ElseIf error_cel = 46 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Corporate personalization PIN required") = True Then
                    End If
                ElseIf error_cel = 47 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Corporate personalization PUK require") = True Then
                    End If
                ElseIf error_cel = 48 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - PH-SIM PUK required") = True Then
                    End If
                ElseIf error_cel = 100 Then
                    ' Code 100 (Unknown error) resets the modem, while CMS code 500 stores the
                    ' same words and only logs. An unrecognised CME error is thus handled with a
                    ' reset, but an unrecognised CMS one is not.
                    carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Unknown error")
                    reset_modem(1)
                ElseIf error_cel = 103 Then
                    ' Codes 103 to 150 form a group of GPRS and registration errors, and all of
                    ' them only log. A three-digit code such as " 103" fits within the four
                    ' characters Mid reads.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Illegal MS") = True Then
                    End If
                ElseIf error_cel = 106 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Illegal ME") = True Then
                    End If
                ElseIf error_cel = 107 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - GPRS services not allowed)") = True Then
                    End If
                ElseIf error_cel = 111 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - PLMN not allowed") = True Then
                    End If
                ElseIf error_cel = 112 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Location area not allowed") = True Then
                    End If
                ElseIf error_cel = 113 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Roaming not allowed in this location area") = True Then
                    End If
                ElseIf error_cel = 126 Then
                    ' Code 126 stores "Operation temporary not allowed" and code 256 stores
                    ' "Operation temporarily not allowed". Because the texts differ, the two codes
                    ' never share a description in the history.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Operation temporary not allowed") = True Then
                    End If
                ElseIf error_cel = 132 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Service operation not supported") = True Then
                    End If
                ElseIf error_cel = 133 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Requested service option not subscribed") = True Then
                    End If
                ElseIf error_cel = 134 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Service option temporary out of order") = True Then
                    End If
                ElseIf error_cel = 148 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Unspecified GPRS erro") = True Then
                    End If
                ElseIf error_cel = 149 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - PDP authentication failur") = True Then
                    End If
                ElseIf error_cel = 150 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Invalid mobile class") = True Then
                    End If
                ElseIf error_cel = 256 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Operation temporarily not allowed") = True Then
                    End If
                ElseIf error_cel = 257 Then
                    ' Codes 257 to 263 write rows only. A barred call, a busy phone or a user
                    ' abort is recorded, and the handler does not resend whatever command drew it.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Call barred") = True Then
                    End If
                ElseIf error_cel = 258 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Phone is busy") = True Then
                    End If
                ElseIf error_cel = 259 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - User abort") = True Then
                    End If
                ElseIf error_cel = 260 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Invalid dial string") = True Then
                    End If
                ElseIf error_cel = 261 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - SS not executed") = True Then
                    End If
                ElseIf error_cel = 262 Then
                    ' SIM Blocked only logs, while SIM failure (13) resets. Nothing in this
                    ' handler acts to unblock the card.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - SIM Blocked") = True Then
                    End If
                ElseIf error_cel = 263 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - Invalid block ") = True Then
                    End If
                ElseIf error_cel = 772 Then
                    ' This is the last CME branch. Any value without a branch, such as 8, 19 or
                    ' 101, leaves no row and causes no reset.
                    carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Modem - SIM powered down")
                End If
            End If


            ' InStr returns the first match only. A chunk holding two CMS errors logs just the
            ' first, and the CME block above behaves the same way for its prefix.
            If InStr(si, "+CMS ERROR:") > 0 Then
                ' As in the CME block, inicio is the colon that ends the "+CMS ERROR" prefix, so
                ' a CME error or other colon earlier in the chunk does not change the number read.
                Dim inicio = InStr(si, "+CMS ERROR:") + Len("+CMS ERROR")
                ' When the prefix starts at position 1, inicio is 11, the colon. For "+CMS ERROR:
                ' 500", Mid returns " 500" and error_cel is 500. The largest listed code, 538,
                ' also fits within the four characters read.
                Dim error_cel As Integer = CInt(Val(Mid(si, inicio + 1, 4)))

                ' No CMS branch resets the modem; every listed code only writes a history row. A
                ' code with no branch, such as 2 or 501, writes nothing. A non-numeric code reads
                ' as 0, which has no branch here, so unlike in the CME block it is dropped without
                ' a row. The CME and CMS tables reuse some numbers for different texts (10 is one
                ' example), so the prefix matched above decides which text is stored.
                If error_cel = 1 Then
                    ' Every CMS row uses the prefix "Error - Red Celular - " while still naming
                    ' "Módem 1". That prefix is what marks a row as coming from a CMS reply rather
                    ' than a CME one.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Unassigned number") = True Then
                    End If
                ElseIf error_cel = 8 Then
                    ' Code 8 has a CMS branch but no CME branch. So "+CMS ERROR: 8" writes this
                    ' row, while "+CME ERROR: 8" writes nothing.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Operator determined barring") = True Then
                    End If
                ElseIf error_cel = 10 Then
                    ' CMS 10 and CME 10 share only a number. The CME branch resets the modem,
                    ' while this one just logs.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Call bared") = True Then
                    End If
                ElseIf error_cel = 21 Then
                    ' CMS 21 logs a rejected message transfer, while CME 21 calls reinicia_modem.
                    ' The prefix matched decides which of the two happens.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Short message transfer rejected") = True Then
                    End If
                ElseIf error_cel = 27 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Destination out of service") = True Then
                    End If
                ElseIf error_cel = 28 Then
                    ' The text for code 28 ends in a space, like the texts for CME codes 10 and
                    ' 12. Exact-match queries on it need that space.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Unindentified subscriber ") = True Then
                    End If
                ElseIf error_cel = 29 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Facility rejected") = True Then
                    End If
                ElseIf error_cel = 30 Then
                    ' CMS 30 stores "Unknown subscriber", not the "No network service" stored for
                    ' CME 30, and it does not reset.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Unknown subscriber") = True Then
                    End If
                ElseIf error_cel = 38 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Network out of order") = True Then
                    End If
                ElseIf error_cel = 41 Then
                    ' Temporary failure (41) and Congestion (42) are logged once per chunk that
                    ' reports them. Nothing here waits and tries again.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Temporary failure") = True Then
                    End If
                ElseIf error_cel = 42 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Congestion ") = True Then
                    End If
                ElseIf error_cel = 47 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Recources unavailable") = True Then
                    End If
                ElseIf error_cel = 50 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Requested facility not subscribed") = True Then
                    End If
                ElseIf error_cel = 69 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Requested facility not implemented") = True Then
                    End If
                ElseIf error_cel = 81 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Invalid short message transfer reference value") = True Then
                    End If
                ElseIf error_cel = 95 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Invalid message unspecified") = True Then
                    End If
                ElseIf error_cel = 96 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Invalid mandatory information") = True Then
                    End If
                ElseIf error_cel = 97 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Message type non existent or not implemented") = True Then
                    End If
                ElseIf error_cel = 98 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Message not compatible with short message protocol") = True Then
                    End If
                ElseIf error_cel = 99 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Information element non-existent or not implemente") = True Then
                    End If
                ElseIf error_cel = 111 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Protocol error, unspecified") = True Then
                    End If
                ElseIf error_cel = 127 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Internetworking , unspecified") = True Then
                    End If
                ElseIf error_cel = 128 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Telematic internetworking not supported") = True Then
                    End If
                ElseIf error_cel = 129 Then
                    ' Codes 128 to 130 and 143 to 176 cover protocol-level faults. As everywhere
                    ' in this block, each writes one row per chunk and changes nothing else.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Short message type 0 not supported") = True Then
                    End If
                ElseIf error_cel = 130 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Cannot replace short message") = True Then
                    End If
                ElseIf error_cel = 143 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Unspecified TP-PID error") = True Then
                    End If
                ElseIf error_cel = 144 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Data code scheme not supported") = True Then
                    End If
                ElseIf error_cel = 145 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Message class not supported") = True Then
                    End If
                ElseIf error_cel = 159 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Unspecified TP-DCS error") = True Then
                    End If
                ElseIf error_cel = 160 Then
                    ' Codes 160 and 161 report a command that could not be carried out or is not
                    ' supported. Each writes one row, and the command is not retried.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Command cannot be actioned") = True Then
                    End If
                ElseIf error_cel = 161 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Command unsupported") = True Then
                    End If
                ElseIf error_cel = 175 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Unspecified TP-Command error") = True Then
                    End If
                ElseIf error_cel = 176 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - TPDU not supported") = True Then
                    End If
                ElseIf error_cel = 192 Then
                    ' Codes 192 to 199 concern the service centre and the destination. A message
                    ' rejected as a duplicate (197) is still recorded, one row per chunk that
                    ' reports it.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - SC busy") = True Then
                    End If
                ElseIf error_cel = 193 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - No SC subscription") = True Then
                    End If
                ElseIf error_cel = 194 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - SC System failure") = True Then
                    End If
                ElseIf error_cel = 195 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Invalid SME address") = True Then
                    End If
                ElseIf error_cel = 196 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Destination SME barred") = True Then
                    End If
                ElseIf error_cel = 197 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - SM Rejected-Duplicate SM") = True Then
                    End If
                ElseIf error_cel = 198 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - TP-VPF not supported") = True Then
                    End If
                ElseIf error_cel = 199 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - TP-VP not supported") = True Then
                    End If
                ElseIf error_cel = 208 Then
                    ' Codes 208 to 213 concern SIM message storage and the SIM toolkit. A full SIM
                    ' store is logged, but nothing here frees any space.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - D0 SIM SMS Storage full") = True Then
                    End If
                ElseIf error_cel = 209 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - No SMS Storage capability in SIM") = True Then
                    End If
                ElseIf error_cel = 210 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Error in MS") = True Then
                    End If
                ElseIf error_cel = 211 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Memory capacity exceeded") = True Then
                    End If
                ElseIf error_cel = 212 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Sim application toolkit busy") = True Then
                    End If
                ElseIf error_cel = 213 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - SIM data download error") = True Then
                    End If
                ElseIf error_cel = 255 Then
                    ' Code 255 closes the lower range. The codes from 300 up follow under the same
                    ' "Red Celular" prefix, even where the text names the SIM or memory.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Unspecified error cause") = True Then
                    End If
                ElseIf error_cel = 300 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - ME Failure") = True Then
                    End If
                ElseIf error_cel = 301 Then
                    ' Codes 300 and 301 report an ME failure or a reserved SMS service. Unlike CME
                    ' code 0 (Phone failure), they do not lead to a reset.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - SMS service of ME reserved") = True Then
                    End If
                ElseIf error_cel = 302 Then
                    ' CMS 302 stores "Operation not allowed", the same words that CME 3 stores
                    ' under its own prefix.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Operation not allowed") = True Then
                    End If
                ElseIf error_cel = 303 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Operation not supported ") = True Then
                    End If
                ElseIf error_cel = 304 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Invalid PDU mode parameter") = True Then
                    End If
                ElseIf error_cel = 305 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Invalid Text mode parameter") = True Then
                    End If
                ElseIf error_cel = 310 Then
                    ' CMS 310 records a missing SIM without a reset, whereas the CME 10 branch
                    ' resets. Which one runs depends only on whether the reply says CME or CMS.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - SIM not inserted") = True Then
                    End If
                ElseIf error_cel = 311 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - SIM PIN required") = True Then
                    End If
                ElseIf error_cel = 312 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - PH-SIM PIN required") = True Then
                    End If
                ElseIf error_cel = 313 Then
                    ' CMS 313 (SIM failure) only logs, while CME 13 stores the same words and
                    ' resets the modem.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - SIM failure") = True Then
                    End If
                ElseIf error_cel = 314 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - SIM busy") = True Then
                    End If
                ElseIf error_cel = 315 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - SIM wrong") = True Then
                    End If
                ElseIf error_cel = 316 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - SIM PUK required") = True Then
                    End If
                ElseIf error_cel = 317 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - SIM PIN2 required") = True Then
                    End If
                ElseIf error_cel = 318 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - SIM PUK2 required") = True Then
                    End If
                ElseIf error_cel = 320 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Memory failure") = True Then
                    End If
                ElseIf error_cel = 321 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Invalid memory index") = True Then
                    End If
                ElseIf error_cel = 322 Then
                    ' Memory full here uses the same words as CME 20, and neither of the two
                    ' resets.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Memory full") = True Then
                    End If
                ElseIf error_cel = 330 Then
                    ' Codes 330 and 331 store the identical text "No network service", so their
                    ' rows cannot be told apart by description.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - No network service") = True Then
                    End If
                ElseIf error_cel = 331 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - No network service") = True Then
                    End If
                ElseIf error_cel = 332 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Network timeout") = True Then
                    End If
                ElseIf error_cel = 340 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - No +CNMA expected") = True Then
                    End If
                ElseIf error_cel = 500 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Unknown error") = True Then
                    End If
                ElseIf error_cel = 512 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - User abort") = True Then
                    End If
                ElseIf error_cel = 513 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Unable to store") = True Then
                    End If
                ElseIf error_cel = 514 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Invalid Status") = True Then
                    End If
                ElseIf error_cel = 515 Then
                    ' Code 515 names two conditions in one text. Its rows do not show which of the
                    ' two the modem reported.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Device busy or Invalid Character in string") = True Then
                    End If
                ElseIf error_cel = 516 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Invalid length") = True Then
                    End If
                ElseIf error_cel = 517 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Invalid character in PDU") = True Then
                    End If
                ElseIf error_cel = 518 Then
                    ' Codes 518 and 538 both store "Invalid parameter", so their rows share a
                    ' description.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Invalid parameter") = True Then
                    End If
                ElseIf error_cel = 519 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Invalid length or character") = True Then
                    End If
                ElseIf error_cel = 520 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Invalid character in text") = True Then
                    End If
                ElseIf error_cel = 521 Then
                    ' A timer expiry (521) is logged once per chunk, and the handler starts no
                    ' timer of its own in response.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Timer expired") = True Then
                    End If
                ElseIf error_cel = 522 Then
                    ' Code 522 stores "Operation temporary not allowed", the same words as CME
                    ' 126, under a different prefix.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Operation temporary not allowed") = True Then
                    End If
                ElseIf error_cel = 532 Then
                    ' SIM not ready (532) is logged, but unlike the CME SIM faults 10, 13 and 15
                    ' it leads to no reset.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - SIM not ready") = True Then
                    End If
                ElseIf error_cel = 534 Then
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Cell Broadcast error unknown") = True Then
                    End If
                ElseIf error_cel = 535 Then
                    ' Protocol stack busy (535) is logged only. Codes 533, 536 and 537 have no
                    ' branch and write nothing.
                    If carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Protocol stack busy") = True Then
                    End If
                ElseIf error_cel = 538 Then
                    ' The last CMS branch is written as a plain call. No branch uses the result,
                    ' so this form and the If form behave the same. Any code above 538, or between
                    ' listed ones, falls through with no row.
                    carga_hst_db("Módem 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), "Error - Red Celular - Invalid parameter")
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub


End Class

' Tests a voice modem's call handling. The form load opens the serial port named in table puerto,
' and Button1 pushes a fixed array of lines through modem_serial1_DataReceived as if the modem had
' sent them. When a line contains Chr(16) followed by R, the handler answers and plays handshake
' tones, then turns later characters into symbols with extraedigito and gathers them in xtra_dig.
' Each group of 16 symbols whose positions 4-5 read 18 is rebuilt into a trama row in
' receiber_serial. The fields tiempo, tiempo1, senial and llamada are shared with the loop in
' HoraSistema, which calls colgar once tiempo passes 400.
Imports System.Threading
Imports System.Data.OleDb
Imports ADODB
Public Class Frm_pruebas
    Dim threaf_reg_arch As Thread
    Private modem_serial1 As SerialPort
    ''' <summary>
    ''' Counts HoraSistema passes while llamada is True; the handler zeroes it on every parsed
    ''' character, so it only grows while nothing arrives.
    ''' </summary>
    Dim tiempo As Integer = 0
    ''' <summary>
    ''' Counts HoraSistema passes while senial is True; HoraSistema wraps it back to 0 once it
    ''' passes 60.
    ''' </summary>
    Dim tiempo1 As Integer = 0
    ''' <summary>
    ''' True once a digit line has been parsed; while it stays True, xtra_dig keeps growing across
    ''' lines instead of being cleared at the start of each line.
    ''' </summary>
    Dim senial As Boolean = False
    Dim llamada As Boolean = False
    ''' <summary>
    ''' Symbols gathered so far, kept between lines and between handler calls until 16 are
    ''' collected.
    ''' </summary>
    Dim xtra_dig As String
    ''' <summary>
    ''' Ends the call by sending a tone and waiting a second so it can play before the voice line is
    ''' released and the modem hangs up. It then puts the modem back in class 8 for the next call.
    ''' Write errors are swallowed, including when modem_serial1 is Nothing.
    ''' </summary>
    Private Sub colgar()
        Try


            modem_serial1.Write("at+vts=[1400,0,90]" & vbCrLf) 'iniciando sonido
            Thread.Sleep(1000)
            modem_serial1.Write("at+vls=0" & vbCrLf) 'apagando pasa audio
            modem_serial1.Write("ath" & vbCrLf) 'colgar llamada
            modem_serial1.Write("at+fclass=8" & vbCrLf)
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Loops forever, sleeping at least 1 ms per pass, so it must run on its own thread; only an
    ''' exception ends it. With llamada True and no parsed character for 401 passes, it clears both
    ''' flags and counters and calls colgar.
    ''' </summary>
    Private Sub HoraSistema()
        Try
            Do
                If senial = True Then
                    tiempo1 += 1
                End If
                If llamada = True Then
                    tiempo += 1
                End If
                If tiempo > 400 Then
                    senial = False
                    llamada = False
                    tiempo = 0
                    tiempo1 = 0
                    colgar()

                End If
                If tiempo1 > 60 Then
                    tiempo1 = 0

                End If
                System.Threading.Thread.Sleep(1)
            Loop
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Returns the first symbol found in the order 0-9, A-F, a-f, #, *, not the first character of
    ''' dato, so extraedigito("9A") gives "9". The handler passes single characters, and for those
    ''' the result is the character itself. Lowercase a, c, d, e and f come back uppercase, while
    ''' lowercase b comes back as b. Anything else, such as Chr(16) or ~, gives an empty string. A
    ''' Nothing argument ends in the Catch and returns Nothing.
    ''' </summary>
    Private Function extraedigito(dato As String) As String
        Try
            If dato.IndexOf("0") > -1 Then
                Return "0"
            End If
            If dato.IndexOf("1") > -1 Then
                Return "1"
            End If
            If dato.IndexOf("2") > -1 Then
                Return "2"
            End If
            If dato.IndexOf("3") > -1 Then
                Return "3"
            End If
            If dato.IndexOf("4") > -1 Then
                Return "4"
            End If
            If dato.IndexOf("5") > -1 Then
                Return "5"
            End If
            If dato.IndexOf("6") > -1 Then
                Return "6"
            End If
            If dato.IndexOf("7") > -1 Then
                Return "7"
            End If
            If dato.IndexOf("8") > -1 Then
                Return "8"
            End If
            If dato.IndexOf("9") > -1 Then
                Return "9"
            End If
            If dato.IndexOf("A") > -1 Then
                Return "A"
            End If
            If dato.IndexOf("B") > -1 Then
                Return "B"
            End If
            If dato.IndexOf("C") > -1 Then
                Return "C"
            End If
            If dato.IndexOf("D") > -1 Then
                Return "D"
            End If
            If dato.IndexOf("E") > -1 Then
                Return "E"
            End If
            If dato.IndexOf("F") > -1 Then
                Return "F"
            End If
            If dato.IndexOf("a") > -1 Then
                Return "A"
            End If
            If dato.IndexOf("b") > -1 Then
                Return "b"
            End If
            If dato.IndexOf("c") > -1 Then
                Return "C"
            End If
            If dato.IndexOf("d") > -1 Then
                Return "D"
            End If
            If dato.IndexOf("e") > -1 Then
                Return "E"
            End If
            If dato.IndexOf("f") > -1 Then
                Return "F"
            End If
            If dato.IndexOf("#") > -1 Then
                Return "#"
            End If
            If dato.IndexOf("*") > -1 Then
                Return "*"
            End If
            Return ""

        Catch ex As Exception
            Err.Clear()
        End Try

    End Function
    ''' <summary>
    ''' Sends two identical bursts of three tone commands, 250 ms apart, right after answer. Errors,
    ''' including an unset port, are swallowed.
    ''' </summary>
    Private Sub handshake_dtmf()
        Try
            modem_serial1.Write("at+vts=[1400,0,10]" & vbCrLf)
            modem_serial1.Write("at+vts=[0,0,10]" & vbCrLf)
            modem_serial1.Write("at+vts=[2300,0,10]" & vbCrLf)
            Thread.Sleep(250)
            modem_serial1.Write("at+vts=[1400,0,10]" & vbCrLf)
            modem_serial1.Write("at+vts=[0,0,10]" & vbCrLf)
            modem_serial1.Write("at+vts=[2300,0,10]" & vbCrLf)



        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Opens the modem of table puerto when the screen opens, so the sample call is answered on it.
    ''' </summary>
    Private Sub Frm_pruebas_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        conf_puerto1()
    End Sub
    ''' <summary>
    ''' Feeds a fixed sequence to the handler on the UI thread, so the form blocks during the
    ''' handler's sleeps. The first entry holds Chr(16) R, which starts the call. Each digit entry
    ''' is two Chr(16) characters followed by one digit, and the Chr(16)~ entries between them add
    ''' nothing to xtra_dig. The Nothing entries make IndexOf throw inside the handler's per-line
    ''' Try, so they are skipped.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            Dim dato As String() = {Chr(16) & "R", Chr(16) & Chr(16) & 0, Chr(16) & "~", Chr(16) & Chr(16) & 0, Nothing, Chr(16) & "~",
                Chr(16) & Chr(16) & 7, Chr(16) & "~", Chr(16) & Chr(16) & 8, Chr(16) & "~", Chr(16) & Chr(16) & 1, Chr(16) & "~", Chr(16) & Chr(16) & 8, Chr(16) & "~",
                Chr(16) & Chr(16) & 1, Chr(16) & "~", Chr(16) & Chr(16) & 1, Chr(16) & "~", Chr(16) & Chr(16) & 3, Chr(16) & "~", Chr(16) & Chr(16) & 4, Chr(16) & "~",
                Chr(16) & Chr(16) & 0, Chr(16) & "~", Chr(16) & Chr(16) & 1, Chr(16) & "~", Chr(16) & Chr(16) & 0, Chr(16) & "~", Chr(16) & Chr(16) & 0, Chr(16) & "~",
                Chr(16) & Chr(16) & 1, Chr(16) & "~", Chr(16) & Chr(16) & 5, Chr(16) & "~",
                Chr(16) & Chr(16) & 0, Chr(16) & "~", Chr(16) & Chr(16) & 0, Chr(16) & "~", Chr(16) & Chr(16) & 7, Chr(16) & "~", Chr(16) & Chr(16) & 8, Chr(16) & "~",
                Chr(16) & Chr(16) & 1, Chr(16) & "~", Chr(16) & Chr(16) & 8, Chr(16) & "~", Chr(16) & Chr(16) & 1, Chr(16) & "~", Chr(16) & Chr(16) & 1, Chr(16) & "~",
                Chr(16) & Chr(16) & 3, Chr(16) & "~", Chr(16) & Chr(16) & 4, Chr(16) & "~", Chr(16) & Chr(16) & 0, Chr(16) & "~", Chr(16) & Chr(16) & 1, Chr(16) & "~",
                Chr(16) & Chr(16) & 0, Chr(16) & "~", Chr(16) & Chr(16) & 0, Chr(16) & "~", Chr(16) & Chr(16) & 1, Chr(16) & "~", Chr(16) & Chr(16) & 5, Chr(16) & "~",
                Chr(16) & Chr(16) & 0, Chr(16) & "~", Chr(16) & Chr(16) & 0, Chr(16) & "~", Chr(16) & Chr(16) & 7, Chr(16) & "~", Chr(16) & Chr(16) & 8, Chr(16) & "~",
                Chr(16) & Chr(16) & 1, Chr(16) & "~", Chr(16) & Chr(16) & 8, Chr(16) & "~", Chr(16) & Chr(16) & 1, Chr(16) & "~", Chr(16) & Chr(16) & 1, Chr(16) & "~",
                Chr(16) & Chr(16) & 3, Chr(16) & "~", Chr(16) & Chr(16) & 4, Chr(16) & "~", Chr(16) & Chr(16) & 0, Chr(16) & "~", Chr(16) & Chr(16) & 1, Chr(16) & "~",
                Chr(16) & Chr(16) & 0, Chr(16) & "~", Chr(16) & Chr(16) & 0, Chr(16) & "~", Chr(16) & Chr(16) & 1, Chr(16) & "~", Chr(16) & Chr(16) & 5, Chr(16) & "~",
                Chr(16) & Chr(16) & 0, Chr(16) & "~", Chr(16) & Chr(16) & 0, Chr(16) & "~", Chr(16) & Chr(16) & 7, Chr(16) & "~", Chr(16) & Chr(16) & 8, Chr(16) & "~",
                Chr(16) & Chr(16) & 1, Chr(16) & "~", Chr(16) & Chr(16) & 8, Chr(16) & "~", Chr(16) & Chr(16) & 1, Chr(16) & "~", Chr(16) & Chr(16) & 1, Chr(16) & "~",
                Chr(16) & Chr(16) & 3, Chr(16) & "~", Chr(16) & Chr(16) & 4, Chr(16) & "~", Chr(16) & Chr(16) & 0, Chr(16) & "~", Chr(16) & Chr(16) & 1, Chr(16) & "~",
                Chr(16) & Chr(16) & 0, Chr(16) & "~", Chr(16) & Chr(16) & 0, Chr(16) & "~", Chr(16) & Chr(16) & 1, Chr(16) & "~", Chr(16) & Chr(16) & 5, Chr(16) & "~",
                Nothing}
            modem_serial1_DataReceived(dato)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Runs before handshake_dtmf; the one-second pause comes after the line commands and before
    ''' any tone is written.
    ''' </summary>
    Private Sub answer()
        Try
            modem_serial1.Write("at+vls=1" & vbCrLf)
            modem_serial1.Write("at+vtd=1" & vbCrLf)
            Thread.Sleep(1000)

        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Reopens the modem from the first row of puerto. Any existing port is closed and dropped
    ''' first, so a second call switches ports instead of leaving one open. A missing row or a null
    ''' or empty modem_port leaves modem_serial1 as Nothing and updates nothing. After that, the
    ''' writes in answer, handshake_dtmf and colgar fail and are swallowed.
    ''' </summary>
    Public Sub conf_puerto1()
        Dim rsreceiber As Recordset
        Try

            If modem_serial1 IsNot Nothing Then
                If modem_serial1.IsOpen Then
                    modem_serial1.Close()
                End If
                modem_serial1 = Nothing
            End If
            rsreceiber = New ADODB.Recordset
            rsreceiber.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsreceiber.EOF = False Then
                If IsDBNull(rsreceiber.Fields("modem_port").Value) = False Then
                    If rsreceiber.Fields("modem_port").Value.ToString <> "" Then
                        modem_serial1 = New SerialPort
                        modem_serial1.PortName = rsreceiber.Fields("modem_port").Value.ToString
                        modem_serial1.BaudRate = 115200
                        modem_serial1.DataBits = 8
                        modem_serial1.StopBits = IO.Ports.StopBits.One
                        modem_serial1.Parity = IO.Ports.Parity.None
                        modem_serial1.Handshake = IO.Ports.Handshake.RequestToSend

                        modem_serial1.Open()
                        ' Probes with at, turns command echo on with ate1 and selects class 8. The
                        ' status update comes after these writes, so the row is marked connected
                        ' only if the port opened and all three writes succeeded.
                        modem_serial1.Write("at" & vbCrLf)
                        modem_serial1.Write("ate1" & vbCrLf)
                        modem_serial1.Write("at+fclass=8" & vbCrLf)

                        ' The update has no WHERE clause, so every row of puerto gets the same
                        ' status.
                        dbs.Execute("update puerto set modem_estado = 'True', modem_mensaje = 'Conectado', modem_conectar = 'False'")
                    End If
                End If
            End If
            ' State above 0 means the ADODB recordset is still open; the same release is repeated
            ' in the Catch so both paths close it.
            If rsreceiber IsNot Nothing Then
                If rsreceiber.State > 0 Then
                    rsreceiber.Close()
                End If
                rsreceiber = Nothing
            End If
        Catch ex As Exception
            If rsreceiber IsNot Nothing Then
                If rsreceiber.State > 0 Then
                    rsreceiber.Close()
                End If
                rsreceiber = Nothing
            End If
            Err.Clear()
            ' On any failure, every row of puerto is marked disconnected with the exception
            ' message, passed through valida_textbox before it is concatenated into the SQL, and
            ' the message also goes to errors_log.
            dbs.Execute("update puerto set modem_estado = 'False', modem_mensaje = '" & valida_textbox(ex.Message) & "', modem_conectar = 'False'")
            errors_log(ex.Message, "Servicio Receiber - receiber_modem_Serial - conf_puerto")
        End Try

    End Sub

    ''' <summary>
    ''' Takes any enumerable of strings and handles each line inside its own Try, so a failing line
    ''' is skipped and the remaining lines still run.
    ''' </summary>
    Private Sub modem_serial1_DataReceived(valor As Object)
        For Each linea As String In valor
            Try
                ' Answers, plays the handshake and restarts the timers with llamada True and
                ' senial False. This same line also enters the digit branch below because it holds
                ' Chr(16), and there it clears xtra_dig.
                If linea.IndexOf(Chr(16) & "R", 0, linea.Length) > -1 Then


                    answer()
                    handshake_dtmf()

                    tiempo = 0
                    tiempo1 = 0
                    senial = False
                    llamada = True
                End If
                ' Only lines with ~ or Chr(16) are parsed, but every character of such a line goes
                ' through extraedigito; characters that map to an empty string add nothing.
                If (linea.IndexOf("~", 0, linea.Length) > -1 Or linea.IndexOf(Chr(16), 0, linea.Length) > -1) Then
                    If senial = False Then
                        xtra_dig = ""
                    End If
                    For i = 0 To linea.Length - 1

                        xtra_dig &= extraedigito(linea.Substring(i, 1))
                        ' At 16 symbols, a group with 18 at positions 4-5 is rebuilt. For xtra_dig
                        ' 1234181602001305, the trama is 50000001234E602 followed by 00130 and the
                        ' character with code 20. Positions 10-11 and 15 are not copied. Every
                        ' full group is dropped after the check, so the next symbol starts a new
                        ' group.
                        If xtra_dig.Length = 16 Then

                            If xtra_dig.Substring(4, 2) = "18" Then

                                Dim trama As String = "5000000" & xtra_dig.Substring(0, 4)
                                Dim ev As String = xtra_dig.Substring(6, 1)
                                ' Position 6 becomes E for 1 and R for 3; any other symbol is
                                ' copied unchanged.
                                If ev = "1" Then
                                    ev = "E"
                                ElseIf ev = "3" Then
                                    ev = "R"
                                End If
                                trama &= ev
                                Dim cuenta As String = xtra_dig.Substring(7, 3)
                                trama &= cuenta
                                Dim codigo As String = xtra_dig.Substring(12, 3)
                                trama &= "00" & codigo & Char.ConvertFromUtf32(20)

                                ' Stored as the text True or False, read from Tellatra.replica at
                                ' each insert.
                                Dim replica As String = "False"
                                If Tellatra.replica = True Then
                                    replica = "True"
                                End If
                                Try
                                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & trama & "','" & 1 & "','S-MODEM','" & replica & "')")
                                Catch ex1 As Exception
                                    errors_log(ex1.Message, "Servicio Receiber - receiber_modem_Serial - modem_serial1_DataReceived")
                                End Try
                                ' Each rebuilt group blocks the calling thread for one second,
                                ' even when the insert failed and was only logged.
                                Thread.Sleep(1000)
                            End If
                            xtra_dig = ""
                        End If
                        ' Every parsed character restarts both counters and sets senial. The
                        ' HoraSistema timeout therefore runs only across a stretch with no
                        ' characters, and xtra_dig carries over to the next line.
                        tiempo = 0
                        tiempo1 = 0
                        senial = True
                        ' A character that extraedigito maps to b, e or d hangs up and clears
                        ' senial. The rest of the same line is still parsed, and its next
                        ' character sets senial again.
                        If extraedigito(linea.Substring(i, 1)) = "b" Or extraedigito(linea.Substring(i, 1)) = "e" Or extraedigito(linea.Substring(i, 1)) = "d" Then
                            colgar()
                            senial = False
                        End If
                    Next
                End If
            Catch ex As Exception
                Err.Clear()
            End Try

        Next

    End Sub

End Class

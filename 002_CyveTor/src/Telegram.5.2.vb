' Runs an endless polling loop that takes queued Whatsapp rows from whats_msj one per pass, copies
' their fields into an object array, deletes the row and passes the array to envia_msg_whats_api
' on a new thread, so the loop never waits for a send to finish. Each pass also checks network
' availability, counts passes to insert a '@' heartbeat row into the same queue, marks
' control_servicios, then sleeps 500 ms. If an exception escapes the loop, it is logged,
' inicia_telegram starts a fresh background thread on telegram_ini, and this method returns.
Imports CyveTor.Module1
Imports System.Threading
Imports System.Net.Http
Imports System.Web
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Imports System.Object

Partial Public Class Telegram
    Inherits System.ServiceProcess.ServiceBase

    Private Sub whats_api_send()
        Dim rs As ADODB.Recordset = Nothing
        ' Pass counter for the heartbeat, reset whenever a '@' row is consumed or inserted, so a
        ' heartbeat is written only after 50001 passes in a row without one.
        Dim counter As Double = 0
        Try
            While True
                If My.Computer.Network.IsAvailable = True Then
                    Try
                        rs = New ADODB.Recordset
                        ' With limit 1 at most one message is taken per pass, so a backlog of n
                        ' rows needs at least n passes of 500 ms or more.
                        rs.Open("select * from whats_msj where service = 'Whatsapp' limit 1", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs.EOF = False Then
                            Dim id As Double
                            Try
                                id = CDbl(rs.Fields("id").Value.ToString)
                                ' '@' rows are the heartbeat rows inserted below; consuming one
                                ' only deletes it and resets the counter, and Exit Try skips the
                                ' send and goes straight to closing rs.
                                If rs.Fields("cuenta").Value.ToString = "@" Then
                                    dbs.Execute("delete from whats_msj where id = " & id)
                                    counter = 0.0
                                    Exit Try
                                End If
                                ' Array bounds 0 to 14 give 15 slots, of which 0 to 13 are filled;
                                ' the receiving thread reads them by position, so the order must
                                ' not change.
                                Dim Arr_events(14) As Object
                                Arr_events(0) = rs.Fields("tipo").Value.ToString
                                Arr_events(1) = rs.Fields("cuenta").Value.ToString
                                Arr_events(2) = rs.Fields("nom_cuenta").Value.ToString
                                Arr_events(3) = rs.Fields("num_part").Value.ToString
                                Arr_events(4) = rs.Fields("particion").Value.ToString
                                Arr_events(5) = rs.Fields("descripcion").Value.ToString
                                Arr_events(6) = rs.Fields("fecha").Value.ToString
                                Arr_events(7) = rs.Fields("hora").Value.ToString
                                Try
                                    Dim cont As Integer = 0
                                    Dim strong As String = ""


                                    ' Keeps only digit characters of num_sms1, e.g. "+52 (55)
                                    ' 1234-5678" becomes "525512345678"; if the loop throws, the
                                    ' raw trimmed value is used instead.
                                    Dim [long] As Integer = Len(rs.Fields("num_sms1").Value.ToString)
                                    For cont = 1 To [long]
                                        If IsNumeric(Mid(rs.Fields("num_sms1").Value.ToString, cont, 1)) Then
                                            strong = strong & Mid(rs.Fields("num_sms1").Value.ToString, cont, 1)
                                        End If
                                    Next
                                    Arr_events(8) = Trim(strong)
                                Catch ex As Exception
                                    Err.Clear()
                                    Arr_events(8) = Trim(rs.Fields("num_sms1").Value.ToString)
                                End Try
                                Arr_events(9) = rs.Fields("url").Value.ToString
                                Arr_events(10) = rs.Fields("service").Value.ToString

                                Try
                                    ' A null or empty url_cam both become "", so slot 11 is never
                                    ' Nothing or DBNull.
                                    If Not IsDBNull(rs.Fields("url_cam").Value) Then
                                        If rs.Fields("url_cam").Value.ToString <> "" Then
                                            Arr_events(11) = rs.Fields("url_cam").Value.ToString
                                        Else
                                            Arr_events(11) = ""
                                        End If

                                    Else
                                        Arr_events(11) = ""
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    Arr_events(11) = ""
                                End Try
                                ' Slots 12 and 13 come from the shared whats_api_TOKEN and empresa
                                ' values rather than from the row.
                                Arr_events(12) = whats_api_TOKEN
                                Arr_events(13) = empresa

                                ' The row is removed before the send thread starts, so the next
                                ' pass cannot pick up the same message while it is still being
                                ' sent.
                                dbs.Execute("delete from whats_msj where id = '" & id & "'")

                                ' thread_telgr_sends is overwritten on each message; earlier send
                                ' threads keep running, and the array reaches envia_msg_whats_api
                                ' as the thread's start parameter.
                                thread_telgr_sends = New Thread(AddressOf envia_msg_whats_api)
                                thread_telgr_sends.Start(Arr_events)
                            Catch ex As Exception
                                Err.Clear()
                                eventlog_siss.WriteEntry("Error Envio mensaje_whats_api whats_api_ini - whats_api - " & ex.Message)
                            End Try

                        End If
                        If Not rs Is Nothing Then
                            If rs.State > 0 Then
                                rs.Close()
                            End If
                            rs = Nothing
                        End If
                    Catch ex As Exception
                        Err.Clear()
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime(), DateFormat.ShortTime), "whats_api Not Connected whats_api Service, Verify Connections - " & ex.Message)
                    End Try

                Else
                    ' With no network no row is read; whats_cfg is marked estado 'False' with a
                    ' message in the language chosen by idioma, and this repeats every pass until
                    ' the network returns.
                    If idioma = "English" Then
                        dbs.Execute("update whats_cfg set estado = 'False', mensaje_whats_api = 'Not Connected Network Service, Verify Connections'")
                        If carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime(), DateFormat.ShortTime), "whats_api Not Connected Network Service, Verify Connections") Then
                        End If
                    Else
                        dbs.Execute("update whats_cfg set estado = 'False', mensaje_whats_api = 'No Esta Conectado el Servicio de Red, verifique las conexiones'")
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime(), DateFormat.ShortTime), "whats_api No Esta Conectado el Servicio de Red, verifique las conexiones")
                    End If
                End If
                ' Starting from 0, the counter reaches 50001 after 50001 passes, and the next pass
                ' inserts the heartbeat and resets it.
                If counter > 50000.0 Then
                    counter = 0

                    dbs.Execute("insert into whats_msj (cuenta,service)values('@','whatsapp')")
                    If carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime(), DateFormat.ShortTime), "Heartbeat mensaje_whats_api @") Then
                    End If
                Else
                    counter = counter + 1
                End If

                ' If control_servicios has any row, every row gets mensaje_whats_api = 'True';
                ' otherwise a row is inserted. Errors here are swallowed so the loop continues.
                Dim rs_control As New ADODB.Recordset
                Try
                    rs_control.Open("select whats_init from control_servicios", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rs_control.EOF = False Then
                        dbs.Execute("update control_servicios set mensaje_whats_api ='True'")
                    Else
                        dbs.Execute("insert into control_servicios(mensaje_whats_api) value ('True')")
                    End If
                    rs_control.Close()
                    rs_control = Nothing
                Catch ex As Exception
                    Err.Clear()
                    If Not rs_control Is Nothing Then
                        If rs_control.State > 0 Then
                            rs_control.Close()
                        End If
                        rs_control = Nothing
                    End If
                End Try


                ' Sets the polling rate and keeps the loop from spinning on the database.
                Thread.Sleep(500)
            End While
        Catch ex As Exception
            ' Reached only when an exception escapes the loop body; the loop ends here, and any
            ' open recordset is closed before restarting.
            eventlog_siss.WriteEntry("Error Envio mensaje_whats_api mensaje_whats_api - " & ex.Message)
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime(), DateFormat.ShortTime), "Error mensaje_whats_api  - " & ex.Message)
            If Not rs Is Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            Err.Clear()


            Thread.Sleep(500)
            ' The restart runs on a new thread, so this call returns and the current thread ends
            ' instead of nesting deeper on each failure.
            inicia_telegram()
        End Try
    End Sub

    ''' <summary>
    ''' Starts telegram_ini as a background thread, so it does not keep the process alive; if the
    ''' first start throws, one more attempt is made, and a second failure propagates to the caller.
    ''' </summary>
    Private Sub inicia_telegram()
        Try
            thread_ini_telegr = New Thread(AddressOf telegram_ini)
            thread_ini_telegr.IsBackground = True
            thread_ini_telegr.Start()
        Catch ex As Exception
            Err.Clear()
            thread_ini_telegr = New Thread(AddressOf telegram_ini)
            thread_ini_telegr.IsBackground = True
            thread_ini_telegr.Start()
        End Try

    End Sub
End Class

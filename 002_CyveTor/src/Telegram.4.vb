' Polls a queue table of outgoing Telegram messages one row at a time and hands each row to its
' own sender thread. It also keeps a network-status flag, a periodic heartbeat row and a
' service-control flag in the database up to date. telegram_ini runs an endless loop with a 200 ms
' pause between passes, all through the shared dbs connection. For each row it looks up two
' account values through telegram_empresa, or falls back to the shared _TOKEN and empresa, packs
' the fields into a positional array, deletes the row and starts envia_msg_telegram on that array.
' The two small starters launch the WhatsApp init and API-send workers on their own threads.
Imports System.ServiceProcess
Imports System.IO.Ports
Imports System.Threading
Imports System.Web
Imports ADODB
Imports Newtonsoft.Json.Linq
Imports System.Runtime.Serialization.Json

Partial Public Class Telegram
	Inherits System.ServiceProcess.ServiceBase


    ''' <summary>
    ''' The loop never exits by itself; it leaves only through the outer Catch, which logs, waits
    ''' and calls inicia_telegram. cont counts passes since the last heartbeat was inserted or
    ''' consumed.
    ''' </summary>
    Private Sub telegram_ini()
        Dim rec_top As Recordset = Nothing
        Dim cont As Double = 0
        Try
            While 1 = 1
                ' Without a network no queue row is touched; the Else branch marks whats_cfg as
                ' disconnected on every pass, about every 200 ms, until the network returns.
                If My.Computer.Network.IsAvailable = True Then
                    Dim t11 As Double
                    Dim sms_tlgr() As String
                    Try
                        rec_top = New ADODB.Recordset
                        ' "limit 1" with no ORDER BY reads one row per pass in whatever order the
                        ' database returns, so at most one message is dispatched per pass.
                        rec_top.Open("select * from whats_msj where service = 'Telegram' limit 1", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rec_top.EOF = False Then
                            Try
                                t11 = CDbl(rec_top.Fields("id").Value.ToString)
                                ' A cuenta of "@" marks a heartbeat row that this loop inserted
                                ' itself; reading it back shows the queue is being consumed, so it
                                ' is deleted, the pass counter is reset and nothing is sent.
                                If rec_top.Fields("cuenta").Value.ToString = "@" Then
                                    dbs.Execute("delete from whats_msj where id = " & t11)
                                    cont = 0
                                Else
                                    ' A first element of "$@*" from telegram_empresa means no
                                    ' account-specific values, and the code then falls back to the
                                    ' global _TOKEN and empresa.
                                    sms_tlgr = telegram_empresa(rec_top.Fields("cuenta").Value.ToString)
                                    If sms_tlgr(0) <> "$@*" Then
                                        ' ObjTel(14) gives 15 slots, 0 to 14; slots 0 to 13 are
                                        ' filled and slot 14 stays Nothing. Slot position is the
                                        ' only thing telling envia_msg_telegram which value is
                                        ' which, so the order here and in the branch below must
                                        ' stay identical.
                                        Dim ObjTel(14) As Object
                                        ObjTel(0) = rec_top.Fields("tipo").Value.ToString
                                        ObjTel(1) = rec_top.Fields("cuenta").Value.ToString
                                        ObjTel(2) = rec_top.Fields("nom_cuenta").Value.ToString
                                        ObjTel(3) = rec_top.Fields("num_part").Value.ToString
                                        ObjTel(4) = rec_top.Fields("particion").Value.ToString
                                        ObjTel(5) = rec_top.Fields("descripcion").Value.ToString
                                        ObjTel(6) = rec_top.Fields("fecha").Value.ToString
                                        ObjTel(7) = rec_top.Fields("hora").Value.ToString
                                        Try
                                            Dim x_ As Integer = 0
                                            Dim num_ As String = ""
                                            ' Keeps only characters that IsNumeric accepts one at
                                            ' a time, so "(55) 1234-5678" becomes "5512345678"; if
                                            ' anything throws, the trimmed raw value is used
                                            ' instead.
                                            Dim largo_co As Integer = Len(rec_top.Fields("num_sms1").Value.ToString)
                                            For x_ = 1 To largo_co
                                                If IsNumeric(Mid(rec_top.Fields("num_sms1").Value.ToString, x_, 1)) Then
                                                    num_ = num_ & Mid(rec_top.Fields("num_sms1").Value.ToString, x_, 1)
                                                Else
                                                End If
                                            Next
                                            ObjTel(8) = Trim(num_)
                                        Catch ex As Exception
                                            Err.Clear()
                                            ObjTel(8) = Trim(rec_top.Fields("num_sms1").Value.ToString)
                                        End Try
                                        ObjTel(9) = rec_top.Fields("url").Value.ToString
                                        ObjTel(10) = rec_top.Fields("service").Value.ToString
                                        Try
                                            ' A null url_cam and an empty one both become "", so
                                            ' the sender sees a single form for no camera URL.
                                            If IsDBNull(rec_top.Fields("url_cam").Value) = False Then
                                                If rec_top.Fields("url_cam").Value.ToString <> "" Then
                                                    ObjTel(11) = rec_top.Fields("url_cam").Value.ToString
                                                Else
                                                    ObjTel(11) = ""
                                                End If
                                            Else
                                                ObjTel(11) = ""
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                            ObjTel(11) = ""
                                        End Try
                                        ' The account-specific pair from telegram_empresa goes
                                        ' into slots 12 and 13.
                                        ObjTel(12) = sms_tlgr(0)
                                        ObjTel(13) = sms_tlgr(1)
                                        ' The row is deleted before the sender thread starts, so a
                                        ' send that later fails is not picked up again from the
                                        ' queue.
                                        dbs.Execute("delete from whats_msj where id = '" & t11 & "'")
                                        ' Each message gets a new thread; thread_telgr_sends only
                                        ' keeps the latest one while earlier threads keep running.
                                        thread_telgr_sends = New System.Threading.Thread(AddressOf envia_msg_telegram)
                                        thread_telgr_sends.Start(ObjTel)
                                    ElseIf _TOKEN <> "" Then
                                        Dim ObjTel(14) As Object
                                        ObjTel(0) = rec_top.Fields("tipo").Value.ToString
                                        ObjTel(1) = rec_top.Fields("cuenta").Value.ToString
                                        ObjTel(2) = rec_top.Fields("nom_cuenta").Value.ToString
                                        ObjTel(3) = rec_top.Fields("num_part").Value.ToString
                                        ObjTel(4) = rec_top.Fields("particion").Value.ToString
                                        ObjTel(5) = rec_top.Fields("descripcion").Value.ToString
                                        ObjTel(6) = rec_top.Fields("fecha").Value.ToString
                                        ObjTel(7) = rec_top.Fields("hora").Value.ToString
                                        Try
                                            Dim x_ As Integer = 0
                                            Dim num_ As String = ""
                                            Dim largo_co As Integer = Len(rec_top.Fields("num_sms1").Value.ToString)
                                            For x_ = 1 To largo_co
                                                If IsNumeric(Mid(rec_top.Fields("num_sms1").Value.ToString, x_, 1)) Then
                                                    num_ = num_ & Mid(rec_top.Fields("num_sms1").Value.ToString, x_, 1)
                                                Else
                                                End If
                                            Next
                                            ObjTel(8) = Trim(num_)
                                        Catch ex As Exception
                                            Err.Clear()
                                            ObjTel(8) = Trim(rec_top.Fields("num_sms1").Value.ToString)
                                        End Try
                                        ObjTel(9) = rec_top.Fields("url").Value.ToString
                                        ObjTel(10) = rec_top.Fields("service").Value.ToString
                                        Try
                                            If IsDBNull(rec_top.Fields("url_cam").Value) = False Then
                                                If rec_top.Fields("url_cam").Value.ToString <> "" Then
                                                    ObjTel(11) = rec_top.Fields("url_cam").Value.ToString
                                                Else
                                                    ObjTel(11) = ""
                                                End If
                                            Else
                                                ObjTel(11) = ""
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                            ObjTel(11) = ""
                                        End Try
                                        ObjTel(12) = _TOKEN
                                        ObjTel(13) = empresa
                                        dbs.Execute("delete from whats_msj where id = '" & t11 & "'")
                                        thread_telgr_sends = New System.Threading.Thread(AddressOf envia_msg_telegram)
                                        thread_telgr_sends.Start(ObjTel)
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' An error on one row goes to the event log and the loop carries
                                ' on with the next pass.
                                eventlog_siss.WriteEntry("Error Envio mensaje_telgr Telegram_ini - Telegram - " & ex.Message)
                            End Try
                        End If
                        ' The recordset is closed on every pass so the next pass opens a fresh
                        ' one.
                        If rec_top Is Nothing = False Then
                            If rec_top.State > 0 Then rec_top.Close()
                            rec_top = Nothing
                        End If

                    Catch ex As Exception
                        Err.Clear()
                        ' A failure opening the queue is written to the history log through
                        ' carga_hst_db with the date as yyyy-MM-dd and the short time;
                        ' Now.ToUniversalTime.ToLocalTime yields local time again.
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Telegram_ini Not Connected Telegram Service, Verify Connections - " & ex.Message)
                    End Try
                Else
                    ' Any idioma other than "English" gives the Spanish status text, both in
                    ' whats_cfg and in the history log.
                    If idioma = "English" Then
                        dbs.Execute("update whats_cfg set estado = 'False', mensaje_telgr = 'Not Connected Network Service, Verify Connections'")
                        If carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Telegram_ini Not Connected Network Service, Verify Connections") = True Then
                        Else
                        End If
                    Else
                        dbs.Execute("update whats_cfg set estado = 'False', mensaje_telgr = 'No Esta Conectado el Servicio de Red, verifique las conexiones'")
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Telegram_ini No Esta Conectado el Servicio de Red, verifique las conexiones")
                    End If
                End If
                ' After 50001 passes without a consumed heartbeat, which at 200 ms per pass is at
                ' least about 10,000 seconds (roughly 2.8 hours), a '@' row is queued; the branch
                ' above reads it back and resets cont again.
                If cont > 50000 Then
                    cont = 0
                    dbs.Execute("insert into whats_msj (cuenta,service)values('@','Telegram')")
                    If carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Heartbeat Telegram_ini @") = True Then
                    Else
                    End If
                Else
                    cont = cont + 1
                End If
                ' Every pass sets control_servicios.whats_init to 'True', inserting a row when the
                ' table is empty; errors here are swallowed so they never stop the loop.
                Dim rec_ As New Recordset
                Try
                    rec_.Open("select whats_init from control_servicios", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    If rec_.EOF = False Then
                        dbs.Execute("update control_servicios set whats_init ='True'")
                    Else
                        dbs.Execute("insert into control_servicios(whats_init) value ('True')")
                    End If
                    rec_.Close()
                    rec_ = Nothing
                Catch ex As Exception
                    Err.Clear()
                    If rec_ Is Nothing = False Then
                        If rec_.State > 0 Then rec_.Close()
                        rec_ = Nothing
                    End If
                End Try
                ' The 200 ms pause bounds both the dispatch rate and the database polling load.
                System.Threading.Thread.Sleep(200)
            End While
        Catch ex As Exception
            eventlog_siss.WriteEntry("Error Envio mensaje_telgr Telegram_Ini - " & ex.Message)
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Telegram ini - " & ex.Message)
            If rec_top Is Nothing = False Then
                If rec_top.State > 0 Then rec_top.Close()
                rec_top = Nothing
            End If
            Err.Clear()
            ' After the pause inicia_telegram is called from inside this failed call, and
            ' telegram_ini returns only once that call does.
            System.Threading.Thread.Sleep(500)
            inicia_telegram()
        End Try
    End Sub
    ' FIN TELEGRAM EMPRESA --------------------------------------------------------------------------------------------------------------------

    Private Sub indicia_whats()
        ' whats_init runs on a background thread, so it does not keep the process alive on its
        ' own; if creating or starting it throws, one identical retry is made, and an error from
        ' that retry reaches the caller.
        Try
            thread_ini_whats = New System.Threading.Thread(AddressOf whats_init)
            thread_ini_whats.IsBackground = True
            thread_ini_whats.Start()
        Catch ex As Exception
            Err.Clear()
            thread_ini_whats = New System.Threading.Thread(AddressOf whats_init)
            thread_ini_whats.IsBackground = True
            thread_ini_whats.Start()
        End Try
    End Sub
    Private Sub inicia_whats_api()
        Try
            ' whats_api_send runs on a foreground thread because IsBackground is not set, unlike
            ' whats_init above; it uses the same single-retry pattern.
            thread_whats_api = New System.Threading.Thread(AddressOf whats_api_send)
            thread_whats_api.Start()
        Catch ex As Exception
            Err.Clear()
            thread_whats_api = New System.Threading.Thread(AddressOf whats_api_send)
            thread_whats_api.Start()
        End Try
    End Sub
End Class

' Runs a polling loop that takes one pending WhatsApp row at a time from the whats_msj table,
' deletes it, and hands its fields to a new thread for sending. whats_init does the polling: a row
' whose account resolves through whatts_empresa goes to whats_send_emp as a 14-value array, and
' any other row goes to envia_msg_whatsapp_svr with the enabled server strings appended. Both
' paths depend on the fixed slot order of the array, so the builder in whats_init and the reader
' in each sender must change together. The loop also writes a periodic '@' heartbeat row that it
' later deletes itself, refreshes the whats_init flag in control_servicios, and records network
' loss in whats_cfg and the history log.
Imports System.Threading
Imports ADODB
Imports System.ServiceProcess
Imports System.Media
Imports System.Windows.Forms
Imports System.Net.WebRequestMethods
Imports System.Collections.Concurrent
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security

Partial Public Class Telegram
    Inherits ServiceBase

    ''' <summary>
    ''' Polls forever, sleeping at least 200 ms per pass. Each pass either dispatches one row or
    ''' reports that the network is down. s1 to s8 are declared outside the loop, so the server
    ''' choices from an earlier pass stay in effect until a later server-path row overwrites them.
    ''' </summary>
    Private Sub whats_init()
        Dim rs_whats As Recordset = Nothing
        Dim contador As Double = 0
        Dim rs_whats_id As Recordset
        Dim s1 As String = ""
        Dim s2 As String = ""
        Dim s3 As String = ""
        Dim s4 As String = ""
        Dim s5 As String = ""
        Dim s6 As String = ""
        Dim s7 As String = ""
        Dim s8 As String = ""
        Try
            ' The condition 1 converts to True, so the loop only ends when an exception reaches
            ' the outer Catch, which then calls indicia_whats.
            While 1
                If My.Computer.Network.IsAvailable = True Then
                    Try
                        rs_whats = New Recordset
                        ' The limit 1 means only one queued row is handled per pass. The row is
                        ' deleted before its thread starts, so the next pass sees the next row.
                        rs_whats.Open("select * from whats_msj where service = 'Whatsapp' limit 1", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If Not rs_whats.EOF Then
                            Dim id_whats As Double
                            ' The id comes back as text and is converted to Double. A non-numeric
                            ' id throws here and lands in the inner Catch, which logs it without
                            ' deleting the row.
                            id_whats = rs_whats.Fields("id").Value.ToString
                            ' The account '@' marks the heartbeat row inserted further down in
                            ' this loop. Such rows are only removed and are never sent.
                            If rs_whats.Fields("cuenta").Value.ToString = "@" Then
                                dbs.Execute("delete from whats_msj where id = " & id_whats)
                            Else
                                ' whatts_empresa returns at least two strings. The first being
                                ' "$@*" is the signal that the account has no company route, which
                                ' sends the row to the server path instead.
                                Dim numero As String() = whatts_empresa(rs_whats.Fields("cuenta").Value.ToString)
                                If numero(0) <> "$@*" Then
                                    ' The bound 14 gives slots 0 to 14. Only 0 to 13 are filled,
                                    ' and whats_send_emp reads exactly those, with slot 12 as its
                                    ' id and slot 13 as the company label.
                                    Dim arreglo_empresa(14) As Object
                                    arreglo_empresa(0) = rs_whats.Fields("tipo").Value.ToString
                                    arreglo_empresa(1) = rs_whats.Fields("cuenta").Value.ToString
                                    arreglo_empresa(2) = rs_whats.Fields("nom_cuenta").Value.ToString
                                    arreglo_empresa(3) = rs_whats.Fields("num_part").Value.ToString
                                    arreglo_empresa(4) = rs_whats.Fields("particion").Value.ToString
                                    arreglo_empresa(5) = rs_whats.Fields("descripcion").Value.ToString
                                    arreglo_empresa(6) = rs_whats.Fields("fecha").Value.ToString
                                    arreglo_empresa(7) = rs_whats.Fields("hora").Value.ToString
                                    Try
                                        Dim z As Integer = 0
                                        Dim cadena As String = ""
                                        Dim longitud As Integer = 0
                                        ' Keeps only the digit characters of the phone number, one
                                        ' Mid character at a time. For example, "+52 (55) 1234-56"
                                        ' becomes "5255123456". If the scan throws, the trimmed
                                        ' raw value is used instead.
                                        longitud = Len(rs_whats.Fields("num_sms1").Value.ToString)
                                        For z = 1 To longitud
                                            If IsNumeric(Mid(rs_whats.Fields("num_sms1").Value.ToString, z, 1)) Then
                                                cadena = cadena & Mid(rs_whats.Fields("num_sms1").Value.ToString, z, 1)
                                            End If
                                        Next
                                        arreglo_empresa(8) = Trim(cadena)
                                    Catch ex As Exception
                                        Err.Clear()
                                        arreglo_empresa(8) = Trim(rs_whats.Fields("num_sms1").Value.ToString)
                                    End Try
                                    arreglo_empresa(9) = rs_whats.Fields("url").Value.ToString
                                    arreglo_empresa(10) = rs_whats.Fields("service").Value.ToString
                                    ' A DB null or an empty camera URL both become "", so the
                                    ' sender always receives a string in slot 11.
                                    If IsDBNull(rs_whats.Fields("url_cam").Value) = False Then
                                        If rs_whats.Fields("url_cam").Value.ToString <> "" Then
                                            arreglo_empresa(11) = rs_whats.Fields("url_cam").Value.ToString
                                        Else
                                            arreglo_empresa(11) = ""
                                        End If
                                    Else
                                        arreglo_empresa(11) = ""
                                    End If
                                    arreglo_empresa(12) = numero(0)
                                    arreglo_empresa(13) = numero(1)
                                    dbs.Execute("delete from whats_msj where id = '" & id_whats & "'")
                                    ' A new thread is started for each dispatched row. Reassigning
                                    ' the field does not stop a send still running on an earlier
                                    ' thread.
                                    thread_whats_emp = New Thread(AddressOf whats_send_emp)
                                    thread_whats_emp.Start(arreglo_empresa)
                                ElseIf whats_svr <> "" Or whats_svr1 <> "" Or whats_svr2 <> "" Or whats_svr3 <> "" Or whats_svr4 <> "" Or whats_svr5 <> "" Or whats_svr6 <> "" Or whats_svr7 <> "" Then
                                    If verif_whats1 = 1 Or verif_whats2 = 1 Or verif_whats3 = 1 Or verif_whats4 = 1 Or verif_whats5 = 1 Or verif_whats6 = 1 Or verif_whats7 = 1 Or verif_whats8 = 1 Then
                                        ' Each flag selects its matching server string:
                                        ' verif_whats1 maps to whats_svr, verif_whats2 to
                                        ' whats_svr1, and so on up to verif_whats8 and whats_svr7.
                                        ' A flag of 0 blanks the slot, and any other value leaves
                                        ' the slot's previous contents.
                                        If verif_whats1 = 1 Then
                                            s1 = whats_svr
                                        ElseIf verif_whats1 = 0 Then
                                            s1 = ""
                                        End If
                                        If verif_whats2 = 1 Then
                                            s2 = whats_svr1
                                        ElseIf verif_whats2 = 0 Then
                                            s2 = ""
                                        End If
                                        If verif_whats3 = 1 Then
                                            s3 = whats_svr2
                                        ElseIf verif_whats3 = 0 Then
                                            s3 = ""
                                        End If
                                        If verif_whats4 = 1 Then
                                            s4 = whats_svr3
                                        ElseIf verif_whats4 = 0 Then
                                            s4 = ""
                                        End If
                                        If verif_whats5 = 1 Then
                                            s5 = whats_svr4
                                        ElseIf verif_whats5 = 0 Then
                                            s5 = ""
                                        End If
                                        If verif_whats6 = 1 Then
                                            s6 = whats_svr5
                                        ElseIf verif_whats6 = 0 Then
                                            s6 = ""
                                        End If
                                        If verif_whats7 = 1 Then
                                            s7 = whats_svr6
                                        ElseIf verif_whats7 = 0 Then
                                            s7 = ""
                                        End If
                                        If verif_whats8 = 1 Then
                                            s8 = whats_svr7
                                        ElseIf verif_whats8 = 0 Then
                                            s8 = ""
                                        End If
                                        ' The bound 21 gives slots 0 to 21. Slots 0 to 11 hold the
                                        ' same row fields as the company array, and slots 12 to 19
                                        ' carry the eight server strings in order.
                                        Dim arreglo_svr(21) As Object
                                        arreglo_svr(0) = rs_whats.Fields("tipo").Value.ToString
                                        arreglo_svr(1) = rs_whats.Fields("cuenta").Value.ToString
                                        arreglo_svr(2) = rs_whats.Fields("nom_cuenta").Value.ToString
                                        arreglo_svr(3) = rs_whats.Fields("num_part").Value.ToString
                                        arreglo_svr(4) = rs_whats.Fields("particion").Value.ToString
                                        arreglo_svr(5) = rs_whats.Fields("descripcion").Value.ToString
                                        arreglo_svr(6) = rs_whats.Fields("fecha").Value.ToString
                                        arreglo_svr(7) = rs_whats.Fields("hora").Value.ToString
                                        Try
                                            Dim z As Integer = 0
                                            Dim cadena As String = ""
                                            Dim longitud As Integer = 0
                                            longitud = Len(rs_whats.Fields("num_sms1").Value.ToString)
                                            For z = 1 To longitud
                                                If IsNumeric(Mid(rs_whats.Fields("num_sms1").Value.ToString, z, 1)) Then
                                                    cadena = cadena & Mid(rs_whats.Fields("num_sms1").Value.ToString, z, 1)
                                                End If
                                            Next
                                            arreglo_svr(8) = Trim(cadena)
                                        Catch ex As Exception
                                            Err.Clear()
                                            arreglo_svr(8) = Trim(rs_whats.Fields("num_sms1").Value.ToString)
                                        End Try
                                        arreglo_svr(9) = rs_whats.Fields("url").Value.ToString
                                        arreglo_svr(10) = rs_whats.Fields("service").Value.ToString
                                        Try
                                            If IsDBNull(rs_whats.Fields("url_cam").Value) = False Then
                                                If rs_whats.Fields("url_cam").Value.ToString <> "" Then
                                                    arreglo_svr(11) = rs_whats.Fields("url_cam").Value.ToString
                                                Else
                                                    arreglo_svr(11) = ""
                                                End If
                                            Else
                                                arreglo_svr(11) = ""
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                            arreglo_svr(11) = ""
                                        End Try
                                        ' The row is deleted before the server strings are copied
                                        ' in and the thread is started, so a failed send is not
                                        ' retried from the queue.
                                        dbs.Execute("delete from whats_msj where id = '" & id_whats & "'")

                                        arreglo_svr(12) = s1
                                        arreglo_svr(13) = s2
                                        arreglo_svr(14) = s3
                                        arreglo_svr(15) = s4
                                        arreglo_svr(16) = s5
                                        arreglo_svr(17) = s6
                                        arreglo_svr(18) = s7
                                        arreglo_svr(19) = s8

                                        thread_whats_svr = New Thread(AddressOf envia_msg_whatsapp_svr)
                                        thread_whats_svr.Start(arreglo_svr)
                                    End If
                                End If
                                ' The pause shrinks as higher-numbered server strings longer than
                                ' 10 characters are set. Only the highest such slot decides. For
                                ' example, with s1 and s3 set, s3 wins and the loop waits 2600 ms.
                                ' With only s1 set, it waits 8000 ms. Because s1 to s8 persist,
                                ' company-path rows are paced by the last server settings too.
                                If s8.Length > 10 Then
                                    Thread.Sleep(1000)
                                ElseIf s7.Length > 10 Then
                                    Thread.Sleep(1200)
                                ElseIf s6.Length > 10 Then
                                    Thread.Sleep(1300)
                                ElseIf s5.Length > 10 Then
                                    Thread.Sleep(1600)
                                ElseIf s4.Length > 10 Then
                                    Thread.Sleep(2000)
                                ElseIf s3.Length > 10 Then
                                    Thread.Sleep(2600)
                                ElseIf s2.Length > 10 Then
                                    Thread.Sleep(3600)
                                ElseIf s1.Length > 10 Then
                                    Thread.Sleep(8000)
                                End If
                            End If
                        End If
                        ' Closing only when State is above 0 avoids calling Close on a recordset
                        ' that never opened.
                        If rs_whats Is Nothing = False Then
                            If rs_whats.State > 0 Then
                                rs_whats.Close()
                            End If
                            rs_whats = Nothing
                        End If
                    Catch ex As Exception
                        Err.Clear()
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Whats_Ini Not Connected Whats_Ini Service, Verify Connections - " & ex.Message)
                        If rs_whats Is Nothing = False Then
                            If rs_whats.State > 0 Then
                                rs_whats.Close()
                            End If
                            rs_whats = Nothing
                        End If
                    End Try
                Else
                    ' Without a network, the service status in whats_cfg is set to 'False' with a
                    ' message in the configured language, and the same text is logged. This
                    ' repeats on every pass until the network returns.
                    If idioma = "English" Then
                        dbs.Execute("update whats_cfg set estado = 'False', mensaje_whats_ini = 'Whats_Ini Not Connected Network Service, Verify Connections'")
                        If carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Whats_Ini Not Connected Network Service, Verify Connections") = True Then
                        End If
                    Else
                        dbs.Execute("update whats_cfg set estado = 'False', mensaje_whats_ini = 'Whats_Ini No Esta Conectado el Servicio de Red, verifique las conexiones'")
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Whats_Ini No Esta Conectado el Servicio de Red, verifique las conexiones")
                    End If
                End If
                ' Counts passes rather than time. Once the counter exceeds 50000, a '@' heartbeat
                ' row is queued and logged, and the count restarts. With at least 200 ms per pass,
                ' that is at least about 10,000 seconds between heartbeats.
                If contador > 50000 Then
                    dbs.Execute("insert into whats_msj (cuenta,service)values('@','Whatsapp')")
                    carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Heartbeat Whats_Ini @")
                    contador = 0
                Else
                    contador = contador + 1
                End If

                rs_whats_id = New Recordset
                Try
                    ' Marks this loop as alive in control_servicios on every pass. It updates the
                    ' existing row, or inserts one when the table is empty. Failures here are
                    ' swallowed so that they never stop polling.
                    rs_whats_id.Open("select whats_init from control_servicios", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    If Not rs_whats_id.EOF Then
                        dbs.Execute("update control_servicios set whats_init ='True'")
                    Else
                        dbs.Execute("insert into control_servicios(whats_init) value ('True')")
                    End If
                    If rs_whats_id.State > 0 Then
                        rs_whats_id.Close()
                    End If
                    rs_whats_id = Nothing
                Catch ex As Exception
                    Err.Clear()
                    If rs_whats_id Is Nothing = False Then
                        If rs_whats_id.State > 0 Then
                            rs_whats_id.Close()
                        End If
                        rs_whats_id = Nothing
                    End If
                End Try
                Thread.Sleep(200)
            End While
        Catch ex As Exception
            eventlog_siss.WriteEntry("Error Envio mensaje_whats_ini Whats_Ini - " & ex.Message)
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Whats ini - " & ex.Message)
            If rs_whats Is Nothing = False Then
                If rs_whats.State > 0 Then
                    rs_whats.Close()
                End If
                rs_whats = Nothing
            End If
            Err.Clear()
            Thread.Sleep(500)
            indicia_whats()
        End Try
    End Sub
    ''' <summary>
    ''' Runs on its own thread with the 14-value array built by whats_init. Slot 12, taken from
    ''' whatts_empresa's first result, is both the value checked by verifica_whats_emp and the id
    ''' passed on to the send and failure calls.
    ''' </summary>
    Private Sub whats_send_emp(ByVal arreglo As Object())
        Try
            ' Each slot is read with ToString, so a slot left as Nothing throws here, and the
            ' whole send is abandoned in the Catch.
            Dim evento As String = arreglo(0).ToString
            Dim cuenta As String = arreglo(1).ToString
            Dim nombre_cuenta As String = arreglo(2).ToString
            Dim numero_particion As String = arreglo(3).ToString
            Dim particion As String = arreglo(4).ToString
            Dim descripcion As String = arreglo(5).ToString
            Dim fecha As String = arreglo(6).ToString
            Dim hora As String = arreglo(7).ToString
            Dim sms1 As String = arreglo(8).ToString
            Dim url As String = arreglo(9).ToString
            Dim service As String = arreglo(10).ToString
            Dim url_cam As String = arreglo(11).ToString
            Dim id_whats As String = arreglo(12).ToString
            Dim id_emp As String = arreglo(13).ToString

            ' Nothing is sent unless verifica_whats_emp approves this id.
            If verifica_whats_emp(id_whats) = True Then
                Dim efe As String
                Dim acc As String
                Dim dat As String
                Dim tim As String
                Dim accn As String
                Dim par As String
                Dim parn As String
                Dim etipo As String
                ' Only the exact value "English" selects English labels. Any other idioma value
                ' gives the Spanish ones.
                If idioma = "English" Then
                    efe = "Event "
                    acc = " Account "
                    dat = " Date "
                    tim = " Time "
                    accn = " Account Name "
                    par = " Partition "
                    parn = "Partition Number "
                    etipo = " Event TyPe "
                Else
                    efe = "evento "
                    acc = " cuenta "
                    dat = " Fecha "
                    tim = " Hora "
                    accn = " Nombre de cuenta "
                    par = " Partición "
                    parn = " Número de Partición "
                    etipo = " tipo de evento "
                End If

                Dim mensajes As String = ""
                ' An empty number, for example one with no digits left after filtering in
                ' whats_init, skips the send silently.
                If sms1 <> "" Then
                    ' Builds one line of fields separated by semicolons, starting with the company
                    ' label from slot 13 and ending with the event URL. For example, with label
                    ' "E1", English labels and event "ALARM", the text begins "E1 Reporte ; Event
                    ' alarm; ". The event text appears twice: once after the event label and once
                    ' after the event type label.
                    mensajes = id_emp & " Reporte ; " & efe & evento.ToLower() & "; " & dat & fecha & tim & hora & "; " & acc & cuenta & accn & nombre_cuenta.ToLower() & "; " & parn & numero_particion & par & particion.ToLower() & "; " & etipo & evento.ToLower() & "; " & url
                    ' Sends the message as "msg-text" with no attachment. A False result starts
                    ' registra_falla_Whatsapp on its own thread with the same id, so this thread
                    ' does not wait for the failure to be recorded.
                    If send_message_emp(mensajes, sms1, id_whats, "msg-text", "") = False Then
                        thread_regis_fault_whats = New Thread(AddressOf Me.registra_falla_Whatsapp)
                        thread_regis_fault_whats.Start(id_whats)
                    End If
                End If
            End If
        Catch ex As Exception
            eventlog_siss.WriteEntry("Error Envio Whatsapp Th - " & ex.Message)
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error de envio de arreglo - Total - " & ex.Message)
            Err.Clear()
        End Try
    End Sub
End Class

' Drains a database queue of WhatsApp alert rows inside a Windows service. whats_init polls
' whats_msj one row at a time, deletes the row and passes its fields as a positional Object array
' to a new thread. The thread is whats_send_emp when whatts_empresa links the account to a
' company, or envia_msg_whatsapp_svr, given the enabled server strings, otherwise. Each pass also
' advances a heartbeat that enqueues a '@' marker row, marks the service alive in
' control_servicios, and records network loss in whats_cfg. whats_send_emp turns the array into a
' localized text report and sends it, starting registra_falla_Whatsapp when sending fails.
Imports System.Security.Cryptography
Imports System.Web.Script.Serialization

Imports System.ServiceProcess
Imports System.Threading
Imports System.Configuration.Install
Partial Public Class Telegram
    Inherits System.ServiceProcess.ServiceBase


    ''' <summary>
    ''' Runs as a long-lived polling loop. Inner Try blocks log failures and keep looping, and only
    ''' an error outside them reaches the outer Catch, which leaves the loop.
    ''' </summary>
    Private Sub whats_init()

        ' Counts loop passes between heartbeat inserts and resets to 0 after each insert.
        Dim heartbeat As Double = 0
        Dim Recordset_what_srv As ADODB.Recordset
        Dim db_rec_whats As ADODB.Recordset = Nothing
        ' Declared outside the loop, so nuevo_h..nuevo_o keep their values across passes and the
        ' pacing delay further down can use values set on an earlier row.
        Dim nuevo_h As String
        Dim nuevo_i As String
        Dim nuevo_j As String
        Dim nuevo_k As String
        Dim nuevo_l As String
        Dim nuevo_m As String
        Dim nuevo_n As String
        Dim nuevo_o As String
        Try
            ' There is no exit condition, so the loop ends only when an exception reaches the
            ' outer Catch.
            Do While True
                If My.Computer.Network.IsAvailable Then
                    Try
                        db_rec_whats = New ADODB.Recordset
                        ' Reads at most one pending row per pass with no ORDER BY, so the order in
                        ' which queued rows are handled is whatever order the database returns.
                        db_rec_whats.Open("select * from whats_msj where service = 'Whatsapp' limit 1", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If (db_rec_whats.EOF = False) Then
                            Dim id_wh As Double
                            ' Goes through CStr into a Double, so a non-numeric id throws and is
                            ' caught by the inner Catch, which logs it and leaves the row in the
                            ' table.
                            id_wh = CStr(db_rec_whats.Fields("id").Value.ToString)
                            ' A cuenta of "@" marks the heartbeat row this loop inserts itself, so
                            ' the row is only deleted and nothing is sent.
                            If db_rec_whats.Fields("cuenta").Value.ToString = "@" Then
                                dbs.Execute("delete from whats_msj where id = " & id_wh)
                            Else

                                Dim arreglo_empresa_whats As String()
                                Dim array_msg_whats As Object()
                                ' whatts_empresa yields at least two strings, and "$@*" in slot 0
                                ' means no company matched, which routes the row to the server
                                ' branch below.
                                arreglo_empresa_whats = whatts_empresa(db_rec_whats.Fields("cuenta").Value.ToString)
                                If Not arreglo_empresa_whats(0) = "$@*" Then
                                    ' ReDim 14 gives 15 slots, of which 0..13 are filled.
                                    ' whats_send_emp reads these slots by position, so their order
                                    ' must match on both sides.
                                    ReDim array_msg_whats(14)
                                    array_msg_whats(0) = db_rec_whats.Fields("tipo").Value.ToString
                                    array_msg_whats(1) = db_rec_whats.Fields("cuenta").Value.ToString
                                    array_msg_whats(2) = db_rec_whats.Fields("nom_cuenta").Value.ToString
                                    array_msg_whats(3) = db_rec_whats.Fields("num_part").Value.ToString
                                    array_msg_whats(4) = db_rec_whats.Fields("particion").Value.ToString
                                    array_msg_whats(5) = db_rec_whats.Fields("descripcion").Value.ToString
                                    array_msg_whats(6) = db_rec_whats.Fields("fecha").Value.ToString
                                    array_msg_whats(7) = db_rec_whats.Fields("hora").Value.ToString
                                    Try
                                        Dim i As Integer = 0
                                        Dim new_cad As String = ""
                                        ' Keeps only characters IsNumeric accepts one at a time,
                                        ' so "+52 (55) 1234" becomes "52551234".
                                        For i = 1 To Len(db_rec_whats.Fields("num_sms1").Value.ToString)
                                            If IsNumeric(Mid(db_rec_whats.Fields("num_sms1").Value.ToString, i, 1)) Then
                                                new_cad = new_cad & Mid(db_rec_whats.Fields("num_sms1").Value.ToString, i, 1)
                                            End If
                                        Next
                                        array_msg_whats(8) = Trim(new_cad)
                                    Catch ex As Exception
                                        Err.Clear()
                                        array_msg_whats(8) = Trim(db_rec_whats.Fields("num_sms1").Value.ToString)
                                    End Try
                                    array_msg_whats(9) = db_rec_whats.Fields("url").Value.ToString
                                    array_msg_whats(10) = db_rec_whats.Fields("service").Value.ToString
                                    ' Null and empty camera URLs both become "", so consumers
                                    ' never see DBNull in slot 11.
                                    If Not IsDBNull(db_rec_whats.Fields("url_cam").Value) Then
                                        If Not db_rec_whats.Fields("url_cam").Value.ToString = "" Then
                                            array_msg_whats(11) = db_rec_whats.Fields("url_cam").Value.ToString
                                        Else
                                            array_msg_whats(11) = ""
                                        End If
                                    Else
                                        array_msg_whats(11) = ""
                                    End If

                                    array_msg_whats(12) = arreglo_empresa_whats(0)
                                    array_msg_whats(13) = arreglo_empresa_whats(1)
                                    ' The row is removed before the send thread starts, so a later
                                    ' send failure is not retried from the queue. whats_send_emp
                                    ' reports it through registra_falla_Whatsapp instead.
                                    dbs.Execute("delete from whats_msj where id = '" & id_wh & "'")


                                    ' The field keeps only the most recently started thread.
                                    ' Earlier send threads keep running on their own.
                                    thread_whats_emp = New Thread(AddressOf whats_send_emp)
                                    thread_whats_emp.Start(array_msg_whats)

                                Else
                                    ' Needs at least one non-empty server string and at least one
                                    ' flag equal to 1, not necessarily for the same server. If
                                    ' neither holds, the row is not deleted and is read again on
                                    ' the next pass.
                                    If ((Not whats_svr = "" _
                                        Or Not whats_svr1 = "" _
                                        Or Not whats_svr2 = "" _
                                        Or Not whats_svr3 = "" _
                                        Or Not whats_svr4 = "" _
                                        Or Not whats_svr5 = "" _
                                        Or Not whats_svr6 = "" _
                                        Or Not whats_svr7 = "") AndAlso (verif_whats1 = 1 _
                                        Or verif_whats2 = 1 _
                                        Or verif_whats3 = 1 _
                                        Or verif_whats4 = 1 _
                                        Or verif_whats5 = 1 _
                                        Or verif_whats6 = 1 _
                                        Or verif_whats7 = 1 _
                                        Or verif_whats8 = 1)) Then

                                        ' Each flag picks its server: 1 copies the server string,
                                        ' 0 blanks it. Any other flag value leaves the variable as
                                        ' it was from an earlier pass.
                                        If verif_whats1 = 1 Then
                                            nuevo_h = whats_svr
                                        ElseIf verif_whats1 = 0 Then
                                            nuevo_h = ""
                                        End If
                                        If verif_whats2 = 1 Then
                                            nuevo_i = whats_svr1
                                        ElseIf verif_whats2 = 0 Then
                                            nuevo_i = ""
                                        End If
                                        If verif_whats3 = 1 Then
                                            nuevo_j = whats_svr2
                                        ElseIf verif_whats3 = 0 Then
                                            nuevo_j = ""
                                        End If
                                        If verif_whats4 = 1 Then
                                            nuevo_k = whats_svr3
                                        ElseIf verif_whats4 = 0 Then
                                            nuevo_k = ""
                                        End If
                                        If verif_whats5 = 1 Then
                                            nuevo_l = whats_svr4
                                        ElseIf verif_whats5 = 0 Then
                                            nuevo_l = ""
                                        End If
                                        If verif_whats6 = 1 Then
                                            nuevo_m = whats_svr5
                                        ElseIf verif_whats6 = 0 Then
                                            nuevo_m = ""
                                        End If
                                        If verif_whats7 = 1 Then
                                            nuevo_n = whats_svr6
                                        ElseIf verif_whats7 = 0 Then
                                            nuevo_n = ""
                                        End If
                                        If verif_whats8 = 1 Then
                                            nuevo_o = whats_svr7
                                        ElseIf verif_whats8 = 0 Then
                                            nuevo_o = ""
                                        End If


                                        Dim h As Object()
                                        ' 22 slots. Slots 0..11 repeat the company layout, 12..19
                                        ' carry the eight server strings in order, and 20..21 stay
                                        ' unset.
                                        ReDim h(21)
                                        h(0) = db_rec_whats.Fields("tipo").Value.ToString
                                        h(1) = db_rec_whats.Fields("cuenta").Value.ToString
                                        h(2) = db_rec_whats.Fields("nom_cuenta").Value.ToString
                                        h(3) = db_rec_whats.Fields("num_part").Value.ToString
                                        h(4) = db_rec_whats.Fields("particion").Value.ToString
                                        h(5) = db_rec_whats.Fields("descripcion").Value.ToString
                                        h(6) = db_rec_whats.Fields("fecha").Value.ToString
                                        h(7) = db_rec_whats.Fields("hora").Value.ToString
                                        Try
                                            Dim i As Integer = 0
                                            Dim new_cad As String = ""
                                            For i = 1 To Len(db_rec_whats.Fields("num_sms1").Value.ToString)
                                                If IsNumeric(Mid(db_rec_whats.Fields("num_sms1").Value.ToString, i, 1)) Then
                                                    new_cad = new_cad & Mid(db_rec_whats.Fields("num_sms1").Value.ToString, i, 1)
                                                End If
                                            Next
                                            h(8) = Trim(new_cad)
                                        Catch ex As Exception
                                            Err.Clear()
                                            h(8) = Trim(db_rec_whats.Fields("num_sms1").Value.ToString)
                                        End Try
                                        h(9) = db_rec_whats.Fields("url").Value.ToString
                                        h(10) = db_rec_whats.Fields("service").Value.ToString
                                        ' Unlike the company branch, the camera URL read is
                                        ' guarded here, so a failure only blanks slot 11.
                                        Try
                                            If Not IsDBNull(db_rec_whats.Fields("url_cam").Value) Then
                                                If Not db_rec_whats.Fields("url_cam").Value.ToString = "" Then
                                                    h(11) = db_rec_whats.Fields("url_cam").Value.ToString
                                                Else
                                                    h(11) = ""
                                                End If
                                            Else
                                                h(11) = ""
                                            End If
                                        Catch ex As Exception
                                            Err.Clear()
                                            h(11) = ""
                                        End Try

                                        ' Deleted only after slots 0..11 are read, since the row's
                                        ' fields come from the open recordset.
                                        dbs.Execute("delete from whats_msj where id = '" & id_wh & "'")


                                        ' Slot order follows whats_svr through whats_svr7.
                                        h(12) = nuevo_h
                                        h(13) = nuevo_i
                                        h(14) = nuevo_j
                                        h(15) = nuevo_k
                                        h(16) = nuevo_l
                                        h(17) = nuevo_m
                                        h(18) = nuevo_n
                                        h(19) = nuevo_o
                                        thread_whats_svr = New Thread(AddressOf envia_msg_whatsapp_svr)
                                        thread_whats_svr.Start(h)
                                    End If
                                End If

                                ' Sets a delay from the highest-numbered slot whose string is
                                ' longer than 10 characters. If nuevo_o qualifies the wait is 1000
                                ' ms. If only nuevo_h qualifies it is 8000 ms. With none
                                ' qualifying there is no extra wait. This also runs after company
                                ' rows, using whatever values remain from earlier passes.
                                If Len(nuevo_o) > 10 Then
                                    Thread.Sleep(1000)
                                ElseIf Len(nuevo_n) > 10 Then
                                    Thread.Sleep(1200)
                                ElseIf Len(nuevo_m) > 10 Then
                                    Thread.Sleep(1300)
                                ElseIf Len(nuevo_l) > 10 Then
                                    Thread.Sleep(1600)
                                ElseIf Len(nuevo_k) > 10 Then
                                    Thread.Sleep(2000)
                                ElseIf Len(nuevo_j) > 10 Then
                                    Thread.Sleep(2600)
                                ElseIf Len(nuevo_i) > 10 Then
                                    Thread.Sleep(3600)
                                ElseIf Len(nuevo_h) > 10 Then
                                    Thread.Sleep(8000)
                                End If

                            End If


                        End If
                        ' Closes and releases the recordset each pass so the next pass opens a
                        ' fresh one.
                        If db_rec_whats IsNot Nothing Then
                            If db_rec_whats.State > 0 Then db_rec_whats.Close()
                            db_rec_whats = Nothing
                        End If


                    Catch ex As Exception
                        ' Errors from reading or dispatching one row are logged to history and the
                        ' loop continues.
                        Err.Clear()
                        If db_rec_whats IsNot Nothing Then
                            If db_rec_whats.State > 0 Then db_rec_whats.Close()
                            db_rec_whats = Nothing
                        End If
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Whats_Ini Not Connected Whats_Ini Service, Verify Connections - " & ex.Message)
                    End Try

                Else
                    ' When the network is down, whats_cfg is marked inactive with a message in the
                    ' configured language, and the same text goes to history. No row is read.
                    If idioma = "English" Then
                        dbs.Execute("update whats_cfg set estado = 'False', mensaje_whats_ini = 'Whats_Ini Not Connected Network Service, Verify Connections'")


                        If carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Whats_Ini Not Connected Network Service, Verify Connections") Then
                        End If

                    Else
                        dbs.Execute("update whats_cfg set estado = 'False', mensaje_whats_ini = 'Whats_Ini No Esta Conectado el Servicio de Red, verifique las conexiones'")

                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Whats_Ini No Esta Conectado el Servicio de Red, verifique las conexiones")
                    End If
                End If

                ' Fires once the counter exceeds 50000, so the '@' row is queued on the 50001st
                ' pass after a reset. At 200 ms per pass that is at least about 10000 seconds.
                If heartbeat > 50000 Then
                    ' The inserted '@' row is later read and deleted by the branch above, which
                    ' checks that the queue round trip still works.
                    Dbs.Execute("insert into whats_msj (cuenta,service)values('@','Whatsapp')")
                    carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Heartbeat Whats_Ini @")
                    heartbeat = 0
                Else
                    heartbeat = heartbeat + 1
                End If
                ' Marks the service as running in control_servicios, updating the existing row or
                ' inserting one when the table is empty.
                Recordset_what_srv = New ADODB.Recordset
                Try
                    Recordset_what_srv.Open("select whats_init from control_servicios", Dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)


                    If Recordset_what_srv.EOF = False Then
                        Dbs.Execute("update control_servicios set whats_init ='True'")


                    Else
                        Dbs.Execute("insert into control_servicios(whats_init) value ('True')")

                    End If
                    If Recordset_what_srv.State > 0 Then Recordset_what_srv.Close()
                Catch ex As Exception
                    ' Failures here are ignored apart from closing the recordset, so they do not
                    ' stop the loop.
                    Err.Clear()
                    If Recordset_what_srv IsNot Nothing Then
                        If Recordset_what_srv.State > 0 Then Recordset_what_srv.Close()
                        Recordset_what_srv = Nothing
                    End If
                End Try
                ' Base pause between passes, added to any pacing delay above.
                Thread.Sleep(200)
            Loop
        Catch ex As Exception
            ' Logs the error to both the event log and history, then waits 500 ms and calls
            ' indicia_whats.
            eventlog_siss.WriteEntry("Error Envio mensaje_whats_ini Whats_Ini - " & ex.Message)
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Whats ini - " & ex.Message)
            If db_rec_whats IsNot Nothing Then
                If db_rec_whats.State > 0 Then db_rec_whats.Close()
                db_rec_whats = Nothing
            End If
            Err.Clear()
            Thread.Sleep(500)
            indicia_whats()
        End Try

    End Sub

    ''' <summary>
    ''' Consumes the 15-slot array built by whats_init for rows tied to a company and sends one text
    ''' message when the company check passes and a target number exists.
    ''' </summary>
    Private Sub whats_send_emp(ByVal arreglo As Object())
        Try

            Dim tipo As String
            Dim num_acc As String
            Dim nom_acc As String
            Dim num_part As String
            Dim nom_part As String
            Dim descrip As String
            Dim fecha As String
            Dim hora As String
            Dim num_sms As String
            Dim numero_1 As String
            Dim url_cam_sms As String
            Dim service_sms As String
            Dim empresa As String
            Dim cuenta_emp As String


            ' Slots follow whats_init: 0 tipo, 1 cuenta, 2 nom_cuenta, 3 num_part, 4 particion, 5
            ' descripcion, 6 fecha, 7 hora, 8 digits-only number, 9 url.
            tipo = arreglo(0).ToString
            num_acc = arreglo(1).ToString
            nom_acc = arreglo(2).ToString
            num_part = arreglo(3).ToString
            nom_part = arreglo(4).ToString
            descrip = arreglo(5).ToString
            fecha = arreglo(6).ToString
            hora = arreglo(7).ToString
            num_sms = arreglo(8).ToString
            numero_1 = arreglo(9).ToString
            ' In whats_init, slot 10 holds the row's service column and slot 11 its camera URL.
            ' Neither is used in the message below.
            url_cam_sms = arreglo(10).ToString
            service_sms = arreglo(11).ToString
            ' Slots 12 and 13 are the first two strings returned by whatts_empresa.
            empresa = arreglo(12).ToString
            cuenta_emp = arreglo(13).ToString

            ' Nothing is sent unless verifica_whats_emp returns True for this company.
            If verifica_whats_emp(empresa) Then
                Dim nota As String
                Dim cuenta As String
                Dim fecha1 As String
                Dim hora1 As String
                Dim nombre_cuenta As String
                Dim nombre_particon As String
                Dim particion As String
                Dim tipo_evento As String


                ' The label wording follows the global idioma setting. Any value other than
                ' "English" gets Spanish labels.
                If idioma = "English" Then
                    nota = "Event "
                    cuenta = " Account "
                    fecha1 = " Date "
                    hora1 = " Time "
                    nombre_cuenta = " Account Name "
                    nombre_particon = " Partition "
                    particion = "Partition Number "
                    tipo_evento = " Event TyPe "

                Else
                    nota = "evento "
                    cuenta = " cuenta "
                    fecha1 = " Fecha "
                    hora1 = " Hora "
                    nombre_cuenta = " Nombre de cuenta "
                    nombre_particon = " Partición "
                    particion = " Número de Partición "
                    tipo_evento = " tipo de evento "
                End If

                Dim mensaje As String = ""
                ' An empty number, for example when num_sms1 had no digits, means no message is
                ' sent and no failure is recorded.
                If Not num_sms = "" Then


                    ' For example, cuenta_emp "C1" and tipo "ALARM" give "C1 Reporte ; Event
                    ' alarm;  Date …". tipo appears twice, and tipo, account name and partition
                    ' name are lowercased. The url from slot 9 ends the text.
                    mensaje = cuenta_emp & " Reporte ; " & nota & tipo.ToLower & "; " & fecha1 & fecha & hora1 & hora _
                        & "; " & cuenta & num_acc & nombre_cuenta & nom_acc.ToLower _
                        & "; " & particion & num_part & nombre_particon & nom_part.ToLower _
                        & "; " & tipo_evento & tipo.ToLower & "; " & numero_1

                    ' Sends as "msg-text" with an empty final argument. A False result starts
                    ' registra_falla_Whatsapp on its own thread with the company.
                    If Not send_message_emp(mensaje, num_sms, empresa, "msg-text", "") Then

                        thread_regis_fault_whats = New Thread(AddressOf registra_falla_Whatsapp)
                        thread_regis_fault_whats.Start(empresa)
                        Exit Sub
                    End If

                End If


            End If

        Catch ex As Exception
            ' Errors end only this send thread and are logged to the event log and history. The
            ' queue row was already deleted.
            eventlog_siss.WriteEntry("Error Envio Whatsapp Th - " & ex.Message)
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error de envio de arreglo - Total - " & ex.Message)
            Err.Clear()
        End Try
    End Sub
End Class

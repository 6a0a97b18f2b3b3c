' Handles a closing event by writing it to the event history, running the closing side-tasks and
' starting a background notification. The user table is queried for the account and partition, and
' the event is credited to the first row that us_zn1_id accepts for the reporting user code; that
' path then jumps to the recordset close. When no row matches, the checks fail, or that block
' throws, a fallback path logs the same event under the incoming description instead. Each step
' has its own Try, so one failing step is logged and the later steps still run.
Imports System.Threading
Imports ADODB

Partial Module Module2_2

    ''' <summary>
    ''' The array must hold at least 14 slots in the fixed order read below; a shorter array throws
    ''' on the first missing index, which the outer Catch logs before any history is written.
    ''' </summary>
    Private Sub cierre_NT(array_cierre_NT_m2 As Object())

        Dim codigo_SIA_CI_NT_m2 As Object = array_cierre_NT_m2(0)
        Dim num_part As Object = array_cierre_NT_m2(1)
        Dim codigo As Object = array_cierre_NT_m2(2)
        Dim usr_codigo = array_cierre_NT_m2(3)
        Dim partic_sia = array_cierre_NT_m2(4)
        Dim SIA = array_cierre_NT_m2(5)
        Dim descrip = array_cierre_NT_m2(6)
        Dim zona = array_cierre_NT_m2(7)
        Dim particion = array_cierre_NT_m2(8)
        Dim cliente = array_cierre_NT_m2(9)
        Dim zona_id = array_cierre_NT_m2(10)
        Dim ademco_express = array_cierre_NT_m2(11)
        Dim img_imagenes_cam_id = array_cierre_NT_m2(12)
        Dim id_us = array_cierre_NT_m2(13)

        Dim rs_ev As New Recordset

        ' Only slots 0 to 2 are used, and they are passed as empty text into slots 11 to 13 of
        ' each notification array.
        Dim extencion(3) As String

        extencion(0) = ""
        extencion(1) = ""
        extencion(2) = ""

        Try

            ' Val returns 0 for empty or non-numeric text, so a code of "" with id_us = 57 becomes
            ' 57, while a code of "12" is kept.
            If Val(usr_codigo) = 0 And id_us > 0 Then

                usr_codigo = id_us

            End If

            ' Single quotes in the account and partition are doubled before they are placed in the
            ' SQL text, so a value such as O'B reaches the query as O''B.
            rs_ev.Open("select * from usuarios where cuenta_mst = '" & Replace(codigo_SIA_CI_NT_m2 & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            Try

                ' The user lookup runs only when img_imagenes_cam_id is shorter than three
                ' characters and verifica_evento accepts the code and partition; otherwise control
                ' drops to the fallback path below.
                If Len(img_imagenes_cam_id) < 3 Then

                    If verifica_evento(codigo, partic_sia) Then

                        ' The loop advances only when a row does not match; a matching row leaves
                        ' through the GoTo, so at most one user is credited.
                        Do While rs_ev.EOF = False

                            If us_zn1_id(rs_ev.Fields("usr").Value.ToString(), usr_codigo) Then

                                Try

                                    ' pasada_cierre decides the event text: when it is True the
                                    ' fixed late-closing label replaces partic_sia in the fourth
                                    ' history field, otherwise partic_sia is stored.
                                    If pasada_cierre(codigo_SIA_CI_NT_m2, num_part) Then


                                        ' idioma selects which language the fixed texts are
                                        ' written in; the rest of the fields are identical in both
                                        ' calls.
                                        If idioma = "English" Then

                                            hist_dat_id(New String() {codigo_SIA_CI_NT_m2, num_part, codigo, "CLOSING TIME PAST", SIA, rs_ev.Fields("nombre").Value.ToString() & " - (" & usr_codigo & ")", zona, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", zona_id, ademco_express, Nothing})

                                        Else

                                            hist_dat_id(New String() {codigo_SIA_CI_NT_m2, num_part, codigo, "CIERRE PASADO DE HORARIO", SIA, rs_ev.Fields("nombre").Value.ToString() & " - (" & usr_codigo & ")", zona, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", zona_id, ademco_express, Nothing})

                                        End If


                                    Else

                                        If idioma = "English" Then

                                            hist_dat_id(New String() {codigo_SIA_CI_NT_m2, num_part, codigo, partic_sia, SIA, rs_ev.Fields("nombre").Value.ToString() & " - (" & usr_codigo & ")", zona, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", zona_id, ademco_express, Nothing})

                                        Else

                                            hist_dat_id(New String() {codigo_SIA_CI_NT_m2, num_part, codigo, partic_sia, SIA, rs_ev.Fields("nombre").Value.ToString() & " - (" & usr_codigo & ")", zona, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", zona_id, ademco_express, Nothing})

                                        End If


                                    End If


                                Catch ex As Exception

                                    ' A failure in the history write is only logged, so
                                    ' varios_cierre and the notification still run for this user.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 -  Pasada Cierre  - codigo_SIA_CI_NT_m2 -  " & codigo_SIA_CI_NT_m2 & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)

                                End Try

                                Try


                                    varios_cierre(codigo_SIA_CI_NT_m2, num_part, zona, particion)


                                Catch ex As Exception

                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 -  Varios Cierre  - codigo_SIA_CI_NT_m2 -  " & codigo_SIA_CI_NT_m2 & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)

                                End Try
                                ' Slot 6 joins the user's name with the code, e.g. name "Office"
                                ' and code 12 give "Office - (12)"; slot 14 stays Nothing.
                                Dim msg_sms_prog(14) As String
                                msg_sms_prog(0) = codigo_SIA_CI_NT_m2
                                msg_sms_prog(1) = zona
                                msg_sms_prog(2) = particion
                                msg_sms_prog(3) = partic_sia
                                msg_sms_prog(4) = SIA
                                msg_sms_prog(5) = codigo
                                msg_sms_prog(6) = rs_ev.Fields("nombre").Value.ToString() & " - (" & usr_codigo & ")"
                                msg_sms_prog(7) = num_part
                                msg_sms_prog(8) = usr_codigo
                                msg_sms_prog(9) = ""
                                msg_sms_prog(10) = ""
                                msg_sms_prog(11) = extencion(0)
                                msg_sms_prog(12) = extencion(1)
                                msg_sms_prog(13) = extencion(2)

                                ' The shared thread_sms_whats field is overwritten on each call,
                                ' and the array goes in as the thread's start argument, so the
                                ' notifier runs in parallel and this method does not wait for it.
                                thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(msg_sms_prog)

                                ' Skips the fallback block so the event is not logged, processed
                                ' and notified a second time.
                                GoTo cerrar_rs


                            Else

                                ' Without this step the loop would test the same row forever,
                                ' since only a match ends it early.
                                rs_ev.MoveNext()

                            End If

                        Loop

                    End If


                End If

            Catch ex As Exception

                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 -  CierreNT - codigo_SIA_CI_NT_m2 -  " & codigo_SIA_CI_NT_m2 & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)

            End Try


            ' Reached only when no user was credited: no matching row, a skipped lookup, or an
            ' exception in the block above before the GoTo.
            Try


                If pasada_cierre(codigo_SIA_CI_NT_m2, num_part) Then


                    If idioma = "English" Then

                        ' The fallback uses descrip from the incoming array in place of the user's
                        ' name.
                        hist_dat_id(New String() {codigo_SIA_CI_NT_m2, num_part, codigo, "CLOSING TIME PAST", SIA, descrip & " - (" & usr_codigo & ")", zona, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", zona_id, ademco_express, Nothing})

                    Else

                        hist_dat_id(New String() {codigo_SIA_CI_NT_m2, num_part, codigo, "CIERRE PASADO DE HORARIO", SIA, descrip & " - (" & usr_codigo & ")", zona, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", zona_id, ademco_express, Nothing})

                    End If


                Else

                    If idioma = "English" Then

                        hist_dat_id(New String() {codigo_SIA_CI_NT_m2, num_part, codigo, partic_sia, SIA, descrip & " - (" & usr_codigo & ")", zona, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", zona_id, ademco_express, Nothing})

                    Else

                        hist_dat_id(New String() {codigo_SIA_CI_NT_m2, num_part, codigo, partic_sia, SIA, descrip & " - (" & usr_codigo & ")", zona, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", zona_id, ademco_express, Nothing})

                    End If


                End If


            Catch ex As Exception

                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 -  Pasada Cierre 2 - codigo_SIA_CI_NT_m2 -  " & codigo_SIA_CI_NT_m2 & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)

            End Try

            Try


                varios_cierre(codigo_SIA_CI_NT_m2, num_part, zona, particion)

            Catch ex As Exception

                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 -  Varios Cierre 2 - codigo_SIA_CI_NT_m2 -  " & codigo_SIA_CI_NT_m2 & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)

            End Try

            ' Same layout as the per-user notification, with descrip in slot 6, e.g. descrip
            ' "ALARM" and code 12 give "ALARM - (12)".
            Dim msg_sms_prog2(14) As String
            msg_sms_prog2(0) = codigo_SIA_CI_NT_m2
            msg_sms_prog2(1) = zona
            msg_sms_prog2(2) = particion
            msg_sms_prog2(3) = partic_sia
            msg_sms_prog2(4) = SIA
            msg_sms_prog2(5) = codigo
            msg_sms_prog2(6) = descrip & " - (" & usr_codigo & ")"
            msg_sms_prog2(7) = num_part
            msg_sms_prog2(8) = usr_codigo
            msg_sms_prog2(9) = ""
            msg_sms_prog2(10) = ""
            msg_sms_prog2(11) = extencion(0)
            msg_sms_prog2(12) = extencion(1)
            msg_sms_prog2(13) = extencion(2)

            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(msg_sms_prog2)

' Both the matched path and the fallback meet here, so the recordset is closed exactly once on
' success.
cerrar_rs:
            rs_ev.Close()


        Catch ex As Exception

            ' Any error not caught by an inner Try lands here, including a failed query, a failed
            ' close or a thread that cannot start; the recordset is closed only when its State
            ' shows it open and is then released.
            Err.Clear()

            If rs_ev IsNot Nothing Then
                If rs_ev.State > 0 Then
                    rs_ev.Filter = ""
                    rs_ev.Close()
                End If

                rs_ev = Nothing

            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.2 - codigo_SIA_CI_NT_m2 -  " & codigo_SIA_CI_NT_m2 & " - " & zona & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)


        End Try



    End Sub


End Module

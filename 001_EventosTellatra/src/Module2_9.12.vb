Imports System.Net.Mail
Imports System.ServiceProcess
Imports System.Threading
Imports System.Net.Sockets
Imports System.Data.SqlClient
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Net.WebRequestMethods
Partial Module Module2_9
    ''' <summary>
    ''' Records one opening event for an account partition and starts its notification thread. The
    ''' argument must hold at least 15 items in the order unpacked below. A shorter array throws
    ''' here, before the outer Try, so that exception reaches the caller and is not logged.
    ''' </summary>
    Friend Sub apertura_NT(ByVal array_apertura_m9_nt_m9_m9 As Object())

        ' Items keep their Object type and are late-bound in the string joins and comparisons
        ' below. The account code (item 0) and the partition number (item 1) key both the user
        ' query and the after-hours and late checks.
        Dim codigo_SIA_ap_nt_m9 As Object = array_apertura_m9_nt_m9_m9(0)
        Dim num_part_ap_nt_m9 As Object = array_apertura_m9_nt_m9_m9(1)
        Dim id_SIA_ap_nt_m9 As Object = array_apertura_m9_nt_m9_m9(2)
        Dim usuario_m9 As Object = array_apertura_m9_nt_m9_m9(3)
        Dim id_SIA_eve_nt_m9 As Object = array_apertura_m9_nt_m9_m9(4)
        Dim eve_nt_ren_m9 As Object = array_apertura_m9_nt_m9_m9(5)
        Dim descrip_m9 As Object = array_apertura_m9_nt_m9_m9(6)
        Dim cod_protoc_p_m9 As Object = array_apertura_m9_nt_m9_m9(7)
        Dim part_prob_m9 As Object = array_apertura_m9_nt_m9_m9(8)
        Dim zonas_bp_m9 As Object = array_apertura_m9_nt_m9_m9(9)
        Dim nombre_zn9_nt_m9 As Object = array_apertura_m9_nt_m9_m9(10)
        Dim ident_SIA_eve_nt_m9 As Object = array_apertura_m9_nt_m9_m9(11)
        Dim nombre_part_m9 As Object = array_apertura_m9_nt_m9_m9(12)
        ' Only the length of this item is used, as the gate in front of the per-user lookup.
        Dim usuarios_nt_m9 As Object = array_apertura_m9_nt_m9_m9(13)
        ' Item 14 takes the place of the user code when that code reads as zero.
        Dim global_usr_m9 As Object = array_apertura_m9_nt_m9_m9(14)


        ' Opened by the query below and closed at fin_apertura on every normal path, or by the
        ' outer Catch after a failure.
        Dim rs As New ADODB.RecordsetClass
        Dim registrado_ap_nt_m9 As Boolean = False
        ' Declares indexes 0 to 3, but only the first three are filled. They travel as empty
        ' strings in positions 11 to 13 of every notification array.
        Dim array_mail(3) As String
        array_mail(0) = ""
        array_mail(1) = ""
        array_mail(2) = ""
        Try
            ' Val turns a blank or non-numeric user code into 0, so "", "abc" and "0" all take the
            ' global user. For example, usuario "0" with global 12 makes the user 12 in the
            ' history text and the notification. And does not short-circuit, so both sides are
            ' evaluated every time.
            If Val(usuario_m9) = 0 And global_usr_m9 > 0 Then
                usuario_m9 = global_usr_m9
            End If
            ' Single quotes in the account and partition are doubled before they enter the SQL
            ' text, so A'B is sent as 'A''B'.
            rs.Open("select * from usuarios where cuenta_mst = '" & Replace(codigo_SIA_ap_nt_m9 & "", "'", "''") & "' and num_part = '" & Replace(num_part_ap_nt_m9 & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Try
                ' The user list is searched only when item 13 is shorter than three characters.
                ' Len of Nothing is 0, so a missing item also enters. A longer value sends control
                ' straight to the description-based block further down.
                If Len(usuarios_nt_m9) < 3 Then

                    ' When verifica_evento does not return True, the loop is skipped and the block
                    ' after this Try records the event instead.
                    If verifica_evento(id_SIA_ap_nt_m9, id_SIA_eve_nt_m9) = True Then
                        ' Only the first user row that us_zn1_id accepts is used. Its GoTo ends
                        ' the work, so later rows and the description-based block are not reached.
                        Do While rs.EOF = False

                            If us_zn1_id(rs.Fields("usr").Value.ToString, usuario_m9) = True Then

                                ' fuera_apert is tested before pasada_apert, so an opening that
                                ' both would flag is recorded as after-hours. The third branch is
                                ' the plain opening.
                                If fuera_apert(codigo_SIA_ap_nt_m9, num_part_ap_nt_m9) = True Then
                                    If idioma = "English" Then
                                        ' This branch replaces the event text with a fixed label
                                        ' and the event code with "2". The person field joins the
                                        ' row's nombre with the user code, so nombre X and user 12
                                        ' give "X - (12)". Time and date come from the local clock
                                        ' as HH:mm:ss and dd/MM/yyyy.
                                        hist_dat_id(codigo_SIA_ap_nt_m9, num_part_ap_nt_m9, id_SIA_ap_nt_m9, "OPENING AFTER HOURS", "2", rs.Fields("nombre").Value.ToString & " - (" & usuario_m9 & ")", cod_protoc_p_m9, part_prob_m9, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", ident_SIA_eve_nt_m9, nombre_part_m9, Nothing)
                                    Else
                                        hist_dat_id(codigo_SIA_ap_nt_m9, num_part_ap_nt_m9, id_SIA_ap_nt_m9, "APERTURA FUERA DE HORARIO", "2", rs.Fields("nombre").Value.ToString & " - (" & usuario_m9 & ")", cod_protoc_p_m9, part_prob_m9, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", ident_SIA_eve_nt_m9, nombre_part_m9, Nothing)
                                    End If
                                    registrado_ap_nt_m9 = True
                                    ' Runs after the history row is written and before the
                                    ' notification thread starts.
                                    varios_apertura(codigo_SIA_ap_nt_m9, num_part_ap_nt_m9, cod_protoc_p_m9, part_prob_m9)
                                    If idioma = "English" Then
                                        ' thread_sms_whats is a module-level field, so each start
                                        ' overwrites the reference to the previous thread. The
                                        ' thread is never joined, so this method returns while
                                        ' notices may still be going out.
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        ' verifica_group_sms_mail_notify reads the array in this
                                        ' order: account, protocol, partition, event text, event
                                        ' code, item 2, person text, partition number, user, two
                                        ' empty strings, the three empty mail slots, then Nothing.
                                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m9, cod_protoc_p_m9, part_prob_m9, "OPENING AFTER HOURS", "2", id_SIA_ap_nt_m9, rs.Fields("nombre").Value.ToString & " - (" & usuario_m9 & ")", num_part_ap_nt_m9, usuario_m9, "", "", array_mail(0), array_mail(1), array_mail(2), Nothing})
                                    Else
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m9, cod_protoc_p_m9, part_prob_m9, "APERTURA FUERA DE HORARIO", "2", id_SIA_ap_nt_m9, rs.Fields("nombre").Value.ToString & " - (" & usuario_m9 & ")", num_part_ap_nt_m9, usuario_m9, "", "", array_mail(0), array_mail(1), array_mail(2), Nothing})

                                    End If
                                ElseIf pasada_apert(codigo_SIA_ap_nt_m9, num_part_ap_nt_m9) = True Then
                                    If idioma = "English" Then
                                        ' The late branch replaces only the event text and keeps
                                        ' the original event code from item 5.
                                        hist_dat_id(codigo_SIA_ap_nt_m9, num_part_ap_nt_m9, id_SIA_ap_nt_m9, "OPENING HOURS LAST", eve_nt_ren_m9, rs.Fields("nombre").Value.ToString & " - (" & usuario_m9 & ")", cod_protoc_p_m9, part_prob_m9, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", ident_SIA_eve_nt_m9, nombre_part_m9, Nothing)
                                    Else
                                        hist_dat_id(codigo_SIA_ap_nt_m9, num_part_ap_nt_m9, id_SIA_ap_nt_m9, "APERTURA PASADA DE HORARIO", eve_nt_ren_m9, rs.Fields("nombre").Value.ToString & " - (" & usuario_m9 & ")", cod_protoc_p_m9, part_prob_m9, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", ident_SIA_eve_nt_m9, nombre_part_m9, Nothing)
                                    End If
                                    registrado_ap_nt_m9 = True
                                    varios_apertura(codigo_SIA_ap_nt_m9, num_part_ap_nt_m9, cod_protoc_p_m9, part_prob_m9)
                                    If idioma = "English" Then
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m9, cod_protoc_p_m9, part_prob_m9, "OPENING HOURS LAST", eve_nt_ren_m9, id_SIA_ap_nt_m9, rs.Fields("nombre").Value.ToString & " - (" & usuario_m9 & ")", num_part_ap_nt_m9, usuario_m9, "", "", array_mail(0), array_mail(1), array_mail(2), Nothing})
                                    Else
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m9, cod_protoc_p_m9, part_prob_m9, "APERTURA PASADA DE HORARIO", eve_nt_ren_m9, id_SIA_ap_nt_m9, rs.Fields("nombre").Value.ToString & " - (" & usuario_m9 & ")", num_part_ap_nt_m9, usuario_m9, "", "", array_mail(0), array_mail(1), array_mail(2), Nothing})

                                    End If

                                Else
                                    If idioma = "English" Then
                                        ' A plain opening keeps the original event text (item 4)
                                        ' and code (item 5), so only the footer text depends on
                                        ' the language.
                                        hist_dat_id(codigo_SIA_ap_nt_m9, num_part_ap_nt_m9, id_SIA_ap_nt_m9, id_SIA_eve_nt_m9, eve_nt_ren_m9, rs.Fields("nombre").Value.ToString & " - (" & usuario_m9 & ")", cod_protoc_p_m9, part_prob_m9, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", ident_SIA_eve_nt_m9, nombre_part_m9, Nothing)
                                    Else
                                        hist_dat_id(codigo_SIA_ap_nt_m9, num_part_ap_nt_m9, id_SIA_ap_nt_m9, id_SIA_eve_nt_m9, eve_nt_ren_m9, rs.Fields("nombre").Value.ToString & " - (" & usuario_m9 & ")", cod_protoc_p_m9, part_prob_m9, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", ident_SIA_eve_nt_m9, nombre_part_m9, Nothing)
                                    End If
                                    registrado_ap_nt_m9 = True
                                    varios_apertura(codigo_SIA_ap_nt_m9, num_part_ap_nt_m9, cod_protoc_p_m9, part_prob_m9)
                                    ' No fixed label goes into this array, so one thread start
                                    ' serves both languages.
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m9, cod_protoc_p_m9, part_prob_m9, id_SIA_eve_nt_m9, eve_nt_ren_m9, id_SIA_ap_nt_m9, rs.Fields("nombre").Value.ToString & " - (" & usuario_m9 & ")", num_part_ap_nt_m9, usuario_m9, "", "", array_mail(0), array_mail(1), array_mail(2), Nothing})

                                End If
                                ' Jumps past the description-based block so this path records
                                ' once. rs is still closed at fin_apertura.
                                GoTo fin_apertura
                            End If

                            ' If no row is accepted, the loop ends at EOF and control continues
                            ' into the description-based block.
                            rs.MoveNext()
                        Loop
                    End If
                End If
            Catch ex As Exception
                ' Err.Clear resets the VB Err object. The log line carries the account, protocol,
                ' partition and description. After this, unless the history entry was already
                ' written, control continues into the description-based block below.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - AperturaNT - codigo_SIA_ap_nt_m9 - " & codigo_SIA_ap_nt_m9 & " - " & cod_protoc_p_m9 & " num_part: " & num_part_ap_nt_m9 & " codigo: " & id_SIA_ap_nt_m9 & " particion:" & part_prob_m9 & " descrip: " & descrip_m9)
                If registrado_ap_nt_m9 Then GoTo fin_apertura

            End Try
            ' Reached in four cases: the lookup was skipped, verifica_evento refused the event, no
            ' user matched, or the lookup threw before the history entry was written. It repeats
            ' the same three-way choice with descrip_m9 in place of the user's nombre.
            Try
                ' Same precedence as the per-user path: after-hours first, then late, then plain.
                If fuera_apert(codigo_SIA_ap_nt_m9, num_part_ap_nt_m9) = True Then
                    If idioma = "English" Then
                        ' Here the person text is item 6 plus the user code, so description D with
                        ' user 12 gives "D - (12)".
                        hist_dat_id(codigo_SIA_ap_nt_m9, num_part_ap_nt_m9, id_SIA_ap_nt_m9, "OPENING AFTER HOURS", "2", descrip_m9 & " - (" & usuario_m9 & ")", cod_protoc_p_m9, part_prob_m9, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", ident_SIA_eve_nt_m9, nombre_part_m9, Nothing)
                    Else
                        hist_dat_id(codigo_SIA_ap_nt_m9, num_part_ap_nt_m9, id_SIA_ap_nt_m9, "APERTURA FUERA DE HORARIO", "2", descrip_m9 & " - (" & usuario_m9 & ")", cod_protoc_p_m9, part_prob_m9, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", ident_SIA_eve_nt_m9, nombre_part_m9, Nothing)

                    End If
                    varios_apertura(codigo_SIA_ap_nt_m9, num_part_ap_nt_m9, cod_protoc_p_m9, part_prob_m9)
                    If idioma = "English" Then
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        ' Same array layout as the per-user path. Only the person text in position
                        ' 6 differs.
                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m9, cod_protoc_p_m9, part_prob_m9, "OPENING AFTER HOURS", "2", id_SIA_ap_nt_m9, descrip_m9 & " - (" & usuario_m9 & ")", num_part_ap_nt_m9, usuario_m9, "", "", array_mail(0), array_mail(1), array_mail(2), Nothing})
                    Else
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m9, cod_protoc_p_m9, part_prob_m9, "APERTURA FUERA DE HORARIO", "2", id_SIA_ap_nt_m9, descrip_m9 & " - (" & usuario_m9 & ")", num_part_ap_nt_m9, usuario_m9, "", "", array_mail(0), array_mail(1), array_mail(2), Nothing})
                    End If
                ElseIf pasada_apert(codigo_SIA_ap_nt_m9, num_part_ap_nt_m9) = True Then
                    If idioma = "English" Then
                        ' As in the per-user path, the late branch replaces only the event text
                        ' and keeps the event code from item 5.
                        hist_dat_id(codigo_SIA_ap_nt_m9, num_part_ap_nt_m9, id_SIA_ap_nt_m9, "OPENING HOURS LAST", eve_nt_ren_m9, descrip_m9 & " - (" & usuario_m9 & ")", cod_protoc_p_m9, part_prob_m9, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", ident_SIA_eve_nt_m9, nombre_part_m9, Nothing)
                    Else
                        hist_dat_id(codigo_SIA_ap_nt_m9, num_part_ap_nt_m9, id_SIA_ap_nt_m9, "APERTURA PASADA DE HORARIO", eve_nt_ren_m9, descrip_m9 & " - (" & usuario_m9 & ")", cod_protoc_p_m9, part_prob_m9, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", ident_SIA_eve_nt_m9, nombre_part_m9, Nothing)
                    End If
                    varios_apertura(codigo_SIA_ap_nt_m9, num_part_ap_nt_m9, cod_protoc_p_m9, part_prob_m9)
                    If idioma = "English" Then
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m9, cod_protoc_p_m9, part_prob_m9, "OPENING HOURS LAST", eve_nt_ren_m9, id_SIA_ap_nt_m9, descrip_m9 & " - (" & usuario_m9 & ")", num_part_ap_nt_m9, usuario_m9, "", "", array_mail(0), array_mail(1), array_mail(2), Nothing})
                    Else
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m9, cod_protoc_p_m9, part_prob_m9, "APERTURA PASADA DE HORARIO", eve_nt_ren_m9, id_SIA_ap_nt_m9, descrip_m9 & " - (" & usuario_m9 & ")", num_part_ap_nt_m9, usuario_m9, "", "", array_mail(0), array_mail(1), array_mail(2), Nothing})
                    End If

                Else
                    ' The plain opening again passes items 4 and 5 through unchanged.
                    If idioma = "English" Then
                        hist_dat_id(codigo_SIA_ap_nt_m9, num_part_ap_nt_m9, id_SIA_ap_nt_m9, id_SIA_eve_nt_m9, eve_nt_ren_m9, descrip_m9 & " - (" & usuario_m9 & ")", cod_protoc_p_m9, part_prob_m9, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", ident_SIA_eve_nt_m9, nombre_part_m9, Nothing)
                    Else
                        hist_dat_id(codigo_SIA_ap_nt_m9, num_part_ap_nt_m9, id_SIA_ap_nt_m9, id_SIA_eve_nt_m9, eve_nt_ren_m9, descrip_m9 & " - (" & usuario_m9 & ")", cod_protoc_p_m9, part_prob_m9, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", ident_SIA_eve_nt_m9, nombre_part_m9, Nothing)
                    End If
                    varios_apertura(codigo_SIA_ap_nt_m9, num_part_ap_nt_m9, cod_protoc_p_m9, part_prob_m9)
                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                    ' One thread start covers both languages because no fixed label is sent.
                    thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m9, cod_protoc_p_m9, part_prob_m9, id_SIA_eve_nt_m9, eve_nt_ren_m9, id_SIA_ap_nt_m9, descrip_m9 & " - (" & usuario_m9 & ")", num_part_ap_nt_m9, usuario_m9, "", "", array_mail(0), array_mail(1), array_mail(2), Nothing})


                End If
            Catch ex As Exception
                Err.Clear()
                ' The "Fuera Apert" tag separates failures in this block from failures in the user
                ' lookup.
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - AperturaNT - Fuera Apert " & codigo_SIA_ap_nt_m9 & " - " & cod_protoc_p_m9 & " num_part: " & num_part_ap_nt_m9 & " codigo: " & id_SIA_ap_nt_m9 & " particion:" & part_prob_m9 & " descrip: " & descrip_m9)

            End Try
' Both the matched-user GoTo and the end of the description-based block arrive here, so rs is
' closed on every path that reaches this label.
fin_apertura:
            ' A failure here or in the query lands in the outer Catch below.
            rs.Close()
        Catch ex As Exception
            Err.Clear()
            If rs IsNot Nothing Then
                ' State above 0 means the recordset is still open (0 is closed), so Close is only
                ' tried on an open recordset. Its filter is cleared first.
                If rs.State > 0 Then
                    rs.Filter = ""
                    rs.Close()
                End If
                ' Drops the reference whether or not a close was needed.
                rs = Nothing
            End If
            ' This entry has no stage tag, which marks failures outside the two inner blocks, such
            ' as the query or the final Close.
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - AperturaNT - " & codigo_SIA_ap_nt_m9 & " - " & cod_protoc_p_m9 & " num_part: " & num_part_ap_nt_m9 & " codigo: " & id_SIA_ap_nt_m9 & " particion:" & part_prob_m9 & " descrip: " & descrip_m9)


        End Try

    End Sub

End Module

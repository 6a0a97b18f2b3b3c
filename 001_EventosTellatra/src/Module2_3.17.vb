' Handles incoming call events for alarm accounts. It resolves the account's station and
' normalises the partition number, then routes the event one of three ways. For an account listed
' in deshabilitada, it records an "account disabled" history entry on a background thread. When
' the station appears in deshabilita_est, it writes the call straight to history. Otherwise it
' queues the call through temp_dat_id_m3. Every step reads through the shared ADODB connection dbs
' and the shared language setting idioma, and failures go to errors_log. A separate helper answers
' whether a four-letter code belongs to a fixed set of report codes.
Imports System.ServiceProcess
Imports System.Threading
Imports ADODB
Imports System.Windows.Forms.MessageBox


Partial Module Module2_3

    ''' <summary>
    ''' Holds only the most recently started worker thread; event_call replaces it on each
    ''' disabled-account event, and nothing here joins or waits on it.
    ''' </summary>
    Dim thread_evento_m3 As Threading.Thread

    ''' <summary>
    ''' Thread body for disabled accounts. It records one history entry with type "9", then restamps
    ''' the partition's autotest row when that row is not synchronous; each of the two steps has its
    ''' own Try.
    ''' </summary>
    Private Sub cuenta_desh(ByVal array_desh_m3() As Object)
        ' Positions 0 to 6 follow the order event_call builds; the two trailing Nothing entries it
        ' appends are never read.
        Dim cta_desh_m3 As Object = array_desh_m3(0)
        Dim part_desh_m3 As Object = array_desh_m3(1)
        Dim cod_desh_m3 As Object = array_desh_m3(2)
        Dim usz_desh_m3 As Object = array_desh_m3(3)
        Dim canal_desh_m3 As Object = array_desh_m3(4)
        Dim receptor_desh_m3 As Object = array_desh_m3(5)
        Dim linea_desh_m3 As Object = array_desh_m3(6)
        Dim rs3_desh_m3 As New ADODB.Recordset
        Dim rs4_desh_m3 As New ADODB.Recordset

        Try

            Try

                ' The account is quote-escaped but the partition is concatenated as given, so it
                ' only matches rows whose num_part uses the same three-digit form event_call
                ' produces, such as "001".
                rs3_desh_m3.Open("select * from particiones where cuenta_mst = '" & Replace(CStr(cta_desh_m3), "'", "''") & "' and num_part = '" & part_desh_m3 & "'", dbs, _
                                 ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs3_desh_m3.EOF Then

                    ' The history entry takes the account, partition and code, a description and
                    ' type "9", the account and partition names, the local time as HH:mm:ss, the
                    ' date as dd/MM/yyyy, the operator text, then the receiver and line.
                    If idioma = "English" Then
                        hist_dat_id({cta_desh_m3, part_desh_m3, cod_desh_m3, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", _
                                        rs3_desh_m3.Fields("nom_cuenta").Value.ToString, rs3_desh_m3.Fields("particion").Value.ToString, _
                                        Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", _
                                        receptor_desh_m3, linea_desh_m3, Nothing, Nothing})
                    Else
                        hist_dat_id({cta_desh_m3, part_desh_m3, cod_desh_m3, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", _
                                        rs3_desh_m3.Fields("nom_cuenta").Value.ToString, rs3_desh_m3.Fields("particion").Value.ToString, _
                                        Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", _
                                        receptor_desh_m3, linea_desh_m3, Nothing, Nothing})
                    End If

                Else

                    ' With no partition row there are no names to show, so a localised placeholder
                    ' fills both name positions.
                    If idioma = "English" Then
                        hist_dat_id({cta_desh_m3, part_desh_m3, cod_desh_m3, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", _
                                        "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System", _
                                        receptor_desh_m3, linea_desh_m3, Nothing, Nothing})
                    Else
                        hist_dat_id({cta_desh_m3, part_desh_m3, cod_desh_m3, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", _
                                        "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema", _
                                        receptor_desh_m3, linea_desh_m3, Nothing, Nothing})
                    End If

                End If

                rs3_desh_m3.Close()
                rs3_desh_m3 = Nothing

            Catch ex As Exception
                ' A failure here is logged and the Try ends, so the autotest update below still
                ' runs for the same event.
                Err.Clear()
                If rs3_desh_m3 IsNot Nothing AndAlso rs3_desh_m3.State > 0 Then rs3_desh_m3.Close()
                Call errors_log(ex.Message, "Servicio Eventos - Module2.3 - particiones cuenta_desh -  " & cta_desh_m3 & " num_part: " & part_desh_m3 & " codigo: " & cod_desh_m3)
                eventlog_control.WriteEntry("Module2.3 - particiones cuenta_desh " & cod_desh_m3)
            End Try
            Try

                ' Looks up the autotest row for the same account and partition that the history
                ' entry used.
                rs4_desh_m3.Open("select * from autotest where cuenta_mst = '" & Replace(CStr(cta_desh_m3), "'", "''") & "' and num_part = '" & part_desh_m3 & "'", dbs, _
                                 ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs4_desh_m3.EOF Then

                    ' Only a non-null sincronico whose text is exactly "False" triggers the
                    ' update; "True", any other text and DBNull leave the row untouched.
                    If Not IsDBNull(rs4_desh_m3.Fields("sincronico").Value) Then
                        If rs4_desh_m3.Fields("sincronico").Value.ToString = "False" Then
                            ' Sets temp1 to '0' and stamps hor_ini and fecha with the current
                            ' local time and date, in the same formats the history entries use.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & _
                                                Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & Replace(CStr(cta_desh_m3), "'", "''") & "' and num_part = '" & part_desh_m3 & "'")
                        End If
                    End If

                End If

                rs4_desh_m3.Close()
                rs4_desh_m3 = Nothing

            Catch ex As Exception
                Err.Clear()
                If rs4_desh_m3 IsNot Nothing AndAlso rs4_desh_m3.State > 0 Then rs4_desh_m3.Close()
                Call errors_log(ex.Message, "Servicio Eventos - Module2.3 - autotest cuenta_desh -  " & cta_desh_m3 & " num_part: " & part_desh_m3 & " codigo: " & cod_desh_m3)
                eventlog_control.WriteEntry("Module2.3 - autotest cuenta_desh " & cod_desh_m3)
            End Try

        Catch ex As Exception

            ' Closes whichever recordset is still open before logging, so a recordset is never
            ' left open when an exception escapes either step.
            Err.Clear()

            If Not rs3_desh_m3 Is Nothing Then
                If rs3_desh_m3.State > 0 Then
                    rs3_desh_m3.Close()
                End If
                rs3_desh_m3 = Nothing
            End If

            If Not rs4_desh_m3 Is Nothing Then
                If rs4_desh_m3.State > 0 Then
                    rs4_desh_m3.Close()
                End If
                rs4_desh_m3 = Nothing
            End If

            Call errors_log(ex.Message, "Servicio Eventos - Module2.3 - cuenta_desh -  " & cta_desh_m3 & " num_part: " & part_desh_m3 & " codigo: " & cod_desh_m3)
            eventlog_control.WriteEntry("Module2.3 - cuenta_desh " & cod_desh_m3)
        End Try

    End Sub

    ''' <summary>
    ''' Entry point for a call event. The station is resolved first, then the partition is
    ''' normalised, then the disabled list is checked; only after that does the particiones lookup
    ''' pick event type "3" or "8" and the history-versus-queue route.
    ''' </summary>
    Friend Function event_call(ByVal cuenta_evt_call0 As String, ByVal num_part_evt_call0 As String, _
                                ByVal codigo_evt_call0 As String, ByVal us_zn_evt_call0 As String, ByVal canal_evt_call0 As String, _
                                ByVal receptor_evt_call0 As String, ByVal linea_evt_call0 As String) As Boolean
        Dim estacion_evt_call0 As String
        Dim n_part_evt_call0 As Integer
        Dim rs1_evt_call0 As New ADODB.Recordset
        Dim rs2_evt_call0 As New ADODB.Recordset
        Dim rs3_evt_call0 As New ADODB.Recordset
        Dim rs4_evt_call0 As ADODB.RecordsetClass = Nothing
        Dim rs4_evt2_call0 As ADODB.RecordsetClass = Nothing

        Try

            ' Reads the account's station; an account with no cliente row falls back to station
            ' "0".
            rs1_evt_call0.Open("select cuenta,estacion from cliente where cuenta = '" & Replace(cuenta_evt_call0, "'", "''") & "'", dbs, _
                               ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs1_evt_call0.EOF Then

                ' Uses both tests with And, so both always run; a null value still ends up as
                ' station "0" in the Else branch.
                If Not IsDBNull(rs1_evt_call0.Fields("estacion").Value) And rs1_evt_call0.Fields("estacion").Value.ToString <> "" Then

                    Dim rs_evt_call0 As New ADODB.RecordsetClass
                    ' The station value is placed unquoted in a numeric comparison, so non-numeric
                    ' text makes the query fail and the outer Catch logs the event.
                    rs_evt_call0.Open("select * from estaciones where numero = " & rs1_evt_call0.Fields("estacion").Value.ToString, dbs, _
                                      ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    ' Keeps the cliente station only when estaciones has a row with that number;
                    ' an unknown station becomes "0".
                    If rs_evt_call0.EOF Then
                        estacion_evt_call0 = "0"
                    Else
                        estacion_evt_call0 = rs1_evt_call0.Fields("estacion").Value.ToString
                    End If
                    rs_evt_call0.Close()

                Else
                    estacion_evt_call0 = "0"
                End If

            Else
                estacion_evt_call0 = "0"
            End If

            rs1_evt_call0.Close()

            ' A non-numeric partition throws here and goes to the Catch. Partition 0 is treated as
            ' 1, and the result is padded to three digits: "0" becomes "001" and "12" becomes
            ' "012".
            n_part_evt_call0 = CInt(num_part_evt_call0)
            If n_part_evt_call0 = 0 Then
                n_part_evt_call0 = 1
            End If
            num_part_evt_call0 = Format(n_part_evt_call0, "000")

            ' Disabled accounts take a separate path; once the worker thread starts, no partition
            ' or station handling is done for this event.
            rs2_evt_call0.Open("select cuenta_mst from deshabilitada where cuenta_mst ='" & Replace(cuenta_evt_call0, "'", "''") & "'", dbs, _
                               ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs2_evt_call0.EOF Then
                ' The String array is passed to the Object() parameter through array covariance,
                ' and cuenta_desh reads its first seven positions.
                Dim array_deshabilitada() As String = {cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, us_zn_evt_call0, canal_evt_call0, _
                                                       receptor_evt_call0, linea_evt_call0, Nothing, Nothing}
                ' Each disabled-account event starts its own thread, so the database work does not
                ' block the caller; several of these threads can run at once.
                thread_evento_m3 = New Threading.Thread(AddressOf cuenta_desh)
                thread_evento_m3.Start(array_deshabilitada)
                ' The recordset is closed before Exit Function, because the shared close below is
                ' skipped on this path.
                rs2_evt_call0.Close()
                Exit Function
            End If
            rs2_evt_call0.Close()

            ' Whether a partition row exists decides the event type: "3" with placeholder names
            ' when it is missing, "8" with the stored account and partition names when it is
            ' found.
            rs3_evt_call0.Open("select cuenta_mst,nom_cuenta,num_part,particion from particiones where cuenta_mst ='" & Replace(cuenta_evt_call0, "'", "''") & _
                               "' and num_part = '" & num_part_evt_call0 & "'", dbs, _
                               ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs3_evt_call0.EOF Then

                rs4_evt2_call0 = New ADODB.RecordsetClass
                ' Checks whether the resolved station is listed in deshabilita_est; station "0" is
                ' looked up like any other value.
                rs4_evt2_call0.Open("select * from deshabilita_est where numero = '" & estacion_evt_call0 & "'", dbs, _
                                    ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' An unlisted station sends the call to temp_dat_id_m3; a listed station records
                ' it directly in history, with an operator note that no handling was selected.
                If rs4_evt2_call0.EOF Then

                    If idioma = "English" Then
                        ' The queued description joins the code and channel, so code "E130" on
                        ' channel "2" becomes "E130 - (2)"; the remaining positions carry the
                        ' partition, the station, two empty strings, the receiver and the line.
                        Call temp_dat_id_m3({cuenta_evt_call0, "NO FOUND", "NO FOUND", "DETECTION PHONE", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", _
                                            "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_evt_call0, "", "", receptor_evt_call0, _
                                            linea_evt_call0, "", Nothing})
                    Else
                        Call temp_dat_id_m3({cuenta_evt_call0, "NO ENCONTRADO", "NO ENCONTRADO", "DETECCION TELEFONICA", "3", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", _
                                            "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_evt_call0, "", "", receptor_evt_call0, _
                                            linea_evt_call0, "", Nothing})
                    End If

                Else

                    If idioma = "English" Then
                        ' The history entry uses the same layout as in cuenta_desh, with type "3"
                        ' and the operator text marking that no handling procedure was chosen.
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "3", "CALL ID - " & codigo_evt_call0, _
                            "NO FOUND", "NO FOUND", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), _
                            "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing, Nothing})
                    Else
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "3", "CALL ID - " & codigo_evt_call0, _
                            "NO ENCONTRADO", "NO ENCONTRADO", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), _
                            "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing, Nothing})
                    End If

                End If
                rs4_evt2_call0.Close()

            Else

                ' A separate recordset variable serves this branch so the Catch can close
                ' whichever branch's recordset was opened.
                rs4_evt_call0 = New ADODB.RecordsetClass
                rs4_evt_call0.Open("select * from deshabilita_est where numero = '" & estacion_evt_call0 & "'", dbs, _
                                   ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs4_evt_call0.EOF Then

                    If idioma = "English" Then
                        ' The account and partition names come from the particiones row found
                        ' above, which stays open until both branches finish.
                        Call temp_dat_id_m3({cuenta_evt_call0, rs3_evt_call0.Fields("nom_cuenta").Value.ToString, rs3_evt_call0.Fields("particion").Value.ToString, _
                                          "DETECTION PHONE", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", _
                                          "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_evt_call0, "", "", receptor_evt_call0, _
                                          linea_evt_call0, "", Nothing})
                    Else
                        Call temp_dat_id_m3({cuenta_evt_call0, rs3_evt_call0.Fields("nom_cuenta").Value.ToString, rs3_evt_call0.Fields("particion").Value.ToString, _
                                          "DETECCION TELEFONICA", "8", codigo_evt_call0 & " - (" & canal_evt_call0 & ")", _
                                          "CALL ID - " & codigo_evt_call0, num_part_evt_call0, estacion_evt_call0, "", "", receptor_evt_call0, _
                                          linea_evt_call0, "", Nothing})
                    End If

                Else

                    If idioma = "English" Then
                        ' Same direct-history path as for a missing partition, but with type "8"
                        ' and the real names from particiones.
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECTION PHONE", "8", "CALL ID - " & codigo_evt_call0, _
                            rs3_evt_call0.Fields("nom_cuenta").Value.ToString, rs3_evt_call0.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), _
                            "Automatic Dispatch System - No Procedure Selected Event", receptor_evt_call0, linea_evt_call0, Nothing, Nothing})
                    Else
                        hist_dat_id({cuenta_evt_call0, num_part_evt_call0, codigo_evt_call0, "DETECCION TELEFONICA", "8", "CALL ID - " & codigo_evt_call0, _
                            rs3_evt_call0.Fields("nom_cuenta").Value.ToString, rs3_evt_call0.Fields("particion").Value.ToString, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), _
                            "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_evt_call0, linea_evt_call0, Nothing, Nothing})
                    End If

                End If
                rs4_evt_call0.Close()

            End If
            rs3_evt_call0.Close()

        Catch ex As Exception

            ' Closes every recordset still open and logs the account, partition and code. The
            ' partition is logged in whatever form it had when the error occurred, raw or already
            ' padded.
            Err.Clear()
            If rs4_evt_call0 IsNot Nothing AndAlso rs4_evt_call0.State > 0 Then rs4_evt_call0.Close()
            If rs4_evt2_call0 IsNot Nothing AndAlso rs4_evt2_call0.State > 0 Then rs4_evt2_call0.Close()

            If Not rs2_evt_call0 Is Nothing Then
                If rs2_evt_call0.State > 0 Then
                    rs2_evt_call0.Close()
                End If
                rs2_evt_call0 = Nothing
            End If

            If Not rs3_evt_call0 Is Nothing Then
                If rs3_evt_call0.State > 0 Then
                    rs3_evt_call0.Close()
                End If
                rs3_evt_call0 = Nothing
            End If

            If Not rs1_evt_call0 Is Nothing Then
                If rs1_evt_call0.State > 0 Then
                    rs1_evt_call0.Close()
                End If
                rs1_evt_call0 = Nothing
            End If

            Call errors_log(ex.Message, "Servicio Eventos - Module2.3 - event_call -  " & cuenta_evt_call0 & " num_part: " & num_part_evt_call0 & " codigo: " & codigo_evt_call0)
        End Try
    End Function

    ''' <summary>
    ''' Reports whether a code is one of seven fixed four-letter values, compared as whole strings.
    ''' </summary>
    Private Function val_cuenta_rpt(ByVal text_m3 As String) As Boolean

        Try

            If text_m3 = "ATNR" Then
                Return True
            End If
            If text_m3 = "APNR" Then
                Return True
            End If
            If text_m3 = "CINR" Then
                Return True
            End If
            If text_m3 = "TIEX" Then
                Return True
            End If
            If text_m3 = "CINB" Then
                Return True
            End If
            If text_m3 = "INOP" Then
                Return True
            End If
            If text_m3 = "CIOP" Then
                Return True
            End If

            ' Any other value, including an empty string, gives False; Nothing compares equal to
            ' "" in Visual Basic and so also returns False.
            Return False

        Catch ex As Exception

            ' Any exception is cleared and treated as a non-matching code.
            Err.Clear()
            Return False
        End Try
    End Function
End Module

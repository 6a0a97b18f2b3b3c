' Checks whether a monitored account partition has missed its closing report and, if so, starts an
' alarm. very_cierre compares the current time of day with the partition's normal and extended
' opening and closing times. It looks up the cierre table to skip partitions whose closing is
' already recorded. When an alarm is due, it hands a labelled argument array to busca_falto_dlg on
' a new thread. fecha_format rewrites day-first date strings into year-first form.
Imports System.IO.Stream
Imports System.Threading
Imports System.IO.Ports
Imports System.Globalization
Imports System.Globalization.DateTimeFormatInfo
Imports System.Threading.ApartmentState


Partial Module control


#Region "Llamada a PL/SQL"
    ''' <summary>
    ''' Returns True only when a "closing not received" alarm thread was started. It returns False
    ''' when the closing is already recorded, the extended grace period has not ended, the
    ''' conditions do not match, or an exception occurs.
    ''' </summary>
    Private Function very_cierre(ByVal cuenta As String, ByVal num_part As String, ByVal nom_cuenta As String, ByVal particion As String, _
                                ByVal hora_ci35_very_ci As DateTime, ByVal hora_ap35_very_ci As DateTime, _
                                ByVal hora_ci35_ext_very_ci As DateTime, ByVal hora_ap35_ext_very_ci As DateTime, ByVal aper_1_very_ci As Integer) As Boolean

        Dim rs_very_ci As ADODB.Recordset
        Dim horaa1_ci As DateTime
        Dim fecha_Act_f As DateTime
        Try
            Dim fechaLocal As DateTime = DateAndTime.Now
            Dim fechaLocalUniv As DateTime = fechaLocal.ToUniversalTime()
            ' The short-time string is converted back to DateTime, so seconds are dropped and the
            ' comparisons below run on hours and minutes in the current culture. The UTC round
            ' trip gives back local time.
            fecha_Act_f = FormatDateTime(fechaLocalUniv.ToLocalTime(), DateFormat.ShortTime)

            ' horaa1_ci holds midnight. The second branch compares against it for equality.
            horaa1_ci = Strings.Format(DateTime.Parse("00:00:00"), "HH:mm:ss")

            ' The current time is later than closing or earlier than opening. For example, with
            ' closing 18:00, opening 08:00 and a current time of 20:15, this branch is taken.
            If hora_ci35_very_ci < fecha_Act_f Or hora_ap35_very_ci > fecha_Act_f Then

                rs_very_ci = New ADODB.Recordset
                Dim cmd_very_ci As New ADODB.Command
                With cmd_very_ci
                    .ActiveConnection = dbs
                    .CommandText = "select * from cierre WHERE cuenta_mst = ? and num_part = ?"
                    ' Each parameter length is at least 1, and a Nothing account or partition is
                    ' bound as an empty string. This keeps CreateParameter valid for empty input.
                    .Parameters.Append(.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(cuenta)), If(cuenta, "")))
                    .Parameters.Append(.CreateParameter("num_part", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(num_part)), If(num_part, "")))
                End With
                With rs_very_ci
                    .Open(cmd_very_ci, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not .EOF Then
                        If Not IsDBNull(.Fields("cierre").Value) Then
                            ' A cierre value of 1 means the closing was already received, so no
                            ' alarm is raised.
                            If Val(.Fields("cierre").Value.ToString) = 1 Then
                                .Close()
                                rs_very_ci = Nothing
                                very_cierre = False
                                Exit Function
                            End If
                        End If
                    End If
                    .Close()
                End With
                rs_very_ci = Nothing

                '_________________________________cuando hora actual esta entre los extendidos__________

                If hora_ap35_very_ci > hora_ci35_ext_very_ci Then

                    ' This branch runs only when opening is later than the extended closing. It
                    ' returns False while the current time is after the extended opening or before
                    ' the extended closing. The check against 23:59:59 excludes only that final
                    ' second.
                    Dim h_cm_ex_ci As DateTime = Strings.Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                    If (fecha_Act_f < h_cm_ex_ci) And (hora_ap35_ext_very_ci < fecha_Act_f) Then
                        very_cierre = False
                        Exit Function
                    End If

                    If (fecha_Act_f < h_cm_ex_ci) And (hora_ci35_ext_very_ci > fecha_Act_f) Then
                        very_cierre = False
                        Exit Function
                    End If

                End If

                ' Using the 20:15 example, an extended closing of 21:00 returns False and keeps
                ' waiting. An extended closing of 19:00 falls through to the alarm.
                If hora_ci35_ext_very_ci > fecha_Act_f Then
                    very_cierre = False 'si no ha pasado la hora del extendido
                    Exit Function
                End If

                If idioma = "English" Then
                    ' The array has nine slots, but only slots 0 to 7 are filled. It carries the
                    ' account, name, partition, the message twice, the code "CINR", "6" and the
                    ' partition number.
                    Dim arreglo(8) As String
                    arreglo(0) = cuenta
                    arreglo(1) = nom_cuenta
                    arreglo(2) = particion
                    arreglo(3) = "CLOSING NOT RECEIVED"
                    arreglo(4) = "CLOSING NOT RECEIVED"
                    arreglo(5) = "CINR"
                    arreglo(6) = "6"
                    arreglo(7) = num_part

                    ' The thread is stored in the shared field thread_sin_ap_glg, which is
                    ' overwritten on every call. The function returns True without waiting for the
                    ' thread.
                    thread_sin_ap_glg = New Thread(AddressOf busca_falto_dlg)
                    thread_sin_ap_glg.Start(arreglo)
                Else
                    Dim arreglo(8) As String
                    arreglo(0) = cuenta
                    arreglo(1) = nom_cuenta
                    arreglo(2) = particion
                    arreglo(3) = "CIERRE NO RECIBIDO"
                    arreglo(4) = "CIERRE NO RECIBIDO"
                    arreglo(5) = "CINR"
                    arreglo(6) = "6"
                    arreglo(7) = num_part

                    thread_sin_ap_glg = New Thread(AddressOf busca_falto_dlg)
                    thread_sin_ap_glg.Start(arreglo)
                End If
                very_cierre = True 'only cierre

            Else
                ' Inside the normal window, an alarm is raised only when the extended closing
                ' equals midnight, opening is not earlier than midnight, and aper_1_very_ci is 1.
                If (hora_ci35_ext_very_ci = horaa1_ci) And (hora_ap35_very_ci >= horaa1_ci) And (aper_1_very_ci = 1) Then
                    If idioma = "English" Then
                        Dim arreglo(8) As String
                        arreglo(0) = cuenta
                        arreglo(1) = nom_cuenta
                        arreglo(2) = particion
                        arreglo(3) = "CLOSING NOT RECEIVED"
                        arreglo(4) = "CLOSING NOT RECEIVED"
                        arreglo(5) = "CINR"
                        arreglo(6) = "6"
                        arreglo(7) = num_part

                        thread_sin_ap_glg = New Thread(AddressOf busca_falto_dlg)
                        thread_sin_ap_glg.Start(arreglo)
                    Else
                        Dim arreglo(8) As String
                        arreglo(0) = cuenta
                        arreglo(1) = nom_cuenta
                        arreglo(2) = particion
                        arreglo(3) = "CIERRE NO RECIBIDO"
                        arreglo(4) = "CIERRE NO RECIBIDO"
                        arreglo(5) = "CINR"
                        arreglo(6) = "6"
                        arreglo(7) = num_part

                        thread_sin_ap_glg = New Thread(AddressOf busca_falto_dlg)
                        thread_sin_ap_glg.Start(arreglo)
                    End If

                    very_cierre = True
                    Exit Function
                Else
                    very_cierre = False
                    Exit Function
                End If
            End If

        Catch ex As Exception
            ' very_cierre is never assigned on this path, so the function returns False. The
            ' recordset is closed only if it is still open.
            Err.Clear()
            If Not rs_very_ci Is Nothing Then
                If rs_very_ci.State > 0 Then
                    rs_very_ci.Close()
                End If
                rs_very_ci = Nothing
            End If
            errors_log(ex.Message, "Servicio Control - control - very_cierre")
        End Try
    End Function
#End Region

#Region "formdat"
    Private Function fecha_format(ByVal fecha_m0 As String) As String
        Dim f_m0 As String
        ' Input must match dd/MM/yyyy exactly, with two-digit day and month. Otherwise ParseExact
        ' throws, and nothing here catches the exception. The output has the same parts in
        ' year-month-day order.
        f_m0 = DateTime.ParseExact(fecha_m0, "dd/MM/yyyy", CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        fecha_format = f_m0
    End Function
#End Region

End Module

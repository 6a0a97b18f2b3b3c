' Fills the event-attention form frm_events from one event row, then adds details looked up in
' shared recordsets for the same account. ini_evt first copies the event's own fields, then finds
' the account in rst7, the partition's phones in rst12, today's schedule in rst10, and emergency
' numbers in rst6 by the city that the rst7 step wrote into Label10, so that order must be kept.
' Each shared recordset is requeried before it is read, and every filter applied here is cleared
' afterwards, so later code sees it unfiltered. For the states O and C, a query on usuarios is
' opened locally to show the cargo of a matching user. Any exception stops the fill silently and
' leaves the form partly populated.
Imports System.IO.Ports
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Net.Mime.MediaTypeNames

Partial Public Class Frmmon
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Expects rst104 to be positioned on the event row to display; only its current row is read
    ''' and its cursor is never moved. A label is written only when its source value is non-null and
    ''' non-empty, so an empty value leaves whatever text the label already held from an earlier
    ''' event.
    ''' </summary>
    Private Sub ini_evt(ByVal rst104 As ADODB.Recordset)

        ' Holds the event state so the user lookup at the end can decide whether to run; it stays
        ' empty when estado is null or blank.
        Dim estado_alarma As String
        estado_alarma = ""
        Try

            frm_events.carga_indice(rst104.Fields("indice").Value.ToString)
            ' carga_procedimiento is always called with an empty string first, then called again
            ' with the procedure text only when that field is non-null and non-empty.
            frm_events.carga_procedimiento("")
            If Not IsDBNull(rst104.Fields("procedimiento").Value) Then
                If rst104.Fields("procedimiento").Value.ToString <> "" Then
                    frm_events.carga_procedimiento(rst104.Fields("procedimiento").Value.ToString)
                End If
            End If
            frm_events.Label19.Text = rst104.Fields("fecha").Value.ToString
            frm_events.Label20.Text = rst104.Fields("hora").Value.ToString
            frm_events.Label2.Text = rst104.Fields("cuenta_mst").Value.ToString
            frm_events.Label3.Text = rst104.Fields("nom_cuenta").Value.ToString
            frm_events.Label6.Text = rst104.Fields("particion").Value.ToString
            frm_events.Label5.Text = rst104.Fields("num_part").Value.ToString
            frm_events.Label21.Text = rst104.Fields("prioridad").Value.ToString
            frm_events.Label23.Text = rst104.Fields("tipo").Value.ToString
            frm_events.Label18.Text = rst104.Fields("codigo").Value.ToString
            frm_events.Label25.Text = rst104.Fields("descripcion").Value.ToString
            frm_events.Label50.Text = rst104.Fields("color").Value.ToString
            frm_events.Label53.Text = rst104.Fields("receptor").Value.ToString
            frm_events.Label55.Text = rst104.Fields("linea").Value.ToString
            ' CheckBox1 is unchecked again for every event shown.
            frm_events.CheckBox1.Checked = False

            If Not IsDBNull(rst104.Fields("estado").Value) Then
                If rst104.Fields("estado").Value.ToString <> "" Then
                    estado_alarma = rst104.Fields("estado").Value.ToString
                    ' Only the exact value O enables Button13; nothing here disables it for other
                    ' states, so its earlier state carries over.
                    If rst104.Fields("estado").Value.ToString = "O" Then ' Si llego evento de apertura
                        frm_events.Button13.Enabled = True
                    End If
                End If

            End If

            ' carga_cb1 receives the raw account number from the event row.
            frm_events.carga_cb1(rst104.Fields("cuenta_mst").Value.ToString)


            ' Any idioma other than English gets the Spanish title; for example, account 1001
            ' gives the English title "Attention Events - Customer :1001 - " followed by the
            ' account name.
            If idioma = "English" Then
                frm_events.Text = "Attention Events - Customer :" + rst104.Fields("cuenta_mst").Value.ToString + " - " + rst104.Fields("nom_cuenta").Value.ToString


            Else
                frm_events.Text = "Atención de Eventos - Cliente :" + rst104.Fields("cuenta_mst").Value.ToString + " - " + rst104.Fields("nom_cuenta").Value.ToString
            End If

            If Not IsDBNull(rst104.Fields("com").Value) Then
                ' Because the two tests are joined by Or, any non-empty text passes, numeric or
                ' not; text such as abc is shown unchanged, and only an empty value ends up as
                ' "0".
                If rst104.Fields("com").Value.ToString <> "" Or Val(rst104.Fields("com").Value.ToString) > 0 Then
                    frm_events.Label46.Text = rst104.Fields("com").Value.ToString
                Else
                    frm_events.Label46.Text = "0"
                End If

            Else
                frm_events.Label46.Text = "0"
            End If


            ' And evaluates both sides even when the value is null; DBNull.ToString returns an
            ' empty string, so the second test does not throw. Surrounding spaces are trimmed from
            ' the comment.
            If Not IsDBNull(rst104.Fields("comentario").Value) And rst104.Fields("comentario").Value.ToString <> "" Then
                frm_events.TextBox1.Text = Trim(rst104.Fields("comentario").Value.ToString)
            End If

            ' Label56 shows the stored atencion_tmp text when it has any; otherwise it gets a
            ' stamp built from fecha_mon, hora_mon and operador_trn, joined by " - " and ending in
            ' the language's attention suffix.
            If IsDBNull(rst104.Fields("atencion_tmp").Value) Then
                If idioma = "English" Then
                    frm_events.Label56.Text = fecha_mon + " - " + hora_mon + " - " + operador_trn + " - Event Attention!!!"
                Else
                    frm_events.Label56.Text = fecha_mon + " - " + hora_mon + " - " + operador_trn + " - Atención del Evento!!!"
                End If

            Else
                If rst104.Fields("atencion_tmp").Value.ToString <> "" Then
                    frm_events.Label56.Text = rst104.Fields("atencion_tmp").Value.ToString
                Else
                    If idioma = "English" Then
                        frm_events.Label56.Text = fecha_mon + " - " + hora_mon + " - " + operador_trn + " - Event Attention!!!"
                    Else
                        frm_events.Label56.Text = fecha_mon + " - " + hora_mon + " - " + operador_trn + " - Atención del Evento!!!"
                    End If

                End If
            End If

            ' Requery refreshes rst7 and returns its cursor to the first row, so Find searches the
            ' whole set; when no account matches, Find leaves the cursor at EOF.
            rst7.Requery()
            rst7.Find("cuenta = '" + rst104.Fields("cuenta_mst").Value.ToString + "'")

            ' Without an account row the method returns here, so the partition phones, schedule,
            ' long date, emergency numbers and user cargo are all skipped.
            If rst7.EOF Then Exit Sub

            If Not IsDBNull(rst7.Fields("direccion").Value) Then
                If rst7.Fields("direccion").Value.ToString <> "" Then
                    frm_events.Label8.Text = rst7.Fields("direccion").Value.ToString
                End If
            End If

            ' Label10 also serves as the search key for the rst6 lookup further down.
            If Not IsDBNull(rst7.Fields("ciudad").Value) Then
                If rst7.Fields("ciudad").Value.ToString <> "" Then
                    frm_events.Label10.Text = rst7.Fields("ciudad").Value.ToString
                End If
            End If

            ' Button18 is enabled only when a note exists; nothing here disables it when the note
            ' is empty.
            If Not IsDBNull(rst7.Fields("nota").Value) Then
                If rst7.Fields("nota").Value.ToString <> "" Then
                    frm_events.label45.Text = rst7.Fields("nota").Value.ToString
                    frm_events.Button18.Enabled = True
                End If
            End If

            If Not IsDBNull(rst7.Fields("clave_gen").Value) Then
                If rst7.Fields("clave_gen").Value.ToString <> "" Then
                    frm_events.Label51.Text = rst7.Fields("clave_gen").Value.ToString
                End If
            End If

            rst12.Requery()
            ' The filter narrows rst12 to the event's account and partition; when several rows
            ' match, only the first is read.
            rst12.Filter = "cuenta_mst = '" + rst104.Fields("cuenta_mst").Value.ToString + "' and num_part = '" + rst104.Fields("num_part").Value.ToString + "'"

            If Not rst12.EOF Then

                If Not IsDBNull(rst12.Fields("telefono1").Value) Then
                    If rst12.Fields("telefono1").Value.ToString <> "" Then
                        frm_events.Label14.Text = rst12.Fields("telefono1").Value.ToString
                    End If
                End If

                If Not IsDBNull(rst12.Fields("telefono2").Value) Then
                    If rst12.Fields("telefono2").Value.ToString <> "" Then
                        frm_events.Label15.Text = rst12.Fields("telefono2").Value.ToString
                    End If
                End If

                If Not IsDBNull(rst12.Fields("telefono3").Value) Then
                    If rst12.Fields("telefono3").Value.ToString <> "" Then
                        frm_events.Label16.Text = rst12.Fields("telefono3").Value.ToString
                    End If
                End If
            End If
            ' The filter is cleared so other code using rst12 sees every row again.
            rst12.Filter = ""

            Dim diasemana As Integer
            ' With Monday as the first day, Weekday returns 1 for Monday through 7 for Sunday,
            ' matching the day blocks below; on a Wednesday it returns 3, so the mie_ columns are
            ' read.
            diasemana = Weekday(Now, FirstDayOfWeek.Monday)

            ' Converting to UTC and back to local yields the local time again; the label shows it
            ' as a long date.
            frm_events.Label26.Text = FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.LongDate)


            rst10.Requery()
            ' rst10 is narrowed by the same account and partition; only the first matching row is
            ' used.
            rst10.Filter = "cuenta_mst = '" + rst104.Fields("cuenta_mst").Value.ToString + "' and num_part = '" + rst104.Fields("num_part").Value.ToString + "'"

            If Not rst10.EOF Then

                ' The field is compared as text, so only a value that renders as True enables the
                ' first schedule; a null renders as an empty string and skips it. Since diasemana
                ' holds one value, at most one day block runs, writing the *_ap1 column to Label29
                ' and the *_ci1 column to Label30.
                If rst10.Fields("activo1").Value.ToString = "True" Then ' Si la hora del aprent1 esta activada

                    If diasemana = 1 Then ' Lunes

                        If Not IsDBNull(rst10.Fields("lun_ap1").Value) Then
                            If rst10.Fields("lun_ap1").Value.ToString <> "" Then
                                frm_events.Label29.Text = rst10.Fields("lun_ap1").Value.ToString
                            End If
                        End If

                        If Not IsDBNull(rst10.Fields("lun_ci1").Value) Then
                            If rst10.Fields("lun_ci1").Value.ToString <> "" Then
                                frm_events.Label30.Text = rst10.Fields("lun_ci1").Value.ToString
                            End If
                        End If

                    End If

                    If diasemana = 2 Then ' Martes

                        If Not IsDBNull(rst10.Fields("mar_ap1").Value) Then
                            If rst10.Fields("mar_ap1").Value.ToString <> "" Then
                                frm_events.Label29.Text = rst10.Fields("mar_ap1").Value.ToString
                            End If
                        End If

                        If Not IsDBNull(rst10.Fields("mar_ci1").Value) Then
                            If rst10.Fields("mar_ci1").Value.ToString <> "" Then
                                frm_events.Label30.Text = rst10.Fields("mar_ci1").Value.ToString
                            End If
                        End If

                    End If

                    If diasemana = 3 Then ' Miércoles

                        If Not IsDBNull(rst10.Fields("mie_ap1").Value) Then
                            If rst10.Fields("mie_ap1").Value.ToString <> "" Then
                                frm_events.Label29.Text = rst10.Fields("mie_ap1").Value.ToString
                            End If
                        End If

                        If Not IsDBNull(rst10.Fields("mie_ci1").Value) Then
                            If rst10.Fields("mie_ci1").Value.ToString <> "" Then
                                frm_events.Label30.Text = rst10.Fields("mie_ci1").Value.ToString
                            End If
                        End If

                    End If


                    If diasemana = 4 Then ' Jueves

                        If Not IsDBNull(rst10.Fields("jue_ap1").Value) Then
                            If rst10.Fields("jue_ap1").Value.ToString <> "" Then
                                frm_events.Label29.Text = rst10.Fields("jue_ap1").Value.ToString
                            End If
                        End If

                        If Not IsDBNull(rst10.Fields("jue_ci1").Value) Then
                            If rst10.Fields("jue_ci1").Value.ToString <> "" Then
                                frm_events.Label30.Text = rst10.Fields("jue_ci1").Value.ToString
                            End If
                        End If

                    End If

                    If diasemana = 5 Then ' Viernes

                        If Not IsDBNull(rst10.Fields("vie_ap1").Value) Then
                            If rst10.Fields("vie_ap1").Value.ToString <> "" Then
                                frm_events.Label29.Text = rst10.Fields("vie_ap1").Value.ToString
                            End If
                        End If

                        If Not IsDBNull(rst10.Fields("vie_ci1").Value) Then
                            If rst10.Fields("vie_ci1").Value.ToString <> "" Then
                                frm_events.Label30.Text = rst10.Fields("vie_ci1").Value.ToString
                            End If
                        End If

                    End If

                    If diasemana = 6 Then ' Sábado

                        If Not IsDBNull(rst10.Fields("sab_ap1").Value) Then
                            If rst10.Fields("sab_ap1").Value.ToString <> "" Then
                                frm_events.Label29.Text = rst10.Fields("sab_ap1").Value.ToString
                            End If
                        End If

                        If Not IsDBNull(rst10.Fields("sab_ci1").Value) Then
                            If rst10.Fields("sab_ci1").Value.ToString <> "" Then
                                frm_events.Label30.Text = rst10.Fields("sab_ci1").Value.ToString
                            End If
                        End If

                    End If

                    If diasemana = 7 Then ' Domingo

                        If Not IsDBNull(rst10.Fields("dom_ap1").Value) Then
                            If rst10.Fields("dom_ap1").Value.ToString <> "" Then
                                frm_events.Label29.Text = rst10.Fields("dom_ap1").Value.ToString
                            End If
                        End If

                        If Not IsDBNull(rst10.Fields("dom_ci1").Value) Then
                            If rst10.Fields("dom_ci1").Value.ToString <> "" Then
                                frm_events.Label30.Text = rst10.Fields("dom_ci1").Value.ToString
                            End If
                        End If

                    End If

                End If


                ' The second schedule is checked independently of the first; its day block writes
                ' the *_ap2 column to Label31 and the *_ci2 column to Label32.
                If rst10.Fields("activo2").Value.ToString = "True" Then ' Si la hora del aprent2 esta activada

                    If diasemana = 1 Then ' Lunes

                        If Not IsDBNull(rst10.Fields("lun_ap2").Value) Then
                            If rst10.Fields("lun_ap2").Value.ToString <> "" Then
                                frm_events.Label31.Text = rst10.Fields("lun_ap2").Value.ToString
                            End If
                        End If

                        If Not IsDBNull(rst10.Fields("lun_ci2").Value) Then
                            If rst10.Fields("lun_ci2").Value.ToString <> "" Then
                                frm_events.Label32.Text = rst10.Fields("lun_ci2").Value.ToString
                            End If
                        End If

                    End If

                    If diasemana = 2 Then ' Martes

                        If Not IsDBNull(rst10.Fields("mar_ap2").Value) Then
                            If rst10.Fields("mar_ap2").Value.ToString <> "" Then
                                frm_events.Label31.Text = rst10.Fields("mar_ap2").Value.ToString
                            End If
                        End If

                        If Not IsDBNull(rst10.Fields("mar_ci2").Value) Then
                            If rst10.Fields("mar_ci2").Value.ToString <> "" Then
                                frm_events.Label32.Text = rst10.Fields("mar_ci2").Value.ToString
                            End If
                        End If

                    End If

                    If diasemana = 3 Then ' Miércoles

                        If Not IsDBNull(rst10.Fields("mie_ap2").Value) Then
                            If rst10.Fields("mie_ap2").Value.ToString <> "" Then
                                frm_events.Label31.Text = rst10.Fields("mie_ap2").Value.ToString
                            End If
                        End If

                        If Not IsDBNull(rst10.Fields("mie_ci2").Value) Then
                            If rst10.Fields("mie_ci2").Value.ToString <> "" Then
                                frm_events.Label32.Text = rst10.Fields("mie_ci2").Value.ToString
                            End If
                        End If

                    End If


                    If diasemana = 4 Then ' Jueves

                        If Not IsDBNull(rst10.Fields("jue_ap2").Value) Then
                            If rst10.Fields("jue_ap2").Value.ToString <> "" Then
                                frm_events.Label31.Text = rst10.Fields("jue_ap2").Value.ToString
                            End If
                        End If

                        If Not IsDBNull(rst10.Fields("jue_ci2").Value) Then
                            If rst10.Fields("jue_ci2").Value.ToString <> "" Then
                                frm_events.Label32.Text = rst10.Fields("jue_ci2").Value.ToString
                            End If
                        End If

                    End If

                    If diasemana = 5 Then ' Viernes

                        If Not IsDBNull(rst10.Fields("vie_ap2").Value) Then
                            If rst10.Fields("vie_ap2").Value.ToString <> "" Then
                                frm_events.Label31.Text = rst10.Fields("vie_ap2").Value.ToString
                            End If
                        End If

                        If Not IsDBNull(rst10.Fields("vie_ci2").Value) Then
                            If rst10.Fields("vie_ci2").Value.ToString <> "" Then
                                frm_events.Label32.Text = rst10.Fields("vie_ci2").Value.ToString
                            End If
                        End If

                    End If

                    If diasemana = 6 Then ' Sábado

                        If Not IsDBNull(rst10.Fields("sab_ap2").Value) Then
                            If rst10.Fields("sab_ap2").Value.ToString <> "" Then
                                frm_events.Label31.Text = rst10.Fields("sab_ap2").Value.ToString
                            End If
                        End If

                        If Not IsDBNull(rst10.Fields("sab_ci2").Value) Then
                            If rst10.Fields("sab_ci2").Value.ToString <> "" Then
                                frm_events.Label32.Text = rst10.Fields("sab_ci2").Value.ToString
                            End If
                        End If

                    End If

                    If diasemana = 7 Then ' Domingo

                        If Not IsDBNull(rst10.Fields("dom_ap2").Value) Then
                            If rst10.Fields("dom_ap2").Value.ToString <> "" Then
                                frm_events.Label31.Text = rst10.Fields("dom_ap2").Value.ToString
                            End If
                        End If

                        If Not IsDBNull(rst10.Fields("dom_ci2").Value) Then
                            If rst10.Fields("dom_ci2").Value.ToString <> "" Then
                                frm_events.Label32.Text = rst10.Fields("dom_ci2").Value.ToString
                            End If
                        End If

                    End If

                End If

            End If
            ' Clearing the filter restores the full rst10 set for later callers.
            rst10.Filter = ""

            rst6.Requery()
            ' Apostrophes in the city text are doubled so a city name containing one stays inside
            ' the Find literal. The search uses the label's text, so when ciudad was empty the
            ' label's earlier text is what gets searched.
            rst6.Find("nombre = '" + Replace(frm_events.Label10.Text, "'", "''") + "'")

            If Not rst6.EOF Then

                ' The telef_pol1..3 columns go to Label33, Label36 and Label39; telef_bomb1..3 go
                ' to Label34, Label37 and Label40; telef_hosp1..3 go to Label35, Label38 and
                ' Label41.
                If Not IsDBNull(rst6.Fields("telef_pol1").Value) Then
                    If rst6.Fields("telef_pol1").Value.ToString <> "" Then
                        frm_events.Label33.Text = rst6.Fields("telef_pol1").Value.ToString
                    End If
                End If

                If Not IsDBNull(rst6.Fields("telef_pol2").Value) Then
                    If rst6.Fields("telef_pol2").Value.ToString <> "" Then
                        frm_events.Label36.Text = rst6.Fields("telef_pol2").Value.ToString
                    End If
                End If

                If Not IsDBNull(rst6.Fields("telef_pol3").Value) Then
                    If rst6.Fields("telef_pol3").Value.ToString <> "" Then
                        frm_events.Label39.Text = rst6.Fields("telef_pol3").Value.ToString
                    End If
                End If

                If Not IsDBNull(rst6.Fields("telef_bomb1").Value) Then
                    If rst6.Fields("telef_bomb1").Value.ToString <> "" Then
                        frm_events.Label34.Text = rst6.Fields("telef_bomb1").Value.ToString
                    End If
                End If

                If Not IsDBNull(rst6.Fields("telef_bomb2").Value) Then
                    If rst6.Fields("telef_bomb2").Value.ToString <> "" Then
                        frm_events.Label37.Text = rst6.Fields("telef_bomb2").Value.ToString
                    End If
                End If

                If Not IsDBNull(rst6.Fields("telef_bomb3").Value) Then
                    If rst6.Fields("telef_bomb3").Value.ToString <> "" Then
                        frm_events.Label40.Text = rst6.Fields("telef_bomb3").Value.ToString
                    End If
                End If

                If Not IsDBNull(rst6.Fields("telef_hosp1").Value) Then
                    If rst6.Fields("telef_hosp1").Value.ToString <> "" Then
                        frm_events.Label35.Text = rst6.Fields("telef_hosp1").Value.ToString
                    End If
                End If

                If Not IsDBNull(rst6.Fields("telef_hosp2").Value) Then
                    If rst6.Fields("telef_hosp2").Value.ToString <> "" Then
                        frm_events.Label38.Text = rst6.Fields("telef_hosp2").Value.ToString
                    End If
                End If

                If Not IsDBNull(rst6.Fields("telef_hosp3").Value) Then
                    If rst6.Fields("telef_hosp3").Value.ToString <> "" Then
                        frm_events.Label41.Text = rst6.Fields("telef_hosp3").Value.ToString
                    End If
                End If
            End If
            ' All three filters are cleared together before the user lookup; rst6 was searched
            ' with Find, so clearing its filter only makes sure no earlier filter remains.
            rst12.Filter = ""
            rst10.Filter = ""
            rst6.Filter = ""

            ' The user lookup runs only for the states O and C; any other state, including an
            ' empty one, leaves Label48 unchanged.
            If estado_alarma = "O" Or estado_alarma = "C" Then
                ' rst19 is a local recordset, so this query does not move or filter any of the
                ' shared ones.
                Dim rst19 As New ADODB.Recordset
                ' Single quotes are doubled so the account and partition stay inside their SQL
                ' string literals.
                rst19.Open("select * from usuarios where cuenta_mst = '" + Replace(rst104.Fields("cuenta_mst").Value.ToString, "'", "''") + "' and num_part = '" + Replace(rst104.Fields("num_part").Value.ToString, "'", "''") + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' Every user row of the partition is compared; when several match, the last one
                ' with a non-empty cargo wins, because Label48 is overwritten on each match.
                Do Until rst19.EOF

                    Dim valor_us As Integer
                    ' Val reads the leading numeric part of usr, and text with no number gives 0,
                    ' which is then stored as an Integer; for example, "12" gives 12.
                    valor_us = Val(rst19.Fields("usr").Value.ToString)

                    Dim valor_res As Integer
                    ' Valor_usr is given the same event description on every pass, so its result
                    ' is the same for each user row.
                    valor_res = Valor_usr(rst104.Fields("descripcion").Value.ToString)

                    If valor_us = valor_res Then
                        ' As above, And evaluates both sides; a null cargo renders as an empty
                        ' string, so no exception is raised.
                        If Not IsDBNull(rst19.Fields("cargo").Value) And rst19.Fields("cargo").Value.ToString <> "" Then
                            frm_events.Label48.Text = rst19.Fields("cargo").Value.ToString
                        End If
                    End If
                    rst19.MoveNext()
                Loop

                ' The local recordset is closed and released once all user rows have been checked.
                rst19.Close()
                rst19 = Nothing
            End If

        Catch ex As Exception
            ' Err.Clear resets the VB Err object, and the exception itself is discarded without a
            ' message, so every label assigned before the failure keeps its new text.
            Err.Clear()
        End Try

    End Sub

End Class

Imports System.Threading
Imports System.Net
Imports System.Text

Partial Module Module2_2
    ''' <summary>
    ''' Turns the value into text by joining it with an empty string, so Nothing becomes an empty
    ''' string. It then doubles every backslash and every single quote. For example, O'Brien\B
    ''' becomes O''Brien\\B. Every value quoted into SQL in this module goes through this function
    ''' first.
    ''' </summary>
    Private Function sql_seguro(ByVal valor As Object) As String
        Dim texto As String = valor & ""
        Return Replace(Replace(texto, "\", "\\"), "'", "''")
    End Function

    ''' <summary>
    ''' Keeps one row per cuenta_mst and num_part pair in hist_cuentas, holding the latest event for
    ''' that account and zone. Returns True when the write succeeds, and also when val_cuenta_rpt
    ''' tells it to skip the write. Returns the default False after an exception.
    ''' </summary>
    Private Function hist_cuenta(ByVal fecha_hst_cta0 As String, _
                                ByVal hora_hst_cta0 As String, _
                                ByVal cuenta_mst_hst_cta0 As String, _
                                ByVal nom_cuenta_hst_cta0 As String, _
                                ByVal particion_hst_cta0 As String, _
                                ByVal num_part_hst_cta0 As String, _
                                ByVal codigo_hst_cta0 As String, _
                                ByVal tipo_hst_cta0 As String, _
                                ByVal descripcion_hst_cta As String) As Boolean
        Dim temp_hist_cta As New ADODB.Recordset
        Try
            ' When val_cuenta_rpt returns True for this code, nothing is written and no recordset
            ' is opened, but the function still returns True.
            If Not val_cuenta_rpt(codigo_hst_cta0) Then
                ' The recordset is opened only to test whether the account and zone pair already
                ' has a row. Its columns are never read.
                temp_hist_cta.Open("select cuenta_mst, num_part from hist_cuentas where cuenta_mst = '" & sql_seguro(cuenta_mst_hst_cta0) _
                                   & "' and num_part = '" & sql_seguro(num_part_hst_cta0) & "'", _
                                   dbs, _
                                   ADODB.CursorTypeEnum.adOpenDynamic, _
                                   ADODB.LockTypeEnum.adLockReadOnly)
                ' Update when the pair already has a row, insert otherwise. This keeps at most one
                ' row per pair, provided all writes for a pair come through here.
                If Not temp_hist_cta.EOF Then
                    dbs.Execute("update hist_cuentas set fecha = '" & sql_seguro(fecha_hst_cta0) _
                                & "', hora = '" & sql_seguro(hora_hst_cta0) & "', nom_cuenta = '" & sql_seguro(nom_cuenta_hst_cta0) _
                                & "', particion = '" & sql_seguro(particion_hst_cta0) & "', codigo = '" & sql_seguro(codigo_hst_cta0) _
                                & "', tipo = '" & sql_seguro(tipo_hst_cta0) & "', descripcion = '" & sql_seguro(descripcion_hst_cta) _
                                & "' where cuenta_mst = '" & sql_seguro(cuenta_mst_hst_cta0) & "' and num_part = '" _
                                & sql_seguro(num_part_hst_cta0) & "'")
                Else
                    dbs.Execute("insert into hist_cuentas (fecha,hora,cuenta_mst,nom_cuenta,num_part,particion,codigo,tipo,descripcion)" _
                                & " values('" & sql_seguro(fecha_hst_cta0) & "','" & sql_seguro(hora_hst_cta0) & "','" & sql_seguro(cuenta_mst_hst_cta0) _
                                & "','" & sql_seguro(nom_cuenta_hst_cta0) & "','" & sql_seguro(num_part_hst_cta0) & "','" & sql_seguro(particion_hst_cta0) _
                                & "','" & sql_seguro(codigo_hst_cta0) & "','" & sql_seguro(tipo_hst_cta0) & "','" & sql_seguro(descripcion_hst_cta) & "')")
                End If
                ' Only reached on the path that opened the recordset. The skip path never opened
                ' it, so there is nothing to close.
                temp_hist_cta.Close()
            End If
            hist_cuenta = True
        Catch ex As Exception
            ' Closes the existence-check recordset if it is still open, then logs twice: once with
            ' a short tag, once with the event's key fields so the failing row can be found.
            Err.Clear()
            If Not temp_hist_cta Is Nothing Then
                If temp_hist_cta.State > 0 Then
                    temp_hist_cta.Close()
                End If

                temp_hist_cta = Nothing
            End If
            Call errors_log(ex.Message, "Servicio Eventos - Module2.2 - hist_cuentas")
            Call errors_log(ex.Message, "Servicio Eventos - Module2.2 - hist_cuentas -  " & cuenta_mst_hst_cta0 & " - " _
                            & nom_cuenta_hst_cta0 & " num_part: " & num_part_hst_cta0 & " codigo: " & codigo_hst_cta0 _
                            & " particion:" & particion_hst_cta0 & " descrip: " & descripcion_hst_cta)
        End Try
    End Function

    ''' <summary>
    ''' Handles one incoming event. It refreshes the latest-event row, queues the event in
    ''' temporales, then hands a copy to a background thread for external forwarding. The array
    ''' needs at least 14 entries, indices 0 to 13, in the order unpacked below. The date and time
    ''' come from the module-level fecha_mon and hora_mon, not from the array.
    ''' </summary>
    Private Sub temp_dat_id_m2(ByVal ParamArray array_temp_dat_id_m2() As Object)
        Dim cuenta_mst_tmp1 As Object = array_temp_dat_id_m2(0)
        Dim nom_cuenta_tmp1 As Object = array_temp_dat_id_m2(1)
        Dim particion_tmp1 As Object = array_temp_dat_id_m2(2)
        Dim tipo_tmp1 As Object = array_temp_dat_id_m2(3)
        Dim prioridad_tmp1 As Object = array_temp_dat_id_m2(4)
        Dim codigo_tmp1 As Object = array_temp_dat_id_m2(5)
        Dim descripcion_tmp1 As Object = array_temp_dat_id_m2(6)
        Dim num_part_tmp1 As Object = array_temp_dat_id_m2(7)
        Dim color_tmp1 As Object = array_temp_dat_id_m2(8)
        Dim estacion_tmp1 As Object = array_temp_dat_id_m2(9)
        Dim temp1_tmp1 As Object = array_temp_dat_id_m2(10)
        Dim temp2_tmp1 As Object = array_temp_dat_id_m2(11)
        Dim temp3_tmp1 As Object = array_temp_dat_id_m2(12)
        Dim temp4_tmp1 As Object = array_temp_dat_id_m2(13)
        Dim array_send_url As String()
        Try
            ' The Boolean result is not checked. A failed history write is logged inside
            ' hist_cuenta and does not stop the queue insert below.
            Call hist_cuenta(fecha_mon, hora_mon, cuenta_mst_tmp1, nom_cuenta_tmp1, particion_tmp1, num_part_tmp1, codigo_tmp1, tipo_tmp1, descripcion_tmp1)
            ' Column mapping: estacion goes into estado, temp1 to temp4 go into procedimiento,
            ' receptor, linea and id_pop_up. If this throws, the outer catch logs it and no
            ' forwarding thread is started.
            dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea,id_pop_up) VALUES('" & sql_seguro(fecha_mon) & "','" & sql_seguro(hora_mon) & "','" & sql_seguro(cuenta_mst_tmp1) & "','" & sql_seguro(nom_cuenta_tmp1) & "','" & sql_seguro(particion_tmp1) & "','" & sql_seguro(tipo_tmp1) & "','" & sql_seguro(prioridad_tmp1) & "','" & sql_seguro(codigo_tmp1) & "','" & sql_seguro(descripcion_tmp1) & "','" & sql_seguro(num_part_tmp1) & "','" & sql_seguro(color_tmp1) & "','" & sql_seguro(estacion_tmp1) & "','" & sql_seguro(temp1_tmp1) & "','" & sql_seguro(temp2_tmp1) & "','" & sql_seguro(temp3_tmp1) & "','" & sql_seguro(temp4_tmp1) & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
            ' ---------------------------->> Redireccion de eventos a App Externa <<------------------------------------
            Try
                Dim RecordSet As New ADODB.Recordset()
                Dim ultimoID As Long = 0

                Try
                    RecordSet.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    RecordSet.Open("SELECT LAST_INSERT_ID() AS UltimoID", dbs, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)

                    If Not RecordSet.EOF Then
                        ultimoID = Convert.ToInt64(RecordSet.Fields("UltimoID").Value)
                    End If

                Catch ex As Exception
                    Throw
                Finally
                    If Not RecordSet Is Nothing Then
                        If RecordSet.State > 0 Then
                            RecordSet.Close()
                        End If

                        RecordSet = Nothing
                    End If
                End Try
                ' Seventeen slots, indices 0 to 16. Slots 0 to 15 are filled and slot 16 stays
                ' empty. Slot 10 carries the color value and slot 11 the estacion value. The
                ' receiver reads these as estacion_m2 and estado_m2 and posts them under those
                ' names. temp4 (id_pop_up) is not passed on.
                array_send_url = New String(16) {}
                array_send_url(0) = fecha_mon
                array_send_url(1) = hora_mon
                array_send_url(2) = cuenta_mst_tmp1
                array_send_url(3) = nom_cuenta_tmp1
                array_send_url(4) = particion_tmp1
                array_send_url(5) = tipo_tmp1
                array_send_url(6) = prioridad_tmp1
                array_send_url(7) = codigo_tmp1
                array_send_url(8) = descripcion_tmp1
                array_send_url(9) = num_part_tmp1
                array_send_url(10) = color_tmp1
                array_send_url(11) = estacion_tmp1
                array_send_url(12) = temp1_tmp1
                array_send_url(13) = temp2_tmp1
                array_send_url(14) = temp3_tmp1
                array_send_url(15) = CStr(ultimoID)
                ' thread_app_ext is a module-level field, overwritten on every event. The
                ' forwarding thread runs on its own, and this method returns without waiting for
                ' it.
                thread_app_ext = New Thread(AddressOf send_url_app_ext_m2)
                thread_app_ext.Start(array_send_url)
            Catch ex As Exception
                Err.Clear()
                ' A failure while reading the id, preparing or starting the forwarding goes only
                ' to the Windows event log. The event is already queued at this point.
                eventlog_control.WriteEntry("Sacar ultimo ID - temp_dat_id_m2 " & codigo_tmp1 _
                                            & " - " & ex.Message)
            End Try
        Catch ex As Exception
            Err.Clear()
            Call errors_log(ex.Message, "Servicio Eventos - Module2.2 - temp_dat_id_m2")
            Call errors_log(ex.Message, "Servicio Eventos - Module2.2 - temp_dat_id_m2 -  " & cuenta_mst_tmp1 _
                            & " - " & nom_cuenta_tmp1 & " num_part: " & num_part_tmp1 _
                            & " codigo: " & codigo_tmp1 & " particion:" & particion_tmp1 & " descrip: " & descripcion_tmp1)
            eventlog_control.WriteEntry("temp_dat_id_m2 " & codigo_tmp1 & " - " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the thread started above, with the string array built there. It uses the shared dbs
    ''' connection. The event is forwarded only when app_ext_web_tipo has a row for this exact
    ''' cuenta and tipo pair. In that case it is first logged to the notification database, then
    ''' posted as form fields to the address in app_ext_web.
    ''' </summary>
    Private Sub send_url_app_ext_m2(ByVal array_datos_m2 As Object)
        Dim fecha_m2 As String = CStr(array_datos_m2(0))
        Dim hora_m2 As String = CStr(array_datos_m2(1))
        Dim cuenta_m2 As String = CStr(array_datos_m2(2))
        Dim nom_cuenta_m2 As String = CStr(array_datos_m2(3))
        Dim particion_m2 As String = CStr(array_datos_m2(4))
        Dim tipo_m2 As String = CStr(array_datos_m2(5))
        Dim prioridad_m2 As String = CStr(array_datos_m2(6))
        Dim codigo_m2 As String = CStr(array_datos_m2(7))
        Dim descripcion_m2 As String = CStr(array_datos_m2(8))
        Dim num_part_m2 As String = CStr(array_datos_m2(9))
        Dim estacion_m2 As String = CStr(array_datos_m2(10))
        Dim estado_m2 As String = CStr(array_datos_m2(11))
        Dim procedimiento_m2 As String = CStr(array_datos_m2(12))
        Dim receptor_m2 As String = CStr(array_datos_m2(13))
        Dim linea_m2 As String = CStr(array_datos_m2(14))
        ' Slot 15 holds the text of the inserted id, "0" when the query returned no row. It is
        ' converted to Double and later posted back as text in the indice field.
        Dim ultimoID_m2 As Double = CDbl(array_datos_m2(15))

        Dim client As WebClient

        Dim temp1_app_ext As ADODB.Recordset
        Dim temp2_app_ext As ADODB.Recordset
        Dim myparameters As System.Collections.Specialized.NameValueCollection
        Dim resBytes() As Byte
        Dim resText As String
        Try
            Try
                temp1_app_ext = New ADODB.Recordset
                temp1_app_ext.Open("select * from app_ext_web_tipo where cuenta = '" & sql_seguro(cuenta_m2) & "' and tipo = '" & sql_seguro(tipo_m2) & "'", _
                                   dbs, _
                                   ADODB.CursorTypeEnum.adOpenDynamic, _
                                   ADODB.LockTypeEnum.adLockReadOnly)

                ' With no matching cuenta and tipo row, nothing is logged or posted; the lookup
                ' recordset is just closed.
                If Not temp1_app_ext.EOF Then
                    ' Nine entries are passed, but registro_notify_m2 reads only the first eight.
                    ' The trailing Nothing is ignored.
                    registro_notify_m2(New String() {cuenta_m2, nom_cuenta_m2, particion_m2, tipo_m2, prioridad_m2, codigo_m2, descripcion_m2, num_part_m2, Nothing})
                    Try

                        ' These ServicePointManager settings are process-wide. Every later HTTPS
                        ' request in the service will use TLS 1.2 and the Expect 100-continue
                        ' handshake.
                        ServicePointManager.Expect100Continue = True
                        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                        client = New WebClient
                        myparameters = New System.Collections.Specialized.NameValueCollection()
                        myparameters.Add("fecha", fecha_m2)
                        myparameters.Add("hora", hora_m2)
                        myparameters.Add("cuenta", cuenta_m2)
                        myparameters.Add("nom_cuenta", nom_cuenta_m2)
                        myparameters.Add("particion", particion_m2)
                        myparameters.Add("tipo", tipo_m2)
                        myparameters.Add("prioridad", prioridad_m2)
                        myparameters.Add("codigo", codigo_m2)
                        myparameters.Add("descripcion", descripcion_m2)
                        myparameters.Add("num_part", num_part_m2)
                        myparameters.Add("estacion", estacion_m2)
                        myparameters.Add("estado", estado_m2)
                        myparameters.Add("procedimiento", procedimiento_m2)
                        myparameters.Add("receptor", receptor_m2)
                        myparameters.Add("linea", linea_m2)
                        ' The queue row id from temporales, so the receiving application can refer
                        ' to the exact queued event.
                        myparameters.Add("indice", CStr(ultimoID_m2))

                        temp2_app_ext = New ADODB.Recordset
                        ' Only the first row of app_ext_web is used, as the single target address
                        ' and on/off switch.
                        temp2_app_ext.Open("select * from app_ext_web", _
                                                                       dbs, _
                                                                       ADODB.CursorTypeEnum.adOpenDynamic, _
                                                                       ADODB.LockTypeEnum.adLockReadOnly)
                        If Not temp2_app_ext.EOF Then
                            If Not IsDBNull(temp2_app_ext.Fields("address").Value) _
                                AndAlso Not IsDBNull(temp2_app_ext.Fields("enable").Value) Then
                                ' The enable value is read as text and converted to Boolean, so
                                ' "True" posts and "False" skips. Text that does not convert
                                ' throws into the catch below and is logged.
                                If Not temp2_app_ext.Fields("address").Value.ToString() = "" _
                                    AndAlso temp2_app_ext.Fields("enable").Value.ToString() Then

                                    ' UploadValues sends the collection as a form-encoded POST
                                    ' body. The response bytes are decoded as UTF-8 into resText.
                                    resBytes = client.UploadValues(temp2_app_ext.Fields("address").Value.ToString(), "POST", myparameters)
                                    resText = New UTF8Encoding().GetString(resBytes)
                                End If
                            End If
                        End If
                        temp2_app_ext.Close()
                        temp2_app_ext = Nothing
                    Catch ex As Exception
                        Err.Clear()
                        If temp2_app_ext IsNot Nothing AndAlso temp2_app_ext.State > 0 Then temp2_app_ext.Close()
                        ' Failures here (notification aside, HTTP or address lookup) are written
                        ' to both the event log and errors_log, tagged _m2.
                        eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m2")
                        Call errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m2")
                        Err.Clear()
                    Finally
                    End Try
                End If

                temp1_app_ext.Close()
                temp1_app_ext = Nothing
            Catch ex As Exception
                Err.Clear()
                ' This catch covers the cuenta and tipo lookup and its close, tagged _m2.1 to tell
                ' it apart from the posting failure above.
                eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m2.1")
                Call errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m2.1")
            End Try

        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Appends one row to hst_noty in the noty_tellatra database. If that database does not exist
    ''' yet, it is created first. The date and time come from fecha_mon and hora_mon as they stand
    ''' when this runs. Entries 0 to 7 of the argument map to cuenta, nom_cuenta, particion, tipo,
    ''' prioridad, codigo, descripcion and num_part.
    ''' </summary>
    Sub registro_notify_m2(ByVal mensaje_m2 As Object)
        Dim cuenta_aux_m2 As String = mensaje_m2(0)
        Dim nom_cuenta_aux_m2 As String = mensaje_m2(1)
        Dim particion_aux_m2 As String = mensaje_m2(2)
        Dim tipo_aux_m2 As String = mensaje_m2(3)
        Dim prioridad_aux_m2 As String = mensaje_m2(4)
        Dim codigo_aux_m2 As String = mensaje_m2(5)
        Dim descripcion_aux_m2 As String = mensaje_m2(6)
        Dim num_part_aux_m2 As String = mensaje_m2(7)
        Dim rst_noty As New ADODB.Recordset
        Dim base_noty As New ADODB.Connection
        Try
            ' Looks the schema up by name through the base_ver connection. This check runs on
            ' every call, so a database dropped while the service runs is recreated on the next
            ' event.
            rst_noty.Open("select schema_name from schemata WHERE schema_name = '" & "noty_tellatra" & "'", base_ver)
            If Not rst_noty.EOF Then
                ' carga_db opens base_noty on the named database. The insert only runs when it
                ' reports success.
                If carga_db(base_noty, "noty_tellatra") Then
                    base_noty.Execute("insert into hst_noty(fecha,hora,cuenta_mst," _
                                & "nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part)" _
                                & " VALUES('" & sql_seguro(fecha_mon) & "','" & sql_seguro(hora_mon) & "','" & sql_seguro(cuenta_aux_m2) _
                                & "','" & sql_seguro(nom_cuenta_aux_m2) & "','" & sql_seguro(particion_aux_m2) & "','" & sql_seguro(tipo_aux_m2) _
                                & "','" & sql_seguro(prioridad_aux_m2) & "','" & sql_seguro(codigo_aux_m2) & "','" & sql_seguro(descripcion_aux_m2) _
                                & "','" & sql_seguro(num_part_aux_m2) & "')")
                End If
            Else
                ' crear_basdat creates the database through base_ver. The table is then created
                ' with IF NOT EXISTS, so a database that already has hst_noty is left as it is.
                ' The same insert follows.
                If crear_basdat(base_ver, "noty_tellatra") Then
                    If carga_db(base_noty, "noty_tellatra") Then
                        base_noty.Execute("CREATE TABLE If Not exists hst_noty (fecha" _
                            & "  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,cuenta_mst  VARCHAR(25)  NULL" _
                            & ",nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(100)  NULL,tipo  VARCHAR(100)" _
                            & "  NULL,prioridad  VARCHAR(25)  NULL,codigo  VARCHAR(100)  NULL,descripcion  text" _
                            & "  NULL,num_part  VARCHAR(25)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1" _
                            & "  VARCHAR(255)  NULL,temp2  VARCHAR(255)" _
                            & "  NULL,temp4  VARCHAR(255)  NULL)")
                        base_noty.Execute("insert into hst_noty(fecha,hora,cuenta_mst," _
                                & "nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part)" _
                                & " VALUES('" & sql_seguro(fecha_mon) & "','" & sql_seguro(hora_mon) & "','" & sql_seguro(cuenta_aux_m2) _
                                & "','" & sql_seguro(nom_cuenta_aux_m2) & "','" & sql_seguro(particion_aux_m2) & "','" & sql_seguro(tipo_aux_m2) _
                                & "','" & sql_seguro(prioridad_aux_m2) & "','" & sql_seguro(codigo_aux_m2) & "','" & sql_seguro(descripcion_aux_m2) _
                                & "','" & sql_seguro(num_part_aux_m2) & "')")
                    End If
                End If
            End If
            ' The same cleanup appears in the catch below, so the recordset and the notification
            ' connection are closed whether or not the insert succeeded.
            If Not rst_noty Is Nothing Then
                If rst_noty.State > 0 Then
                    rst_noty.Close()
                End If

                rst_noty = Nothing
            End If
            If Not base_noty Is Nothing Then
                If base_noty.State > 0 Then
                    base_noty.Close()
                End If

                base_noty = Nothing
            End If

        Catch ex As Exception
            If Not rst_noty Is Nothing Then
                If rst_noty.State > 0 Then
                    rst_noty.Close()
                End If

                rst_noty = Nothing
            End If
            If Not base_noty Is Nothing Then
                If base_noty.State > 0 Then
                    base_noty.Close()
                End If

                base_noty = Nothing
            End If
            ' The error is logged and cleared, so the web post that follows still goes ahead.
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - registro_notify_m2")
            Err.Clear()
        End Try
    End Sub
End Module

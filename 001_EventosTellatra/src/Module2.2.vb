Option Strict Off
Option Explicit On

Imports System.Threading

Partial Module Module2
	
	''' <summary>
	''' Handles one alarm event passed as a positional array. It looks for a matching zone and
	''' records the event either as a pending event (temp_dat_id_m0) or straight into history
	''' (hist_dat_id_m0). It then starts a notification thread, updates the stored GPS position, and
	''' resets the account's autotest timer. Any exception not caught by an inner Try is written to
	''' the event log and to errors_log, and the rest of the processing for that event is skipped.
	''' </summary>
	Friend Sub alarm_CID(ByVal array_alarm_m0() As Object)
		
		Dim cuenta_mst As Object
		Dim num_part As Object
		Dim codigo As Object
		Dim zona_usuario As Object
		Dim tipo As Object
		Dim prioridad As Object
		Dim descrip As Object
		Dim nom_cuenta As Object
		Dim part As Object
		Dim id_disp As Object
		Dim abonado_smd As Object
		Dim dispositivo As Object
		Dim estado As Object
		Dim recep As Object
		Dim linea As Object
		Dim zn_activa As Object
		Dim text_mens_voz As Object
		Dim fecha_server As Object
		Dim hora_server As Object
		Dim longitud As Object
		Dim latitud As Object
		Dim id_disp_gps As Object
		Dim bosch_p1 As Object
		Dim bosch_p2 As Object
		Dim bosch_p3 As Object
		Dim bosch_p4 As Object
		Dim bosch_p5 As Object
		Dim bosch_p6 As Object
		Dim bosch_p7 As Object
		Dim bosch_p8 As Object
		Dim bosch_p9 As Object
		Dim bosch_p10 As Object
		Dim bosch_p11 As Object
		
		' Indexes 0 to 32 are read here, before the Try, so a shorter array throws to the caller
		' instead of being logged below.
		cuenta_mst = array_alarm_m0(0)
		num_part = array_alarm_m0(1)
		codigo = array_alarm_m0(2)
		zona_usuario = array_alarm_m0(3)
		tipo = array_alarm_m0(4)
		prioridad = array_alarm_m0(5)
		descrip = array_alarm_m0(6)
		nom_cuenta = array_alarm_m0(7)
		part = array_alarm_m0(8)
		id_disp = array_alarm_m0(9)
		abonado_smd = array_alarm_m0(10)
		dispositivo = array_alarm_m0(11)
		estado = array_alarm_m0(12)
		recep = array_alarm_m0(13)
		linea = array_alarm_m0(14)
		zn_activa = array_alarm_m0(15)
		text_mens_voz = array_alarm_m0(16)
		fecha_server = array_alarm_m0(17)
		hora_server = array_alarm_m0(18)
		longitud = array_alarm_m0(19)
		latitud = array_alarm_m0(20)
		id_disp_gps = array_alarm_m0(21)
		bosch_p1 = array_alarm_m0(22)
		bosch_p2 = array_alarm_m0(23)
		bosch_p3 = array_alarm_m0(24)
		bosch_p4 = array_alarm_m0(25)
		bosch_p5 = array_alarm_m0(26)
		bosch_p6 = array_alarm_m0(27)
		bosch_p7 = array_alarm_m0(28)
		bosch_p8 = array_alarm_m0(29)
		bosch_p9 = array_alarm_m0(30)
		bosch_p10 = array_alarm_m0(31)
		bosch_p11 = array_alarm_m0(32)
		
		Dim reg_zn As ADODB.Recordset
		reg_zn = New ADODB.Recordset
		' Declared with bound 3, so it has four slots. Only slots 0 to 2 are ever set: the zone's
		' camera URL, user and password. Any slot the zone leaves empty is sent to the
		' notification thread as an empty string.
		Dim mensaje_threads(3) As String
		mensaje_threads(0) = ""
		mensaje_threads(1) = ""
		mensaje_threads(2) = ""
		Dim objreader1 As ADODB.Recordset
		objreader1 = New ADODB.Recordset
		Dim cam_ip As String
		cam_ip = ""
		Try
			Dim mensaje_g_m As String
			mensaje_g_m = ""
			
			' If mensaje_bosch fails, mensaje_g_m stays empty and descriptions simply get no extra
			' suffix. The event is still processed.
			Try
				mensaje_g_m = mensaje_bosch(cuenta_mst, num_part, bosch_p1, bosch_p2, bosch_p3, bosch_p4, bosch_p5, bosch_p6, bosch_p7, bosch_p8, bosch_p9, bosch_p10, bosch_p11)
			Catch eg1 As Exception
				Err.Clear()
			End Try
			
			' On failure cam_ip stays empty. It is only used in the pending-event rows written
			' through temp_dat_id_m0.
			Try
				cam_ip = verifica_camera_ip(cuenta_mst, zona_usuario)
			Catch ecip As Exception
				Err.Clear()
			End Try
			
			' zona_atendida becomes True once a zone row matches, which suppresses the fallback
			' branch below. omitir_gps is set only for a deactivated zone and skips the GPS
			' update.
			Dim zona_atendida As Boolean
			Dim omitir_gps As Boolean
			zona_atendida = False
			omitir_gps = False
			
			' This replaces the recordset created at declaration, which was never opened.
			reg_zn = New ADODB.Recordset
			reg_zn.Open("select * from zonas" & " where cuenta_mst = '" & texto_sql(cuenta_mst) & "'" & " and num_part = '" & texto_sql(num_part) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
			' Zone matching runs only when the voice text is shorter than 3 characters,
			' verifica_evento accepts the code and type, and zn_activa is False. In every other
			' case the event goes to the fallback branch with its own descrip.
			If Len(text_mens_voz) < 3 Then
				If verifica_evento(codigo, tipo) = True Then
					If zn_activa = False Then
						' Linear scan in recordset order. The first row for which us_zn1_id
						' returns True is used, and Exit While stops the scan there.
						While reg_zn.EOF = False
							If us_zn1_id(reg_zn.Fields("zona").Value.ToString, zona_usuario) = True Then
								' The field is compared through its string form, so only a value
								' whose text is exactly "True" marks the zone as inactive.
								If reg_zn.Fields("inactiva").Value.ToString = "True" Then
									If idioma = "English" Then
										' History timestamps come from the server's local clock at
										' processing time, because converting to UTC and back
										' yields local time. They do not come from fecha_server or
										' hora_server.
										hist_dat_id_m0(New String() {cuenta_mst, num_part, codigo, tipo, prioridad, "Deactivate - " & reg_zn.Fields("descripcion").Value.ToString & mensaje_g_m & " - (" & zona_usuario & ")", nom_cuenta, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", recep, linea, Nothing})
									Else
										hist_dat_id_m0(New String() {cuenta_mst, num_part, codigo, tipo, prioridad, "Desactivada - " & reg_zn.Fields("descripcion").Value.ToString & mensaje_g_m & " - (" & zona_usuario & ")", nom_cuenta, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", recep, linea, Nothing})
									End If
									' A deactivated zone produces only a history row: no
									' notification thread is started and no GPS update is made.
									omitir_gps = True
								Else
									Dim rec_zn_des As ADODB.Recordset
									rec_zn_des = New ADODB.Recordset
									' When id_disp has no row in deshabilita_est, the event
									' becomes pending with status "A". When a row exists, the
									' event is written directly to history with the
									' automatic-dispatch text.
									rec_zn_des.Open("select * from deshabilita_est" & " where numero = '" & texto_sql(id_disp) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
									If rec_zn_des.EOF = True Then
										' For the ANDROID device, the description is prefixed with
										' descrip and mensaje_g_m is left out. Other devices get
										' the zone description plus mensaje_g_m.
										temp_dat_id_m0(New String() {cuenta_mst, nom_cuenta, part, tipo, prioridad, codigo & " - (" & dispositivo & ")", If(dispositivo = "ANDROID", descrip & " - " & reg_zn.Fields("descripcion").Value.ToString & " - (" & zona_usuario & ")", reg_zn.Fields("descripcion").Value.ToString & mensaje_g_m & " - (" & zona_usuario & ")"), num_part, id_disp, "A", estado, recep, linea, cam_ip, Nothing})
									Else
										If idioma = "English" Then
											hist_dat_id_m0(New String() {cuenta_mst, num_part, codigo, tipo, prioridad, reg_zn.Fields("descripcion").Value.ToString & mensaje_g_m & " - (" & zona_usuario & ")", nom_cuenta, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", recep, linea, Nothing})
										Else
											hist_dat_id_m0(New String() {cuenta_mst, num_part, codigo, tipo, prioridad, reg_zn.Fields("descripcion").Value.ToString & mensaje_g_m & " - (" & zona_usuario & ")", nom_cuenta, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", recep, linea, Nothing})
										End If
									End If
									rec_zn_des.Close()
									' Camera URL, user and password are each copied only when the
									' field is neither DBNull nor empty.
									If IsDBNull(reg_zn.Fields("url_cam").Value) = False Then
										If reg_zn.Fields("url_cam").Value.ToString <> "" Then
											mensaje_threads(0) = reg_zn.Fields("url_cam").Value.ToString
										End If
									End If
									If IsDBNull(reg_zn.Fields("url_user").Value) = False Then
										If reg_zn.Fields("url_user").Value.ToString <> "" Then
											mensaje_threads(1) = reg_zn.Fields("url_user").Value.ToString
										End If
									End If
									If IsDBNull(reg_zn.Fields("url_pass").Value) = False Then
										If reg_zn.Fields("url_pass").Value.ToString <> "" Then
											mensaje_threads(2) = reg_zn.Fields("url_pass").Value.ToString
										End If
									End If
									Dim array_2 As Object
									' The notification thread starts whether the event went to
									' pending or to history. thread_sms_whats is reassigned on
									' every call, so it only refers to the latest thread.
									array_2 = New String() {cuenta_mst, nom_cuenta, part, tipo, prioridad, codigo, reg_zn.Fields("descripcion").Value.ToString & mensaje_g_m & " - (" & zona_usuario & ")", num_part, zona_usuario, longitud, latitud, mensaje_threads(0), mensaje_threads(1), mensaje_threads(2), Nothing}
									thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
									thread_sms_whats.Start(array_2)
								End If
								zona_atendida = True
								Exit While
							End If
							reg_zn.MoveNext()
						End While
					End If
				End If
			End If
			
			' Reached when no zone matched, including every case where the filter at the top
			' skipped the scan.
			If zona_atendida = False Then
				If abonado_smd <> "" Then
					' baston_gprs handles events that carry an abonado_smd. That value then serves
					' as the GPS device key if no id_disp_gps was given.
					baston_gprs(cuenta_mst, nom_cuenta, num_part, codigo, zona_usuario, abonado_smd, id_disp, tipo, prioridad, descrip, part, dispositivo, estado, recep, linea, zn_activa, fecha_server, hora_server, longitud, latitud)
					If id_disp_gps = "" Then
						id_disp_gps = abonado_smd
					End If
				Else
					Dim rec_zn_des As ADODB.Recordset
					rec_zn_des = New ADODB.Recordset
					' Same disabled-device check as in the zone branch, but the text is built from
					' descrip because no zone description exists here.
					rec_zn_des.Open("select * from deshabilita_est" & " where numero = '" & texto_sql(id_disp) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
					If rec_zn_des.EOF = True Then
						temp_dat_id_m0(New String() {cuenta_mst, nom_cuenta, part, tipo, prioridad, codigo & " - (" & dispositivo & ")", descrip & mensaje_g_m & " - (" & zona_usuario & ")", num_part, id_disp, "A", estado, recep, linea, cam_ip, Nothing})
					Else
						If idioma = "English" Then
							hist_dat_id_m0(New String() {cuenta_mst, num_part, codigo, tipo, prioridad, descrip & mensaje_g_m & " - (" & zona_usuario & ")", nom_cuenta, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", recep, linea, Nothing})
						Else
							hist_dat_id_m0(New String() {cuenta_mst, num_part, codigo, tipo, prioridad, descrip & mensaje_g_m & " - (" & zona_usuario & ")", nom_cuenta, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", recep, linea, Nothing})
						End If
					End If
					rec_zn_des.Close()
					Dim array_1 As Object
					' mensaje_threads is always empty here, because only the zone branch that sets
					' zona_atendida fills it.
					array_1 = New String() {cuenta_mst, nom_cuenta, part, tipo, prioridad, codigo, descrip & mensaje_g_m & " - (" & zona_usuario & ")", num_part, zona_usuario, longitud, latitud, mensaje_threads(0), mensaje_threads(1), mensaje_threads(2), Nothing}
					thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
					thread_sms_whats.Start(array_1)
				End If
			End If
			
			If omitir_gps = False Then
				Dim obj_gps As ADODB.Recordset
				obj_gps = Nothing
				Try
					' A GPS update happens only when a longitude is present. The existing row is
					' looked up by id_disp_gps when one is known, otherwise by account.
					If longitud <> "" Then
						obj_gps = New ADODB.Recordset
						
						If id_disp_gps <> "" Then
							obj_gps.Open("select id_disp from gps_reg" & " where id_disp = '" & texto_sql(id_disp_gps) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
						Else
							obj_gps.Open("select cuenta_mst from gps_reg" & " where cuenta_mst = '" & texto_sql(cuenta_mst) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
						End If
						
						' No row means insert; otherwise the matching rows are updated in place.
						' For example, with id_disp_gps empty, every gps_reg row of the account is
						' overwritten with this position.
						If obj_gps.EOF = True Then
							' hora_mon and hora_server go through Date.Parse and are reformatted
							' as HH:mm:ss. An unparsable value throws, and the catch below then
							' skips both the write and hist_dat_gps.
							dbs.Execute("insert into gps_reg" & " (fecha,hora,fecha_d,hora_d,nom_cuenta,particion,tipo,codigo,descripcion,num_part,cuenta_mst,prioridad,latitud,longitud,receptor,linea,id_disp)" & " values ('" & fecha_mon & "','" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "','" & texto_sql(fecha_server) & "','" & Format(Date.Parse(hora_server), "HH:mm:ss") & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(part) & "','" & texto_sql(tipo) & "','" & texto_sql(codigo) & "','" & texto_sql(descrip) & "','" & texto_sql(num_part) & "','" & texto_sql(cuenta_mst) & "','" & texto_sql(prioridad) & "','" & texto_sql(latitud) & "','" & texto_sql(longitud) & "','" & texto_sql(recep) & "','" & texto_sql(linea) & "','" & texto_sql(id_disp_gps) & "')")
						ElseIf id_disp_gps <> "" Then
							dbs.Execute("update gps_reg" & " set cuenta_mst = '" & texto_sql(cuenta_mst) & "',nom_cuenta = '" & texto_sql(nom_cuenta) & "',num_part = '" & texto_sql(num_part) & "',particion = '" & texto_sql(part) & "', fecha = '" & fecha_mon & "',hora = '" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & texto_sql(fecha_server) & "',hora_d = '" & Format(Date.Parse(hora_server), "HH:mm:ss") & "',latitud = '" & texto_sql(latitud) & "',longitud = '" & texto_sql(longitud) & "',tipo = '" & texto_sql(tipo) & "',codigo = '" & texto_sql(codigo) & "', descripcion = '" & texto_sql(descrip) & "', id_disp = '" & texto_sql(id_disp_gps) & "' where  id_disp = '" & texto_sql(id_disp_gps) & "'")
						Else
							dbs.Execute("update gps_reg" & " set  cuenta_mst = '" & texto_sql(cuenta_mst) & "',nom_cuenta = '" & texto_sql(nom_cuenta) & "',num_part = '" & texto_sql(num_part) & "',particion = '" & texto_sql(part) & "', fecha = '" & fecha_mon & "',hora = '" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & texto_sql(fecha_server) & "',hora_d = '" & Format(Date.Parse(hora_server), "HH:mm:ss") & "',latitud = '" & texto_sql(latitud) & "',longitud = '" & texto_sql(longitud) & "',tipo = '" & texto_sql(tipo) & "',codigo = '" & texto_sql(codigo) & "', descripcion = '" & texto_sql(descrip) & "', id_disp = '" & texto_sql(id_disp_gps) & "' where cuenta_mst = '" & texto_sql(cuenta_mst) & "'")
						End If
						obj_gps.Close()
						obj_gps = Nothing
						' Runs after each successful insert or update, adding this position
						' through hist_dat_gps.
						hist_dat_gps(New String() {cuenta_mst, num_part, nom_cuenta, part, hora_server, fecha_server, latitud, longitud, codigo, tipo, descrip, prioridad, recep, linea, id_disp_gps, Nothing})
					End If
				Catch e1 As Exception
					Err.Clear()
					If Not obj_gps Is Nothing Then
						If obj_gps.State > ADODB.ObjectStateEnum.adStateClosed Then
							obj_gps.Close()
						End If
						obj_gps = Nothing
					End If
					eventlog_control.WriteEntry("Alarm CID modulo 2 - hist_dat_gps" & " - " & e1.Message)
				End Try
			End If
			
			objreader1.Open("select * from autotest" & " where cuenta_mst = '" & texto_sql(cuenta_mst) & "'" & " and num_part = '" & texto_sql(num_part) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
			If objreader1.EOF = False Then
				If IsDBNull(objreader1.Fields("sincronico").Value) = False Then
					' Only when sincronico is present and reads "False" is the timer restarted:
					' temp1 is set to '0', and hor_ini and fecha are set to the current local
					' time. A null or "True" value leaves the row untouched.
					If objreader1.Fields("sincronico").Value.ToString = "False" Then
						dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & texto_sql(cuenta_mst) & "' and num_part = '" & texto_sql(num_part) & "'")
					End If
				End If
			End If
			
			If Not objreader1 Is Nothing Then
				' Close is called only on an open recordset, since calling Close on a closed one
				' would throw.
				If objreader1.State > ADODB.ObjectStateEnum.adStateClosed Then
					objreader1.Close()
				End If
				objreader1 = Nothing
			End If
			If Not reg_zn Is Nothing Then
				If reg_zn.State > ADODB.ObjectStateEnum.adStateClosed Then
					reg_zn.Close()
				End If
				reg_zn = Nothing
			End If
		Catch ex As Exception
			' Releases both recordsets the same way as the normal path, then logs the message with
			' the account, partition, code and description to identify the event.
			Err.Clear()
			If Not reg_zn Is Nothing Then
				If reg_zn.State > ADODB.ObjectStateEnum.adStateClosed Then
					reg_zn.Close()
				End If
				reg_zn = Nothing
			End If
			If Not objreader1 Is Nothing Then
				If objreader1.State > ADODB.ObjectStateEnum.adStateClosed Then
					objreader1.Close()
				End If
				objreader1 = Nothing
			End If
			eventlog_control.WriteEntry("Alarm CID modulo 2 - " & ex.Message)
			errors_log(ex.Message, "Servidor - Module2.0 - hist_dat_gps" & cuenta_mst & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & part & " descrip: " & descrip)
		End Try
	End Sub
	
	''' <summary>
	''' Returns an empty string for DBNull. Otherwise it converts to text and doubles each single
	''' quote so the value can sit inside a quoted SQL literal, for example it's becomes it''s.
	''' </summary>
	Private Function texto_sql(ByVal valor As Object) As String
		If IsDBNull(valor) Then
			Return ""
		End If
		Return Replace(CStr(valor), "'", "''")
	End Function
End Module

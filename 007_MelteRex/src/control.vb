' Polls a schedule table of expected guard shifts and raises a missing-watchman alarm when a
' shift's start time has passed today with no entry recorded. vig_ctr_ing runs an endless loop
' that reads every row of control_ingreso, filters by weekday, time and required fields, and hands
' each match to busca_falto_vig. busca_falto_vig flags a shift at most once by writing to
' no_ingreso, then starts a thread running busca_falto_dlg with the alarm fields. After each pass,
' limpiar_vig deletes ingreso and no_ingreso rows not dated today, so flags and entries reset
' daily.
Imports ADODB
Partial Module control
	''' <summary>
	''' Shared by every alarm; it only ever refers to the most recently started busca_falto_dlg
	''' thread, and earlier threads keep running on their own.
	''' </summary>
	Dim thread_sin_ap_glg As Threading.Thread
	''' <summary>
	''' Never returns normally: the outer While (1) is infinite, and any exception ends the loop, is
	''' logged, and then inicia_vig_ctr_ing is called.
	''' </summary>
	Friend Sub vig_ctr_ing()
		Dim rs_vig As Recordset
		Try
			While (1)
				' With Monday as first day, 1 is Monday and 7 is Sunday, matching the lunes to domingo
				' columns below. Computed on every pass.
				Dim day_week As Integer = Weekday(Now, FirstDayOfWeek.Monday)
				rs_vig = New Recordset
				' The table is reopened on every pass, so schedule edits take effect within one
				' cycle.
				rs_vig.Open("select * from control_ingreso", dbs_vigilancia, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
				While Not rs_vig.EOF
					If day_week = 1 Then
						' DateTime.Parse throws on an unparsable hora value, which ends the whole
						' loop through the Catch below rather than skipping the row.
						Dim inicio As String = Format(DateTime.Parse(rs_vig.Fields("hora").Value.ToString), "HH:mm:ss")
						Dim fin As String = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
						' Both sides are zero-padded 24-hour strings, so text order matches time
						' order; e.g. "08:00:00" < "14:30:05" fires a row scheduled at 08:00 once
						' it is 14:30:05, and it stays eligible for the rest of the day.
						If inicio < fin Then
							' A Boolean field gives "True" from ToString, so only rows marked for
							' today's column pass; turno and puestos must then be neither null nor
							' empty.
							If rs_vig.Fields("lunes").Value.ToString = "True" Then
								If Not IsDBNull(rs_vig.Fields("turno").Value) Then
									If rs_vig.Fields("turno").Value.ToString <> "" Then
										If Not IsDBNull(rs_vig.Fields("puestos").Value) Then
											If rs_vig.Fields("puestos").Value.ToString <> "" Then
												' Val turns a non-numeric turno into 0 instead of
												' failing. The loop acts only through the call's
												' side effects.
												If busca_falto_vig(rs_vig.Fields("cuenta_mst").Value.ToString, rs_vig.Fields("cliente").Value.ToString, rs_vig.Fields("empresa").Value.ToString, Val(rs_vig.Fields("turno").Value.ToString), rs_vig.Fields("puestos").Value.ToString, rs_vig.Fields("estacion").Value.ToString) Then
												Else
												End If
											End If
										End If
									End If
								End If
							End If
						End If
					ElseIf day_week = 2 Then
						Dim inicio As String = Format(DateTime.Parse(rs_vig.Fields("hora").Value.ToString), "HH:mm:ss")
						Dim fin As String = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
						If inicio < fin Then
							If rs_vig.Fields("martes").Value.ToString = "True" Then
								If Not IsDBNull(rs_vig.Fields("turno").Value) Then
									If rs_vig.Fields("turno").Value.ToString <> "" Then
										If Not IsDBNull(rs_vig.Fields("puestos").Value) Then
											If rs_vig.Fields("puestos").Value.ToString <> "" Then
												If busca_falto_vig(rs_vig.Fields("cuenta_mst").Value.ToString, rs_vig.Fields("cliente").Value.ToString, rs_vig.Fields("empresa").Value.ToString, Val(rs_vig.Fields("turno").Value.ToString), rs_vig.Fields("puestos").Value.ToString, rs_vig.Fields("estacion").Value.ToString) Then
												Else
												End If
											End If
										End If
									End If
								End If
							End If
						End If
					ElseIf day_week = 3 Then
						Dim inicio As String = Format(DateTime.Parse(rs_vig.Fields("hora").Value.ToString), "HH:mm:ss")
						Dim fin As String = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
						If inicio < fin Then
							If rs_vig.Fields("miercoles").Value.ToString = "True" Then
								If Not IsDBNull(rs_vig.Fields("turno").Value) Then
									If rs_vig.Fields("turno").Value.ToString <> "" Then
										If Not IsDBNull(rs_vig.Fields("puestos").Value) Then
											If rs_vig.Fields("puestos").Value.ToString <> "" Then
												If busca_falto_vig(rs_vig.Fields("cuenta_mst").Value.ToString, rs_vig.Fields("cliente").Value.ToString, rs_vig.Fields("empresa").Value.ToString, Val(rs_vig.Fields("turno").Value.ToString), rs_vig.Fields("puestos").Value.ToString, rs_vig.Fields("estacion").Value.ToString) Then
												Else
												End If
											End If
										End If
									End If
								End If
							End If
						End If
					ElseIf day_week = 4 Then
						Dim inicio As String = Format(DateTime.Parse(rs_vig.Fields("hora").Value.ToString), "HH:mm:ss")
						Dim fin As String = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
						If inicio < fin Then
							If rs_vig.Fields("jueves").Value.ToString = "True" Then
								If Not IsDBNull(rs_vig.Fields("turno").Value) Then
									If rs_vig.Fields("turno").Value.ToString <> "" Then
										If Not IsDBNull(rs_vig.Fields("puestos").Value) Then
											If rs_vig.Fields("puestos").Value.ToString <> "" Then
												If busca_falto_vig(rs_vig.Fields("cuenta_mst").Value.ToString, rs_vig.Fields("cliente").Value.ToString, rs_vig.Fields("empresa").Value.ToString, Val(rs_vig.Fields("turno").Value.ToString), rs_vig.Fields("puestos").Value.ToString, rs_vig.Fields("estacion").Value.ToString) Then
												Else
												End If
											End If
										End If
									End If
								End If
							End If
						End If
					ElseIf day_week = 5 Then
						Dim inicio As String = Format(DateTime.Parse(rs_vig.Fields("hora").Value.ToString), "HH:mm:ss")
						Dim fin As String = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
						If inicio < fin Then
							If rs_vig.Fields("viernes").Value.ToString = "True" Then
								If Not IsDBNull(rs_vig.Fields("turno").Value) Then
									If rs_vig.Fields("turno").Value.ToString <> "" Then
										If Not IsDBNull(rs_vig.Fields("puestos").Value) Then
											If rs_vig.Fields("puestos").Value.ToString <> "" Then
												If busca_falto_vig(rs_vig.Fields("cuenta_mst").Value.ToString, rs_vig.Fields("cliente").Value.ToString, rs_vig.Fields("empresa").Value.ToString, Val(rs_vig.Fields("turno").Value.ToString), rs_vig.Fields("puestos").Value.ToString, rs_vig.Fields("estacion").Value.ToString) Then
												Else
												End If
											End If
										End If
									End If
								End If
							End If
						End If
					ElseIf day_week = 6 Then
						Dim inicio As String = Format(DateTime.Parse(rs_vig.Fields("hora").Value.ToString), "HH:mm:ss")
						Dim fin As String = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
						If inicio < fin Then
							If rs_vig.Fields("sabado").Value.ToString = "True" Then
								If Not IsDBNull(rs_vig.Fields("turno").Value) Then
									If rs_vig.Fields("turno").Value.ToString <> "" Then
										If Not IsDBNull(rs_vig.Fields("puestos").Value) Then
											If rs_vig.Fields("puestos").Value.ToString <> "" Then
												If busca_falto_vig(rs_vig.Fields("cuenta_mst").Value.ToString, rs_vig.Fields("cliente").Value.ToString, rs_vig.Fields("empresa").Value.ToString, Val(rs_vig.Fields("turno").Value.ToString), rs_vig.Fields("puestos").Value.ToString, rs_vig.Fields("estacion").Value.ToString) Then
												Else
												End If
											End If
										End If
									End If
								End If
							End If
						End If
					ElseIf day_week = 7 Then
						Dim inicio As String = Format(DateTime.Parse(rs_vig.Fields("hora").Value.ToString), "HH:mm:ss")
						Dim fin As String = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
						If inicio < fin Then
							If rs_vig.Fields("domingo").Value.ToString = "True" Then
								If Not IsDBNull(rs_vig.Fields("turno").Value) Then
									If rs_vig.Fields("turno").Value.ToString <> "" Then
										If Not IsDBNull(rs_vig.Fields("puestos").Value) Then
											If rs_vig.Fields("puestos").Value.ToString <> "" Then
												busca_falto_vig(rs_vig.Fields("cuenta_mst").Value.ToString, rs_vig.Fields("cliente").Value.ToString, rs_vig.Fields("empresa").Value.ToString, Val(rs_vig.Fields("turno").Value.ToString), rs_vig.Fields("puestos").Value.ToString, rs_vig.Fields("estacion").Value.ToString)
											End If
										End If
									End If
								End If
							End If
						End If
					End If
					' Reached for every row, including rows filtered out above, so the walk always
					' ends at EOF.
					rs_vig.MoveNext()
				End While
				rs_vig.Close()
				rs_vig = Nothing
				' Half-second pause between full passes over the schedule.
				Threading.Thread.Sleep(500)
				' Purging after each pass keeps ingreso and no_ingreso limited to today, which is
				' what lets busca_falto_vig flag the same shift again on a later day.
				limpiar_vig()
			End While
		Catch ex As Exception
			Err.Clear()
			' State above 0 means the recordset is still open, so it is closed only in that case
			' before restarting.
			If Not rs_vig Is Nothing Then
				If rs_vig.State > 0 Then rs_vig.Close()
				rs_vig = Nothing
			End If
			errors_log(ex.Message, "Control de Eventos - control - vig_crt_ing")
			inicia_vig_ctr_ing()
		End Try
	End Sub
	''' <summary>
	''' Errors here are logged and swallowed, so a failed purge does not stop the polling loop.
	''' </summary>
	Private Sub limpiar_vig()
		Try
			' fecha in ingreso is compared through date_format, keeping only rows whose calendar
			' day is today in local time.
			dbs_vigilancia.Execute("delete from ingreso where date_format(fecha, '%Y-%m-%d') != '" & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & "'")
			' no_ingreso stores fecha as text in the dd-MM-yyyy HH:mm:ss form written by
			' busca_falto_vig, so str_to_date parses it first; rows that fail to parse give NULL,
			' and the != test then deletes nothing for them.
			dbs_vigilancia.Execute("delete from no_ingreso where date_format(str_to_date(fecha, '%d-%m-%Y %H:%i:%s'), '%Y-%m-%d') != '" & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & "'")
		Catch ex As Exception
			Err.Clear()
			errors_log(ex.Message, "Control de Eventos - control - vig_crt_ing _limpiar_vig")
		End Try
	End Sub
	''' <summary>
	''' Builds a parameterized ADO command whose ? placeholders are filled in order by valores, each
	''' as a varchar input.
	''' </summary>
	Private Function comando_sql(conexion As Connection, sql As String, ParamArray valores() As String) As Command
		Dim cmd As New Command
		cmd.ActiveConnection = conexion
		cmd.CommandText = sql
		For Each valor As String In valores
			' ADO needs a positive size for variable-length parameters, so an empty string still
			' gets size 1.
			cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(Len(valor), 1), valor))
		Next
		Return cmd
	End Function
	''' <summary>
	''' Every path returns the Boolean default False; any exception is cleared and ignored, so a
	''' failed lookup simply raises no alarm for that pass.
	''' </summary>
	Private Function busca_falto_vig(cuenta_mst As String, cliente As String, empresa As String, turno As Integer, puestos As String, estacion As String) As Boolean
		Try
			Dim rs_ing As New Recordset
			' A matching entry for this account, shift and post means the guard arrived, and no
			' alarm is raised.
			rs_ing.Open(comando_sql(dbs_vigilancia, "select * from ingreso where cuenta_mst = ? and turno = ? and puestos = ?", cuenta_mst, CStr(turno), puestos), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
			If Not rs_ing.EOF Then
				rs_ing.Close()
				rs_ing = Nothing
				Return False
			End If
			rs_ing.Close()
			rs_ing = Nothing
			Dim rs_ningr As New Recordset
			' no_ingreso matches on puesto (singular) while ingreso uses puestos, both fed from
			' the same puestos argument.
			rs_ningr.Open(comando_sql(dbs_vigilancia, "select cuenta_mst from no_ingreso where cuenta_mst = ? and turno = ? and puesto = ?", cuenta_mst, CStr(turno), puestos), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
			' Only the first detection inserts a row; later passes find it and skip, so each shift
			' is alarmed at most once per day until limpiar_vig removes it.
			If rs_ningr.EOF Then
				comando_sql(dbs_vigilancia, "insert into no_ingreso (cuenta_mst, cliente, fecha, turno, empresa, puesto,estacion)values(?,?,?,?,?,?,?)", cuenta_mst, cliente, Format(Now.ToUniversalTime.ToLocalTime, "dd-MM-yyyy HH:mm:ss"), CStr(turno), empresa, puestos, estacion).Execute()
				Dim name As String = ""
				If idioma = "English" Then
					name = "WATCHMAN MISSING"
				Else
					name = "VIGILANTE FALTO"
				End If
				Dim rs As New Recordset
				Dim partition As String
				Dim num_part As String
				' Partition data comes from the dbs connection, not dbs_vigilancia, and only
				' partition number 001 is looked up.
				rs.Open(comando_sql(dbs, "select cuenta_mst,num_part,particion from particiones where cuenta_mst = ? and num_part = '001'", cuenta_mst), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
				If Not rs.EOF Then
					partition = rs.Fields("particion").Value.ToString
					num_part = rs.Fields("num_part").Value.ToString
				Else
					' Without a partition row, a localized placeholder label is used and num_part
					' still defaults to "001".
					If idioma = "English" Then
						partition = "NO FOUND"
						num_part = "001"
					Else
						partition = "NO ENCONTRADO"
						num_part = "001"
					End If
				End If
				If idioma = "English" Then
					' Dim arr(9) gives ten slots, 0 through 9; slots 0 to 8 are filled and slot 9
					' stays Nothing.
					Dim arr(9) As String
					arr(0) = cuenta_mst
					arr(1) = cliente
					arr(2) = partition
					arr(3) = "MISSING WATCHMAN"
					arr(4) = "Name: " & name & " - Company: " & empresa & " - (Turn: " & turno & ") Positions: (" & puestos & ")"
					arr(5) = "VIGF"
					arr(6) = "2"
					arr(7) = num_part
					arr(8) = estacion
					' The array is passed as the thread's start object, so busca_falto_dlg runs
					' off this loop and the polling does not wait for it.
					thread_sin_ap_glg = New Threading.Thread(AddressOf busca_falto_dlg)
					thread_sin_ap_glg.Start(arr)
				Else
					Dim arr(9) As String
					arr(0) = cuenta_mst
					arr(1) = cliente
					arr(2) = partition
					arr(3) = "VIGILANTE FALTO"
					arr(4) = "Nombre: " & name & " - Empresa: " & empresa & " - (Turno: " & turno & ") Puesto: (" & puestos & ")"
					arr(5) = "VIGF"
					arr(6) = "2"
					arr(7) = num_part
					arr(8) = estacion
					thread_sin_ap_glg = New Threading.Thread(AddressOf busca_falto_dlg)
					thread_sin_ap_glg.Start(arr)
				End If
			End If
			' Reached only when the no_ingreso lookup and any alarm setup succeed; an exception
			' skips this close.
			rs_ningr.Close()
			rs_ningr = Nothing
		Catch ex As Exception
			Err.Clear()
		End Try
	End Function
End Module

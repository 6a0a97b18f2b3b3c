' Routes one GPRS tag event according to two lookups on dbs. If the tag has a row in tag_gprs with
' a non-blank nombre, the station number is then looked up in deshabilita_est. With no such row,
' the event is queued through temp_dat_id_m2 with the name, and a background thread sends the
' alerts; with a row, it goes straight to history through hist_dat_id as an automatic dispatch. An
' unknown tag or a blank name is queued without the name, and both recordsets are closed in
' Finally.
Partial Public Class modulo_eventos


    Private Function baston_gprs(ByVal cuenta_bt_gprs_m2 As String, ByVal nom_cuenta_bt_gprs_m2 As String, ByVal num_part_bt_gprs_m2 As String, ByVal codigo_bt_gprs_m2 As String, ByVal us_zn_bt_gprs_m2 As String, ByVal tag_gprs_m2 As String, ByVal num_est_bt_gprs_m2 As String, ByVal tipo_bt_gprs_m2 As String, ByVal prioridad_bt_gprs_m2 As String, ByVal descripcion_bt_gprs_m2 As String, ByVal particion_bt_gprs_m2 As String, ByVal canal_bt_gprs_m2 As String, ByVal procedimiento_bt_gprs_m2 As String, ByVal receptor_bt_gprs_m2 As String, ByVal linea_bt_gprs_m2 As String, ByVal no_busca_zona_bt_gprs_m2 As String, ByVal fecha_g_bt_gprs_m2 As String, ByVal hora_g_bt_gprs_m2 As String, ByVal longitud_bt_gprs_m2 As String, ByVal latitud_bt_gprs_m2 As String) As Boolean

      Dim conexion_gps As ADODB.Recordset
      conexion_gps = New ADODB.Recordset
      Dim conexion As ADODB.Recordset

      Try
        Dim comando_gps As New ADODB.Command
        comando_gps.ActiveConnection = dbs
        comando_gps.CommandText = "select * from tag_gprs where  tag_gprs = ?"
        ' The If turns Nothing into an empty string, and Math.Max keeps the size at least 1, since
        ' Len of an empty value is 0; a tag "ABCD" gets size 4.
        comando_gps.Parameters.Append(comando_gps.CreateParameter("tag_gprs", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(tag_gprs_m2)), If(tag_gprs_m2, "")))
        ' Only EOF and the nombre field of the first matching row are read, so a read-only cursor
        ' is enough.
        conexion_gps.Open(comando_gps, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
        If conexion_gps.EOF = False Then

          ' And evaluates both sides, but a null name does not throw because DBNull ToString gives
          ' an empty string. A known tag with a blank name is queued without the name, as an
          ' unknown tag is, and sends no alert.
          If IsDBNull(conexion_gps.Fields("nombre").Value) = False And conexion_gps.Fields("nombre").Value.ToString <> "" Then

            conexion = New ADODB.Recordset
            Dim comando_est As New ADODB.Command
            comando_est.ActiveConnection = dbs
            comando_est.CommandText = "select * from deshabilita_est where numero = ?"
            ' Any row for this station number, whatever its columns hold, sends the event to
            ' history instead of the live queue.
            comando_est.Parameters.Append(comando_est.CreateParameter("numero", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(num_est_bt_gprs_m2)), If(num_est_bt_gprs_m2, "")))
            conexion.Open(comando_est, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' EOF means the station has no row in deshabilita_est, the only path that raises a
            ' live event.
            If conexion.EOF = True Then

              ' Description, name and zone are joined; description "Panic", name "Unit 3" and zone
              ' "5" give "Panic - Unit 3 - (5)". The two empty slots and the trailing Nothing keep
              ' the array at 15 elements.
              temp_dat_id_m2({cuenta_bt_gprs_m2, nom_cuenta_bt_gprs_m2, particion_bt_gprs_m2, tipo_bt_gprs_m2, prioridad_bt_gprs_m2, codigo_bt_gprs_m2 & " - (" & canal_bt_gprs_m2 & ")", descripcion_bt_gprs_m2 & " - " & conexion_gps.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m2 & ")", num_part_bt_gprs_m2, num_est_bt_gprs_m2, "", procedimiento_bt_gprs_m2, receptor_bt_gprs_m2, linea_bt_gprs_m2, "", Nothing})
              'llamada al sms y envio de msj del proyecto
              thread_sms_whats = New Threading.Thread(AddressOf send_sms_msj_whats_group_gps)
              ' Each event starts its own thread, and the shared field keeps only the latest one.
              ' The name is read into a string before Start, so the thread does not use
              ' conexion_gps, which Finally closes.
              thread_sms_whats.Start(New Object() {cuenta_bt_gprs_m2, num_part_bt_gprs_m2, nom_cuenta_bt_gprs_m2, tag_gprs_m2, longitud_bt_gprs_m2, latitud_bt_gprs_m2, fecha_g_bt_gprs_m2, hora_g_bt_gprs_m2, tipo_bt_gprs_m2, prioridad_bt_gprs_m2, codigo_bt_gprs_m2, descripcion_bt_gprs_m2, particion_bt_gprs_m2, us_zn_bt_gprs_m2, conexion_gps.Fields("nombre").Value.ToString(), Nothing})
            Else

              ' Only the note text depends on idioma; any other value gets the Spanish note. The
              ' row is stamped with the current local time, not fecha_g or hora_g, and hora_mon
              ' goes in front of the note.
              If idioma = "English" Then
                hist_dat_id({cuenta_bt_gprs_m2, num_part_bt_gprs_m2, codigo_bt_gprs_m2, tipo_bt_gprs_m2, prioridad_bt_gprs_m2, descripcion_bt_gprs_m2 & " - " & conexion_gps.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m2 & ")", nom_cuenta_bt_gprs_m2, particion_bt_gprs_m2, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Automatic Dispatch System - No Procedure Selected Event", receptor_bt_gprs_m2, linea_bt_gprs_m2, Nothing})
              Else
                hist_dat_id({cuenta_bt_gprs_m2, num_part_bt_gprs_m2, codigo_bt_gprs_m2, tipo_bt_gprs_m2, prioridad_bt_gprs_m2, descripcion_bt_gprs_m2 & " - " & conexion_gps.Fields("nombre").Value.ToString & " - (" & us_zn_bt_gprs_m2 & ")", nom_cuenta_bt_gprs_m2, particion_bt_gprs_m2, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), hora_mon & " Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_bt_gprs_m2, linea_bt_gprs_m2, Nothing})
              End If

            End If
            ' State above 0 means open, so the later checks and Finally skip a recordset that is
            ' already closed.
            If Not conexion Is Nothing Then
              If conexion.State > 0 Then conexion.Close()
            End If

          Else
            ' A failed queue is logged and not rethrown, so the function still returns True.
            Try
              temp_dat_id_m2({cuenta_bt_gprs_m2, nom_cuenta_bt_gprs_m2, particion_bt_gprs_m2, tipo_bt_gprs_m2, prioridad_bt_gprs_m2, codigo_bt_gprs_m2 & " - (" & canal_bt_gprs_m2 & ")", descripcion_bt_gprs_m2 & " - (" & us_zn_bt_gprs_m2 & ")", num_part_bt_gprs_m2, num_est_bt_gprs_m2, "", procedimiento_bt_gprs_m2, receptor_bt_gprs_m2, linea_bt_gprs_m2, "", Nothing})
            Catch ex As Exception
              Err.Clear()
              errors_log(ex.Message, "Servidor - Module2.2 - BastronGprs TempId")
            End Try
          End If

          ' In the blank-name branch conexion was never assigned and is still Nothing, so this
          ' guard only acts after the station lookup.
          If Not conexion Is Nothing Then
            If conexion.State > 0 Then conexion.Close()
          End If

        Else
          'Debe crear en la tabla tempDatID la siguiente información, 
          'para que pueda ser interpretados por el subprocedimiento /*CALL temp_dat_id*/;

          Try
            ' An unknown tag is queued like a blank name, with no name in the description and no
            ' alert thread.
            temp_dat_id_m2({cuenta_bt_gprs_m2, nom_cuenta_bt_gprs_m2, particion_bt_gprs_m2, tipo_bt_gprs_m2, prioridad_bt_gprs_m2, codigo_bt_gprs_m2 & " - (" & canal_bt_gprs_m2 & ")", descripcion_bt_gprs_m2 & " - (" & us_zn_bt_gprs_m2 & ")", num_part_bt_gprs_m2, num_est_bt_gprs_m2, "", procedimiento_bt_gprs_m2, receptor_bt_gprs_m2, linea_bt_gprs_m2, "", Nothing})
          Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.2 - BastronGprs TempId")
          End Try

        End If
        If Not conexion_gps Is Nothing Then
          If conexion_gps.State > 0 Then conexion_gps.Close()
        End If

        ' True once the event is handled; the Catch below returns False.
        Return True

      Catch ex As Exception
        Err.Clear()
        ' Account, partition, code and description are added to the log entry so the failing event
        ' can be found.
        errors_log(ex.Message(), "Servidor - Module2.2 - GRPS Event" & cuenta_bt_gprs_m2 & " - " & nom_cuenta_bt_gprs_m2 & " num_part: " & num_part_bt_gprs_m2 & " codigo: " & codigo_bt_gprs_m2 & " particion:" & particion_bt_gprs_m2 & " descrip: " & descripcion_bt_gprs_m2)
        Return False
      Finally
        ' Runs on both return paths; afterwards both variables are set to Nothing.
        If Not conexion_gps Is Nothing Then
          If conexion_gps.State > 0 Then conexion_gps.Close()
        End If
        If Not conexion Is Nothing Then
          If conexion.State > 0 Then conexion.Close()
        End If
        conexion_gps = Nothing
        conexion = Nothing
      End Try

    End Function

End Class

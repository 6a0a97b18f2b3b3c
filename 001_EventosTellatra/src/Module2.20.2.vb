' Retries saving one event's history record on the current thread by packing its fields into a
' string array for hist_dat_id_m0, and logs a repeated failure instead of retrying it again.
Partial Module Module2
    ''' <summary>
    ''' Set while this thread runs a retry, so a retry that fails again is not retried once more.
    ''' </summary>
    <ThreadStatic> Private reintento_hist As Boolean

    Private Sub re_hist_dat_id(cuenta_m0 As String, num_part_m0 As String, codigo_m0 As String, tipo_m0 As String, prioridad_m0 As Integer,
                                descripcion_m0 As String, nom_cuenta_m0 As String, particion_m0 As String, hora_d_m0 As DateTime,
                                fecha_d_m0 As DateTime, comentario_m0 As String, receptor_m0 As String, linea_m0 As String)
        ' A call made while this thread's retry is still running returns here, so the retry cannot
        ' nest.
        If reintento_hist Then Exit Sub
        reintento_hist = True
        Try

            ' CStr formats the priority and dates using the current culture.
            hist_dat_id_m0(New String() {cuenta_m0, num_part_m0, codigo_m0, tipo_m0, CStr(prioridad_m0), descripcion_m0, nom_cuenta_m0, particion_m0, CStr(hora_d_m0), CStr(fecha_d_m0), comentario_m0, receptor_m0, linea_m0, Nothing})

        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - re-hist_dat_id_m0 -  " & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " codigo: " & codigo_m0 & " particion:" & particion_m0 & " descrip: " & descripcion_m0)
        End Try

        ' Reset after success or a logged failure so a later event on this thread can retry.
        reintento_hist = False
    End Sub

End Module

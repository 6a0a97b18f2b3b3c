Partial Module Module2_6

    ''' <summary>
    ''' Set while this thread runs a retry, so a retry that fails again is not retried once more.
    ''' </summary>
    <ThreadStatic> Private reintento_hist As Boolean

    ''' <summary>
    ''' FORZAR RE-PROCESAMIENTO DEL MENSAJE EN HISTORIAL
    ''' EN CASO DE QUE UNA ZONA / USUARIO SEA AÑADIDO DURANTE EL TIEMPO DE ESPERA
    ''' </summary>
    Private Sub re_hist_dat_id(cuenta_m6 As String, num_part_m6 As String, codigo_m6 As String, tipo_m6 As String, prioridad_m6 As Integer, _
    descripcion_m6 As String, nom_cuenta_m6 As String, particion_m6 As String, _
    hora_d_m6 As DateTime, fecha_d_m6 As DateTime, _
     comentario_m6 As String, receptor_m6 As String, linea_m6 As String)
        If reintento_hist Then Exit Sub
        reintento_hist = True

        Try

            ' Elements are read by position, so this order must not change; the fourteenth slot
            ' stays Nothing. CStr formats both dates in the current culture.
            Dim array5 As String() = {cuenta_m6, num_part_m6, codigo_m6, tipo_m6, CStr(prioridad_m6), descripcion_m6, nom_cuenta_m6, particion_m6, CStr(hora_d_m6), CStr(fecha_d_m6), comentario_m6, receptor_m6, linea_m6, Nothing}
            hist_dat_id(array5)

        Catch ex As Exception
            Err.Clear()
            ' Failures are only logged, never rethrown, so the caller cannot tell whether
            ' re-processing ran.
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - re-hist_dat_id -  " & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & _
                        num_part_m6 & " codigo: " & codigo_m6 & " particion:" & particion_m6 & " descrip: " & descripcion_m6)
        End Try


        reintento_hist = False
    End Sub


End Module

' Retries a history write on the current thread by packing the separate event fields into the
' array that hist_dat_id takes, and logs any failure instead of rethrowing it.
Partial Module Module2_9
    ''' <summary>
    ''' Set while this thread runs a retry, so a retry that fails again is not retried once more.
    ''' </summary>
    <ThreadStatic> Private reintento_hist As Boolean

    Private Sub re_hist_dat_id(ByVal cuenta_m9 As String, ByVal num_part_m9 As String, ByVal codigo_m9 As String, ByVal tipo_m9 As String, ByVal prioridad_m9 As Integer, ByVal descripcion_m9 As String, ByVal nom_cuenta_m9 As String, ByVal particion_m9 As String, ByVal hora_d_m9 As Date, ByVal fecha_d_m9 As Date, ByVal comentario_m9 As String, ByVal receptor_m9 As String, ByVal linea_m9 As String)
        ' A call made while this thread is already running a retry returns without doing anything.
        If reintento_hist Then Exit Sub
        reintento_hist = True
        Try

            ' CStr turns the priority and both dates into text in the current culture; the
            ' fourteenth slot is left Nothing.
            hist_dat_id(New String() {cuenta_m9, num_part_m9, codigo_m9, tipo_m9, CStr(prioridad_m9), descripcion_m9, nom_cuenta_m9, particion_m9, CStr(hora_d_m9), CStr(fecha_d_m9), comentario_m9, receptor_m9, linea_m9, Nothing})

        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - re-hist_dat_id -  " & cuenta_m9 & " - " & nom_cuenta_m9 & " num_part: " & num_part_m9 & " codigo: " & codigo_m9 & " particion:" & particion_m9 & " descrip: " & descripcion_m9)
        End Try
        ' Clearing the flag lets later events on this thread be retried.
        reintento_hist = False
    End Sub

End Module

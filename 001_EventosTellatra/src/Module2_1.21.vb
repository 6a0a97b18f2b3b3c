' Retries storing one event's history by passing its fields as one array to hist_dat_id, with a
' per-thread flag so a retry never starts another.
Partial Module Module2_1
    ''' <summary>
    ''' Set while this thread runs a retry, so a retry that fails again is not retried once more.
    ''' </summary>
    <ThreadStatic> Private reintento_hist As Boolean

    Private Sub re_hist_dat_id(ByVal cuenta_m1 As String, ByVal num_part_m1 As String, ByVal codigo_m1 As String, ByVal tipo_m1 As String, ByVal prioridad_m1 As Integer, ByVal descripcion_m1 As String, ByVal nom_cuenta_m1 As String, ByVal particion_m1 As String, ByVal hora_d_m1 As Date, ByVal fecha_d_m1 As Date, ByVal comentario_m1 As String, ByVal receptor_m1 As String, ByVal linea_m1 As String)
        ' A call made while this thread is already retrying returns at once and does nothing.
        If reintento_hist Then Exit Sub
        reintento_hist = True

        Try

            ' The thirteen fields go in a fixed order, followed by a trailing Nothing.
            hist_dat_id(New String() {cuenta_m1, num_part_m1, codigo_m1, tipo_m1, CStr(prioridad_m1), descripcion_m1, nom_cuenta_m1, particion_m1, CStr(hora_d_m1), CStr(fecha_d_m1), comentario_m1, receptor_m1, linea_m1, Nothing})

        Catch ex As Exception
            Err.Clear()
            ' A failed retry is logged with the event's identifying fields and is not rethrown.
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - re-hist_dat_id -  " & cuenta_m1 & " - " & nom_cuenta_m1 & " num_part: " & num_part_m1 & " codigo: " & codigo_m1 & " particion:" & particion_m1 & " descrip: " & descripcion_m1)
        End Try
        reintento_hist = False
    End Sub



End Module

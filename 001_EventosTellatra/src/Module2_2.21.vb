' Calls hist_dat_id once more with an event's fields, using a per-thread flag so the retry is not
' nested, and logs any failure instead of rethrowing it.
Partial Module Module2_2

    ''' <summary>
    ''' Set while this thread runs a retry, so a retry that fails again is not retried once more.
    ''' </summary>
    <ThreadStatic> Private reintento_hist As Boolean

    Private Sub re_hist_dat_id(ByVal cuenta_m2 As String, ByVal num_part_m2 As String, ByVal codigo_m2 As String, ByVal tipo_m2 As String, ByVal prioridad_m2 As Integer, ByVal descripcion_m2 As String, ByVal nom_cuenta_m2 As String, ByVal particion_m2 As String, ByVal hora_d_m2 As Date, ByVal fecha_d_m2 As Date, ByVal comentario_m2 As String, ByVal receptor_m2 As String, ByVal linea_m2 As String)
        ' A call made on this thread while a retry is already running returns at once.
        If reintento_hist Then Exit Sub
        reintento_hist = True
        Try
            ' Fields go in a fixed order; priority, time and date become strings and the last slot
            ' is Nothing.
            hist_dat_id(New Object() {cuenta_m2, num_part_m2, codigo_m2, tipo_m2, CStr(prioridad_m2), descripcion_m2, nom_cuenta_m2, particion_m2, CStr(hora_d_m2), CStr(fecha_d_m2), comentario_m2, receptor_m2, linea_m2, Nothing})
        Catch ex As Exception
            Err.Clear()
            ' The log names the account, partition, code and description so the failed retry can
            ' be traced.
            Call errors_log(ex.Message, "Servicio Eventos - Module2.2 - re-hist_dat_id -  " & cuenta_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " codigo: " & codigo_m2 & " particion:" & particion_m2 & " descrip: " & descripcion_m2)
        End Try
        ' Clearing the flag lets a later failure on this thread be retried.
        reintento_hist = False
    End Sub

End Module

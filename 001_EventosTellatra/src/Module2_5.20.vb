Partial Module Module2_5

    ''' <summary>
    ''' Set while this thread runs a retry, so a retry that fails again is not retried once more.
    ''' </summary>
    <ThreadStatic> Private reintento_hist As Boolean

    ''' <summary>
    ''' Any exception from storing the event is caught and logged rather than passed on, so the
    ''' caller always continues.
    ''' </summary>
    Private Sub re_hist_dat_id(ByVal cuenta_m5 As String, ByVal num_part_m5 As String, ByVal codigo_m5 As String, ByVal tipo_m5 As String, ByVal prioridad_m5 As Integer, ByVal descripcion_m5 As String, ByVal nom_cuenta_m5 As String, ByVal particion_m5 As String, ByVal hora_d_m5 As Date, ByVal fecha_d_m5 As Date, ByVal comentario_m5 As String, ByVal receptor_m5 As String, ByVal linea_m5 As String)
        If reintento_hist Then Exit Sub
        reintento_hist = True
        Try
            ' Every value goes in as text in a fourteen-slot array whose last slot is Nothing.
            ' CStr formats the priority, time and date with the current culture.
            hist_dat_id(New String() {cuenta_m5, num_part_m5, codigo_m5, tipo_m5, CStr(prioridad_m5), descripcion_m5, nom_cuenta_m5, particion_m5, CStr(hora_d_m5), CStr(fecha_d_m5), comentario_m5, receptor_m5, linea_m5, Nothing})
        Catch ex As Exception
            ' Resets the VB Err object so no stale error number remains after the catch.
            Err.Clear()
            ' The log entry carries the account, name, partition, code and description to identify
            ' which event failed.
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - re-hist_dat_id -  " & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " codigo: " & codigo_m5 & " particion:" & particion_m5 & " descrip: " & descripcion_m5)
        End Try
        reintento_hist = False
    End Sub
End Module

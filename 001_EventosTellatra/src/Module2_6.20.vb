Imports ADODB

Partial Module Module2_6

    ''' <summary>
    ''' Set while this thread runs a retry, so a retry that fails again is not retried once more.
    ''' </summary>
    <ThreadStatic> Private reintento_hist As Boolean

    ''' <summary>
    ''' Calls hist_dat_id with all thirteen event values unchanged and Nothing as its last argument,
    ''' and catches any exception so it never reaches the caller; on failure the message and the
    ''' event details go to errors_log and the method returns normally.
    ''' </summary>
    Private Sub re_hist_dat_id(ByVal cuenta_m6 As String, _
                                   ByVal num_part_m6 As String, _
                                   ByVal codigo_m6 As String, _
                                   ByVal tipo_m6 As String, _
                                   ByVal prioridad_m6 As Integer, _
                                   ByVal descripcion_m6 As String, _
                                   ByVal nom_cuenta_m6 As String, _
                                   ByVal particion_m6 As String, _
                                   ByVal hora_d_m6 As Date, _
                                   ByVal fecha_d_m6 As Date, _
                                   ByVal comentario_m6 As String, _
                                   ByVal receptor_m6 As String, _
                                   ByVal linea_m6 As String)
        If reintento_hist Then Exit Sub
        reintento_hist = True
        Try
            hist_dat_id(cuenta_m6, num_part_m6, codigo_m6, tipo_m6, prioridad_m6, descripcion_m6, nom_cuenta_m6, particion_m6, hora_d_m6, fecha_d_m6, comentario_m6, receptor_m6, linea_m6, Nothing)

        Catch ex As Exception
            ' Resets the VB Err object so that no stale error state is left for code that checks
            ' Err afterwards.
            Err.Clear()
            ' Times, receptor and line are not included in the logged context.
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - re-hist_dat_id -  " & cuenta_m6 & " - " & nom_cuenta_m6 & " num_part: " & num_part_m6 & " codigo: " & codigo_m6 & " particion:" & particion_m6 & " descrip: " & descripcion_m6)
        End Try
        reintento_hist = False
    End Sub

End Module

Partial Module Module2_7

#Region "7 re_hist_dat_id"

    ''' <summary>
    ''' Set while this thread runs a retry, so a retry that fails again is not retried once more.
    ''' </summary>
    <ThreadStatic> Private reintento_hist As Boolean

    Private Sub re_hist_dat_id(ByVal cuenta_m7 As String, ByVal num_part_m7 As String, ByVal codigo_m7 As String, ByVal tipo_m7 As String, ByVal prioridad_m7 As Integer, ByVal descripcion_m7 As String, ByVal nom_cuenta_m7 As String, ByVal particion_m7 As String, ByVal hora_d_m7 As Date, ByVal fecha_d_m7 As Date, ByVal comentario_m7 As String, ByVal receptor_m7 As String, ByVal linea_m7 As String)
        If reintento_hist Then Exit Sub
        reintento_hist = True
        Try
            hist_dat_id(cuenta_m7, num_part_m7, codigo_m7, tipo_m7, prioridad_m7, descripcion_m7, nom_cuenta_m7, particion_m7, hora_d_m7, fecha_d_m7, comentario_m7, receptor_m7, linea_m7, Nothing)
        Catch ex As Exception                            'reinserta evento en bd para recuperación
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - re-hist_dat_id -  " & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " codigo: " & codigo_m7 & " particion:" & particion_m7 & " descrip: " & descripcion_m7)
        End Try

        reintento_hist = False
    End Sub


#End Region


End Module

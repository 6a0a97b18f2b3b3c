Partial Module Module2_7

    ''' <summary>
    ''' Set while this thread runs a retry, so a retry that fails again is not retried once more.
    ''' </summary>
    <ThreadStatic> Private reintento_hist As Boolean

    ''' <summary>
    ''' Packs the thirteen event fields into a string array in fixed slot order and passes it to
    ''' hist_dat_id; any exception is logged through errors_log along with the account, partition,
    ''' code and description.
    ''' </summary>
    Private Sub re_hist_dat_id(ByVal cuenta_m7 As String, ByVal num_part_m7 As String, ByVal codigo_m7 As String, ByVal tipo_m7 As String, ByVal prioridad_m7 As Integer, ByVal descripcion_m7 As String, ByVal nom_cuenta_m7 As String, ByVal particion_m7 As String, ByVal hora_d_m7 As DateTime, ByVal fecha_d_m7 As DateTime, ByVal comentario_m7 As String, ByVal receptor_m7 As String, ByVal linea_m7 As String)
        If reintento_hist Then Exit Sub
        reintento_hist = True
        Try
            Dim matriz(13) As String
            matriz(0) = cuenta_m7
            matriz(1) = num_part_m7
            matriz(2) = codigo_m7
            matriz(3) = tipo_m7
            ' The Integer priority is implicitly converted to its text form.
            matriz(4) = prioridad_m7
            matriz(5) = descripcion_m7
            matriz(6) = nom_cuenta_m7
            matriz(7) = particion_m7
            ' Both DateTime values become text using the current culture's date and time format.
            matriz(8) = hora_d_m7
            matriz(9) = fecha_d_m7
            matriz(10) = comentario_m7
            matriz(11) = receptor_m7
            matriz(12) = linea_m7
            hist_dat_id(matriz)
        Catch ex As Exception
            ' Clears the legacy Err object before logging.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - re-hist_dat_id -  " + cuenta_m7 + " - " + nom_cuenta_m7 + " num_part: " + num_part_m7 + " codigo: " + codigo_m7 + " particion:" + particion_m7 + " descrip: " + descripcion_m7)
        End Try
        reintento_hist = False
    End Sub

End Module

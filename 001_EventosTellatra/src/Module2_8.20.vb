Partial Module Module2_8

    ''' <summary>
    ''' Set while this thread runs a retry, so a retry that fails again is not retried once more.
    ''' </summary>
    <ThreadStatic> Private reintento_hist As Boolean

    ''' <summary>
    ''' Packs the thirteen event fields into a fourteen-slot string array in a fixed order and
    ''' passes it to hist_dat_id_m8, so each slot's position is what that method reads. Any
    ''' exception is logged with the account, partition, code and description, and is not rethrown,
    ''' so callers never see the failure.
    ''' </summary>
    Private Sub re_hist_dat_id(ByVal cuenta_m8 As String, ByVal num_part_m8 As String, ByVal codigo_m8 As String, ByVal tipo_m8 As String, ByVal prioridad_m8 As Integer, ByVal descripcion_m8 As String,
                               ByVal nom_cuenta_m8 As String, ByVal particion_m8 As String, ByVal hora_d_m8 As DateTime, ByVal fecha_d_m8 As DateTime, ByVal comentario_m8 As String,
                               ByVal receptor_m8 As String, ByVal linea_m8 As String)
        If reintento_hist Then Exit Sub
        reintento_hist = True
        Try

            Dim campos_envio_s(13) As String
            campos_envio_s(0) = cuenta_m8
            campos_envio_s(1) = num_part_m8
            campos_envio_s(2) = codigo_m8
            campos_envio_s(3) = tipo_m8
            campos_envio_s(4) = prioridad_m8
            campos_envio_s(5) = descripcion_m8
            campos_envio_s(6) = nom_cuenta_m8
            campos_envio_s(7) = particion_m8
            ' Both DateTime values are turned into text by implicit conversion, so their format
            ' follows the service's current culture.
            campos_envio_s(8) = hora_d_m8
            campos_envio_s(9) = fecha_d_m8
            campos_envio_s(10) = comentario_m8
            campos_envio_s(11) = receptor_m8
            campos_envio_s(12) = linea_m8
            ' The last slot is always left as Nothing.
            campos_envio_s(13) = Nothing
            hist_dat_id_m8(campos_envio_s)
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - re-hist_dat_id_m8 -  " & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " codigo: " & codigo_m8 & " particion:" & particion_m8 & " descrip: " & descripcion_m8)
        End Try
        reintento_hist = False
    End Sub

End Module

Partial Module Module2_4

    ''' <summary>
    ''' Set while this thread runs a retry, so a retry that fails again is not retried once more.
    ''' </summary>
    <ThreadStatic> Private reintento_hist As Boolean

    ''' <summary>
    ''' Packs thirteen event fields into a positional array for hist_dat_id; any exception is logged
    ''' and swallowed, so the caller never sees a failure.
    ''' </summary>
    Private Sub re_hist_dat_id(ByVal cuenta_m4 As String, ByVal num_part_m4 As String, ByVal codigo_m4 As String, ByVal tipo_m4 As String, ByVal prioridad_m4 As Integer, ByVal descripcion_m4 As String, ByVal nom_cuenta_m4 As String, ByVal particion_m4 As String, ByVal hora_d_m4 As DateTime, ByVal fecha_d_m4 As DateTime, ByVal comentario_m4 As String, ByVal receptor_m4 As String, ByVal linea_m4 As String)
        If reintento_hist Then Exit Sub
        reintento_hist = True

        Try

            ' Upper bound 13 gives fourteen slots; only 0 to 12 are filled, so index 13 stays
            ' Nothing.
            Dim valores(13) As String
            valores(0) = cuenta_m4
            valores(1) = num_part_m4
            valores(2) = codigo_m4
            valores(3) = tipo_m4
            ' The Integer priority is implicitly converted to String here.
            valores(4) = prioridad_m4
            valores(5) = descripcion_m4
            valores(6) = nom_cuenta_m4
            valores(7) = particion_m4
            ' Both DateTime values become strings through implicit conversion, using the current
            ' culture's format.
            valores(8) = hora_d_m4
            valores(9) = fecha_d_m4
            valores(10) = comentario_m4
            valores(11) = receptor_m4
            valores(12) = linea_m4

            Call hist_dat_id(valores)

        Catch ex As Exception
            ' Resets the legacy Err object so no error state remains after the handler.
            Err.Clear()
            ' Logs only account, name, partition, code and description; times, comment, receiver
            ' and line are left out.
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - re-hist_dat_id -  " & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " codigo: " & codigo_m4 & " particion:" & particion_m4 & " descrip: " & descripcion_m4)
        End Try

        reintento_hist = False
    End Sub

End Module

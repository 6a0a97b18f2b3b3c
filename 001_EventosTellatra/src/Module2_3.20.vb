Imports System
Imports ADODB

Partial Module Module2_3

    ''' <summary>
    ''' Set while this thread runs a retry, so a retry that fails again is not retried once more.
    ''' </summary>
    <ThreadStatic> Private reintento_hist As Boolean

    ''' <summary>
    ''' Forwards one event to hist_dat_id for storage in the event history, converting the priority,
    ''' time and date to strings, and logs any exception with the account, partition, code and
    ''' description instead of rethrowing it.
    ''' </summary>
    Private Sub re_hist_dat_id(ByVal cuenta_m3 As String, ByVal num_part_m3 As String, ByVal codigo_m3 As String, ByVal tipo_m3 As String _
                                  , ByVal prioridad_m3 As Integer, ByVal descripcion_m3 As String, ByVal nom_cuenta_m3 As String, ByVal particion_m3 As String _
                                  , ByVal hora_d_m3 As Date, ByVal fecha_d_m3 As Date, ByVal comentario_m3 As String, ByVal receptor_m3 As String, ByVal linea_m3 As String)
        If reintento_hist Then Exit Sub
        reintento_hist = True
        Try

            ' CStr formats both dates using the current culture, and the last argument is always
            ' Nothing.
            hist_dat_id(cuenta_m3, num_part_m3, codigo_m3, tipo_m3, CStr(prioridad_m3), descripcion_m3, nom_cuenta_m3 _
            , particion_m3, CStr(hora_d_m3), CStr(fecha_d_m3), comentario_m3, receptor_m3, linea_m3, Nothing)

        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - re-hist_dat_id -  " & cuenta_m3 & " - " & nom_cuenta_m3 & " num_part: " & num_part_m3 & " codigo: " & codigo_m3 & " particion:" & particion_m3 & " descrip: " & descripcion_m3)
        End Try
        reintento_hist = False
    End Sub

End Module

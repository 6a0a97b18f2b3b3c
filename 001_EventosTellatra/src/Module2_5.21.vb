''' <summary>
''' Packs one event's fields into a string array and passes it once to hist_dat_id, logging any
''' exception instead of rethrowing it.
''' </summary>
Module Module2_5

    ''' <summary>
    ''' Set while this thread runs a retry, so a retry that fails again is not retried once more.
    ''' </summary>
    <ThreadStatic> Private reintento_hist As Boolean

    Private Sub re_hist_dat_id(ByVal cuenta_m5 As String, ByVal num_part_m5 As String, ByVal codigo_m5 As String, _
                           ByVal tipo_m5 As String, ByVal prioridad_m5 As Integer, _
                           ByVal descripcion_m5 As String, ByVal nom_cuenta_m5 As String, ByVal particion_m5 As String, _
                           ByVal hora_d_m5 As Date, ByVal fecha_d_m5 As Date, ByVal comentario_m5 As String, _
                           ByVal receptor_m5 As String, ByVal linea_m5 As String)
        ' Returns at once when a retry is already running on this thread, so nested calls do
        ' nothing.
        If reintento_hist Then Exit Sub
        reintento_hist = True
        Dim sQuery_new_evento_m5 As String()
        Try
            ' Fields go in this fixed order; CStr turns the priority and both dates into text
            ' under the current culture, and a trailing Nothing fills the fourteenth element.
            sQuery_new_evento_m5 = {cuenta_m5, num_part_m5, codigo_m5, tipo_m5, CStr(prioridad_m5), descripcion_m5,
                                        nom_cuenta_m5, particion_m5, CStr(hora_d_m5), CStr(fecha_d_m5), comentario_m5, receptor_m5, linea_m5,
                                    Nothing}
            hist_dat_id(sQuery_new_evento_m5)
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - re-hist_dat_id -  " & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 _
                       & " codigo: " & codigo_m5 & " particion:" & particion_m5 & " descrip: " & descripcion_m5)
        End Try
        ' Also reached after the catch, so a failed retry still lets the next call on this thread
        ' run.
        reintento_hist = False
    End Sub
End Module

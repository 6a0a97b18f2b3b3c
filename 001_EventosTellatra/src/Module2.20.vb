Imports ADODB
Imports System.Net.Sockets
Imports System.ServiceProcess 'Necesario para controlar los servicios


Partial Module Module2



    ''' <summary>
    ''' Set while this thread runs a retry, so a retry that fails again is not retried once more.
    ''' </summary>
    <ThreadStatic> Private reintento_hist As Boolean

    ''' <summary>
    ''' Copies the event's thirteen fields, in parameter order, into a fourteen-slot string array
    ''' and passes it to hist_dat_id_m0; any exception is caught and logged with the account,
    ''' partition, code and description, so a failed resend never reaches the caller.
    ''' </summary>
    Private Sub re_hist_dat_id(cuenta_m0 As String, num_part_m0 As String, codigo_m0 As String, tipo_m0 As String, prioridad_m0 As Integer, descripcion_m0 As String, nom_cuenta_m0 As String, particion_m0 As String, hora_d_m0 As Date, fecha_d_m0 As Date, comentario_m0 As String, receptor_m0 As String, linea_m0 As String) 'reenvio de la insercion que crea el nivel 0 (manual)
        If reintento_hist Then Exit Sub
        reintento_hist = True
        Try
            Dim datom0 As String() = New String(13) {}

            ' Priority, time and date are turned into text with CStr, which formats them using the
            ' current culture.
            datom0(0) = cuenta_m0 : datom0(1) = num_part_m0 : datom0(2) = codigo_m0 : datom0(3) = tipo_m0 : datom0(4) = CStr(prioridad_m0) : datom0(5) = descripcion_m0
            datom0(6) = nom_cuenta_m0 : datom0(7) = particion_m0 : datom0(8) = CStr(hora_d_m0) : datom0(9) = CStr(fecha_d_m0) : datom0(10) = comentario_m0 : datom0(11) = receptor_m0
            ' The last slot, index 13, is always passed as Nothing.
            datom0(12) = linea_m0 : datom0(13) = Nothing

            hist_dat_id_m0(datom0)

        Catch ex As Exception
            ' Resets the VB Err object before the error is written to the log.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - re-hist_dat_id_m0 -  " & cuenta_m0 & " - " & nom_cuenta_m0 & " num_part: " & num_part_m0 & " codigo: " & codigo_m0 & " particion:" & particion_m0 & " descrip: " & descripcion_m0 & "") ' reportar error     
        End Try
        reintento_hist = False
    End Sub

End Module

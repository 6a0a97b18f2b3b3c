' Passes an event's separate fields to hist_dat_id again as one string array, with Nothing in the
' last slot. A thread-static flag stops a retry from starting another, and a failure is logged
' with the event's key fields instead of being thrown.
Imports System.Configuration.Install
Imports System.Net.Sockets
Imports System.ServiceProcess
Imports Eventos_Tellatra.CorreosEventosTableAdapters

Partial Module Module2_4

    ''' <summary>
    ''' Set while this thread runs a retry, so a retry that fails again is not retried once more.
    ''' </summary>
    <ThreadStatic> Private reintento_hist As Boolean

    Private Sub re_hist_dat_id(ByVal cuenta_m4 As String, ByVal num_part_m4 As String, ByVal codigo_m4 As String, ByVal tipo_m4 As String, ByVal prioridad_m4 As Integer, ByVal descripcion_m4 As String, ByVal nom_cuenta_m4 As String, ByVal particion_m4 As String, ByVal hora_d_m4 As Date, ByVal fecha_d_m4 As Date, ByVal comentario_m4 As String, ByVal receptor_m4 As String, ByVal linea_m4 As String)
        ' A call made while a retry is already running on this thread returns without doing
        ' anything.
        If reintento_hist Then Exit Sub
        reintento_hist = True
        Try
            ' CStr turns the priority, time and date into text in the current culture's format.
            hist_dat_id(New String() {cuenta_m4, num_part_m4, codigo_m4, tipo_m4, CStr(prioridad_m4), descripcion_m4, nom_cuenta_m4, particion_m4, CStr(hora_d_m4), CStr(fecha_d_m4), comentario_m4, receptor_m4, linea_m4, Nothing})
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - re-hist_dat_id -  " & cuenta_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 & " codigo: " & codigo_m4 & " particion:" & particion_m4 & " descrip: " & descripcion_m4)
        End Try
        ' The flag is reset after success and after a logged failure, so later events on this
        ' thread can be retried.
        reintento_hist = False
    End Sub

End Module

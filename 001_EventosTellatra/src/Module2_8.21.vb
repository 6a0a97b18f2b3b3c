Option Strict Off
Option Explicit On

Partial Module Module2_8

    ''' <summary>
    ''' Set while this thread runs a retry, so a retry that fails again is not retried once more.
    ''' </summary>
    <ThreadStatic> Private reintento_hist As Boolean

    ''' <summary>
    ''' Every argument goes through unchanged, and Nothing is passed as the last one. Exceptions
    ''' never reach the caller.
    ''' </summary>
    Private Sub re_hist_dat_id(ByVal cuenta_m8 As String, ByVal num_part_m8 As String, ByVal codigo_m8 As String, ByVal tipo_m8 As String, ByVal prioridad_m8 As Integer,
                          ByVal descripcion_m8 As String, ByVal nom_cuenta_m8 As String, ByVal particion_m8 As String, ByVal hora_d_m8 As Date, ByVal fecha_d_m8 As Date,
                          ByVal comentario_m8 As String, ByVal receptor_m8 As String, ByVal linea_m8 As String)
        If reintento_hist Then Exit Sub
        reintento_hist = True

        'MODULO RE-ENVIA EVENTOS para cuentas Ademco Express 

        Try


            hist_dat_id_m8(cuenta_m8, num_part_m8, codigo_m8, tipo_m8, prioridad_m8, descripcion_m8, nom_cuenta_m8, particion_m8,
                                 hora_d_m8, fecha_d_m8, comentario_m8, receptor_m8, linea_m8, Nothing) ' RE-ENVIA los datos al modulo que realiza el registro historial 


        Catch ex As Exception
            ' Resets the VB Err object so later Err checks do not see this exception.
            Err.Clear()
            ' The account and event fields are logged so the failed event can be identified.
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - re-hist_dat_id_m8 -  " & cuenta_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " codigo: " & codigo_m8 & " particion:" & particion_m8 & " descrip: " & descripcion_m8)

        End Try

        reintento_hist = False
    End Sub

End Module

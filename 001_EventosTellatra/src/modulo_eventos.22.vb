' Rebuilds one event's fields into a string array and passes it to hist_dat_id a second time,
' using the thread-static flag so retries never nest on one thread.
Imports System.ServiceProcess
Imports System.Security.Cryptography
Imports ADODB

Partial Public Class modulo_eventos


	''' <summary>
	''' Set while this thread runs a retry, so a retry that fails again is not retried once more.
	''' </summary>
	<ThreadStatic> Private Shared reintento_hist As Boolean

	Private Sub re_hist_dat_id(cuenta_m2 As String, num_part_m2 As String, codigo_m2 As String, tipo_m2 As String, prioridad_m2 As Integer, descripcion_m2 As String, nom_cuenta_m2 As String, particion_m2 As String, hora_d_m2 As DateTime, fecha_d_m2 As DateTime, comentario_m2 As String, receptor_m2 As String, linea_m2 As String)
		If reintento_hist Then Exit Sub
		reintento_hist = True
		Try
			Dim o(13) As String
			o(0) = cuenta_m2
			o(1) = num_part_m2
			o(2) = codigo_m2
			o(3) = tipo_m2
			o(4) = CStr(prioridad_m2)
			o(5) = descripcion_m2
			o(6) = nom_cuenta_m2
			o(7) = particion_m2
			' CStr formats both DateTime values with the current culture's settings.
			o(8) = CStr(hora_d_m2)
			o(9) = CStr(fecha_d_m2)
			o(10) = comentario_m2
			o(11) = receptor_m2
			o(12) = linea_m2
			hist_dat_id(o)
		Catch ex As System.Exception
			Err.Clear()
			' Failures are logged rather than rethrown, so the caller continues.
			errors_log(ex.Message, "Servicio Eventos - Module2.2 - re-hist_dat_id -  " + cuenta_m2 + " - " + nom_cuenta_m2 + " num_part: " + num_part_m2 + " codigo: " + codigo_m2 + " particion:" + particion_m2 + " descrip: " + descripcion_m2)
		End Try
		' Cleared after the Try block, so the next event on this thread can be retried.
		reintento_hist = False
	End Sub

End Class

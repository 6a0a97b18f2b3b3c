''' <summary>
''' Only Frmmon handlers that no menu item raises open this screen; it holds only the controls lenguaje.vb names.
''' </summary>
Public Class frm_conf_rec_gprs
End Class

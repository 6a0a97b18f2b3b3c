''' <summary>
''' Nothing in the program opens this screen; it holds only the controls lenguaje.vb names.
''' </summary>
Public Class frm_chpass
End Class

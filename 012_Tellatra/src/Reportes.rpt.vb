Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine

' The report classes Frm_reportes creates that no other file holds, in the shape of the other *.rpt.vb files.
' Their .rpt layouts exist nowhere, so they carry no sections: the viewer shows the DataSet given to SetDataSource.

Public Class Historicos
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Historicos.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Historicos.rpt"
End Class

Public Class Historicos_clicl
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Historicos_clicl.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Historicos_clicl.rpt"
End Class

Public Class Historicos_clicl_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Historicos_clicl_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Historicos_clicl_eng.rpt"
End Class

Public Class Historicos_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Historicos_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Historicos_eng.rpt"
End Class

Public Class Reporte_Datos
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Reporte_Datos.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Reporte_Datos.rpt"
End Class

Public Class Reporte_Datos_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Reporte_Datos_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Reporte_Datos_eng.rpt"
End Class

Public Class Reporte_Datos_horarios
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Reporte_Datos_horarios.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Reporte_Datos_horarios.rpt"
End Class

Public Class Reporte_Datos_horarios_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Reporte_Datos_horarios_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Reporte_Datos_horarios_eng.rpt"
End Class

Public Class Reporte_Datos_sin_adicionales
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Reporte_Datos_sin_adicionales.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Reporte_Datos_sin_adicionales.rpt"
End Class

Public Class Reporte_Datos_sin_adicionales_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Reporte_Datos_sin_adicionales_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Reporte_Datos_sin_adicionales_eng.rpt"
End Class

Public Class Reporte_Datos_usuarios
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Reporte_Datos_usuarios.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Reporte_Datos_usuarios.rpt"
End Class

Public Class Reporte_Datos_usuarios_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Reporte_Datos_usuarios_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Reporte_Datos_usuarios_eng.rpt"
End Class

Public Class Reporte_Datos_usuarios_horarios
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Reporte_Datos_usuarios_horarios.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Reporte_Datos_usuarios_horarios.rpt"
End Class

Public Class Reporte_Datos_usuarios_horarios_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Reporte_Datos_usuarios_horarios_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Reporte_Datos_usuarios_horarios_eng.rpt"
End Class

Public Class Reporte_Datos_usuarios_zonas
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Reporte_Datos_usuarios_zonas.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Reporte_Datos_usuarios_zonas.rpt"
End Class

Public Class Reporte_Datos_usuarios_zonas_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Reporte_Datos_usuarios_zonas_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Reporte_Datos_usuarios_zonas_eng.rpt"
End Class

Public Class Reporte_Datos_zonas
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Reporte_Datos_zonas.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Reporte_Datos_zonas.rpt"
End Class

Public Class Reporte_Datos_zonas_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Reporte_Datos_zonas_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Reporte_Datos_zonas_eng.rpt"
End Class

Public Class Reporte_Datos_zonas_horarios
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Reporte_Datos_zonas_horarios.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Reporte_Datos_zonas_horarios.rpt"
End Class

Public Class Reporte_Datos_zonas_horarios_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Reporte_Datos_zonas_horarios_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Reporte_Datos_zonas_horarios_eng.rpt"
End Class

Public Class Reporte_usuario_zonas
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Reporte_usuario_zonas.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Reporte_usuario_zonas.rpt"
End Class

Public Class Reporte_usuario_zonas_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Reporte_usuario_zonas_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Reporte_usuario_zonas_eng.rpt"
End Class

Public Class Reporte_usuarios_zonas_horario
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Reporte_usuarios_zonas_horario.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Reporte_usuarios_zonas_horario.rpt"
End Class

Public Class Reporte_usuarios_zonas_horario_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Reporte_usuarios_zonas_horario_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Reporte_usuarios_zonas_horario_eng.rpt"
End Class

Public Class Vig_Novedad_Repo
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Vig_Novedad_Repo.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Vig_Novedad_Repo.rpt"
End Class

Public Class Vig_Novedad_Repo_Eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Vig_Novedad_Repo_Eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Vig_Novedad_Repo_Eng.rpt"
End Class

Public Class Vig_crt_ing
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Vig_crt_ing.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Vig_crt_ing.rpt"
End Class

Public Class Vig_crt_ing_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Vig_crt_ing_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Vig_crt_ing_eng.rpt"
End Class

Public Class Vig_repo
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Vig_repo.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Vig_repo.rpt"
End Class

Public Class Vig_repo_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "Vig_repo_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.Vig_repo_eng.rpt"
End Class

Public Class etiqueta_cliente_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "etiqueta_cliente_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.etiqueta_cliente_eng.rpt"
End Class

Public Class listado_cliente
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "listado_cliente.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.listado_cliente.rpt"
End Class

Public Class listado_cliente_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "listado_cliente_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.listado_cliente_eng.rpt"
End Class

Public Class listado_correo
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "listado_correo.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.listado_correo.rpt"
End Class

Public Class listado_correo_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "listado_correo_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.listado_correo_eng.rpt"
End Class

Public Class listado_panel
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "listado_panel.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.listado_panel.rpt"
End Class

Public Class listado_panel_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "listado_panel_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.listado_panel_eng.rpt"
End Class

Public Class listado_sms_msj
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "listado_sms_msj.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.listado_sms_msj.rpt"
End Class

Public Class listado_sms_msj_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "listado_sms_msj_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.listado_sms_msj_eng.rpt"
End Class

Public Class listado_telegram
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "listado_telegram.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.listado_telegram.rpt"
End Class

Public Class listado_telegram_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "listado_telegram_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.listado_telegram_eng.rpt"
End Class

Public Class reporte_horario
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "reporte_horario.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.reporte_horario.rpt"
End Class

Public Class reporte_horario_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "reporte_horario_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.reporte_horario_eng.rpt"
End Class

Public Class reporte_log
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "reporte_log.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.reporte_log.rpt"
End Class

Public Class reporte_log_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "reporte_log_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.reporte_log_eng.rpt"
End Class

Public Class reporte_usuario_horario
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "reporte_usuario_horario.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.reporte_usuario_horario.rpt"
End Class

Public Class reporte_usuario_horario_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "reporte_usuario_horario_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.reporte_usuario_horario_eng.rpt"
End Class

Public Class reporte_usuarios
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "reporte_usuarios.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.reporte_usuarios.rpt"
End Class

Public Class reporte_usuarios_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "reporte_usuarios_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.reporte_usuarios_eng.rpt"
End Class

Public Class reporte_zonas
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "reporte_zonas.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.reporte_zonas.rpt"
End Class

Public Class reporte_zonas_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "reporte_zonas_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.reporte_zonas_eng.rpt"
End Class

Public Class reporte_zonas_horario
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "reporte_zonas_horario.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.reporte_zonas_horario.rpt"
End Class

Public Class reporte_zonas_horario_eng
    Inherits ReportClass
    Public Overrides Property ResourceName As String = "reporte_zonas_horario_eng.rpt"
    Public Overrides Property NewGenerator As Boolean = True
    Public Overrides Property FullResourceName As String = "Tellatra.reporte_zonas_horario_eng.rpt"
End Class

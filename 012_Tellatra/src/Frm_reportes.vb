' Shows one data report at a time in a viewer window. A caller fills a DataSet, then calls one
' cargar_ method on an open instance. That method reads idioma at call time, builds a new report
' object, binds the DataSet to it and sets it as the viewer's ReportSource. ReportSource is the
' only state the methods share: every cargar_ method overwrites it, only cargar_reporte disposes
' the report it replaces, and the FormClosed handler disposes whatever is set last. Pressing
' Escape closes the form, which leads to that cleanup.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

''' <summary>
''' Report window hosting one CrystalReportViewer that fills the form. Each cargar_ method builds
''' one report class, binds the given DataSet to it and hands it to the viewer. The viewer holds a
''' single ReportSource, so calling another cargar_ method on the same form replaces the report
''' shown. Every method picks the English layout only when idioma equals "English"; any other value,
''' including Nothing, gets the Spanish layout.
''' </summary>
Public Class Frm_reportes

    Private rep_hist As CrystalDecisions.Windows.Forms.CrystalReportViewer

    ''' <summary>
    ''' The only cargar_ method that disposes the report it replaces. Every other cargar_ method
    ''' overwrites ReportSource and leaves the earlier report object undisposed.
    ''' </summary>
    Public Sub cargar_reporte(ByVal dts As DataSet)
        Try
            ' Example: with idioma "English", Historicos_eng is shown. Nothing compares equal to
            ' an empty string, not to "English", so with idioma Nothing, Historicos is shown.
            ' Every cargar_ method below splits the same way.
            If idioma = "English" Then
                ' A new report object is created on every call, so two calls in a row give two
                ' separate instances, not one reused report.
                Dim r As New Historicos_eng
                ' The data source is bound before the report is assigned to the viewer, so the
                ' viewer is only ever handed a report that already has its data. The DataSet has
                ' to carry what the report layout expects. Any exception raised while binding
                ' lands in the Catch below and is discarded.
                r.SetDataSource(dts)
                ' From here on the viewer shows this report instead of any earlier one.
                Dim anterior As Object = Me.CrystalReportViewer1.ReportSource
                ' The old source is read into anterior before this assignment, because afterwards
                ' ReportSource already points at r and the earlier report could no longer be
                ' reached.
                Me.CrystalReportViewer1.ReportSource = r
                ' The dispose comes after the new report is in place, so the viewer never holds a
                ' disposed report. ReportSource is typed Object, and on a fresh form it is
                ' Nothing. TypeOf Nothing Is ReportDocument is False, so the first call disposes
                ' nothing.
                If TypeOf anterior Is ReportDocument Then CType(anterior, ReportDocument).Dispose()
                ' Refresh is called only after the new source is set, so the repaint shows the new
                ' report.
                Me.CrystalReportViewer1.Refresh()
                ' Clearing the local only drops this method's reference. The viewer still holds
                ' the report through ReportSource, so the report stays alive for as long as it is
                ' shown.
                r = Nothing
            Else
                ' The Spanish branch repeats the English steps in the same order, including the
                ' dispose of the earlier report.
                Dim r As New Historicos
                r.SetDataSource(dts)
                Dim anterior As Object = Me.CrystalReportViewer1.ReportSource
                Me.CrystalReportViewer1.ReportSource = r
                ' The same dispose runs here, so switching languages between calls still releases
                ' the earlier report.
                If TypeOf anterior Is ReportDocument Then CType(anterior, ReportDocument).Dispose()
                Me.CrystalReportViewer1.Refresh()
                r = Nothing
            End If
        Catch ex As Exception
            ' Every exception is discarded and the caller gets no signal. If the failure comes
            ' before the ReportSource assignment, the viewer keeps the report it showed before, or
            ' stays empty on a fresh form. Every cargar_ method in this class handles failures the
            ' same way.
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as cargar_reporte, choosing between reporte_equipos_eng and reporte_equipos.
    ''' </summary>
    Public Sub cargar_reporte_equip(ByVal dts As DataSet)
        ' Unlike cargar_reporte, this method does not read or dispose the earlier ReportSource;
        ' the assignment below only replaces it in the viewer.
        Try
            If idioma = "English" Then
                Dim r As New reporte_equipos_eng
                r.SetDataSource(dts)
                ' If SetDataSource above throws, this assignment is skipped and the viewer keeps
                ' showing its earlier report.
                Me.CrystalReportViewer1.ReportSource = r
                Me.CrystalReportViewer1.Refresh()
                r = Nothing
            Else
                Dim r As New reporte_equipos
                r.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = r
                Me.CrystalReportViewer1.Refresh()
                ' r goes out of scope at End If anyway, so clearing it has no further effect; the
                ' viewer's reference keeps the report alive.
                r = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as cargar_reporte. Each remaining cargar_ method differs only in the pair of
    ''' report classes it chooses between.
    ''' </summary>
    Friend Sub cargar_reporte_log(ByVal dts As DataSet)
        ' The two branches differ here: the English branch calls Refresh after assigning the
        ' report, and the Spanish branch stops at the assignment.
        Try
            If idioma = "English" Then
                Dim o As New reporte_log_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
                o = Nothing
            Else
                Dim o As New reporte_log
                o.SetDataSource(dts)
                ' This branch ends after setting ReportSource, without the Refresh call the
                ' English branch makes.
                Me.CrystalReportViewer1.ReportSource = o
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Declared Public, like cargar_reporte and cargar_reporte_equip; the Friend methods below can
    ''' be called only from inside the same assembly.
    ''' </summary>
    Public Sub cargar_reporte_clicl(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o9 As New Historicos_clicl_eng
                o9.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o9
                Me.CrystalReportViewer1.Refresh()
                o9 = Nothing
            Else
                Dim o9 As New Historicos_clicl
                o9.SetDataSource(dts)
                ' As in cargar_reporte_log, the Spanish branch sets ReportSource without calling
                ' Refresh afterwards.
                Me.CrystalReportViewer1.ReportSource = o9
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Same shape as cargar_reporte_log: Refresh and the clearing of the local happen only in the
    ''' English branch.
    ''' </summary>
    Friend Sub cargar_bitacora(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New Reporte_Bitacora_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
                o = Nothing
            Else
                Dim o As New Reporte_Bitacora
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Both branches call Refresh here. Only the English branch sets o to Nothing, which changes
    ''' nothing because o goes out of scope at End If.
    ''' </summary>
    Friend Sub cargar_datos_total(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New Reporte_Datos_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
                o = Nothing
            Else
                Dim o As New Reporte_Datos
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Same shape as cargar_datos_total. The earlier report is replaced in the viewer and is not
    ''' disposed by this method.
    ''' </summary>
    Friend Sub cargar_datos_horarios(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New Reporte_Datos_horarios_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
                o = Nothing
            Else
                Dim o As New Reporte_Datos_horarios
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Example: with idioma "English" the viewer gets Reporte_Datos_sin_adicionales_eng; with
    ''' idioma "" or Nothing it gets Reporte_Datos_sin_adicionales.
    ''' </summary>
    Friend Sub cargar_datos_sin_adicionales(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New Reporte_Datos_sin_adicionales_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
                o = Nothing
            Else
                Dim o As New Reporte_Datos_sin_adicionales
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Neither branch clears its local. The report stays alive through ReportSource just as in the
    ''' methods that do clear it.
    ''' </summary>
    Friend Sub cargar_listado_cliente(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New listado_cliente_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            Else
                Dim o As New listado_cliente
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Both branches clear the local and call Refresh, as in cargar_reporte_equip, and the earlier
    ''' report is not disposed.
    ''' </summary>
    Friend Sub cargar_listado_correo( _
        ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New listado_correo_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
                o = Nothing
            Else
                Dim o As New listado_correo
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
                o = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' A failure while constructing the report object also falls inside the Try, because New runs
    ''' after Try, so it is discarded like a failing bind.
    ''' </summary>
    Friend Sub cargar_listado_sms_msj(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New listado_sms_msj_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            Else
                Dim o As New listado_sms_msj
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Example: with idioma "Español", the comparison with "English" is False, so listado_telegram
    ''' is shown.
    ''' </summary>
    Friend Sub cargar_listado_telegram(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New listado_telegram_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            Else
                Dim o As New listado_telegram
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Each call builds a fresh listado_panel or listado_panel_eng, so calling this twice with
    ''' different DataSets leaves the second report in the viewer.
    ''' </summary>
    Friend Sub cargar_listado_panel(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New listado_panel_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            Else
                Dim o As New listado_panel
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Same shape as the other Friend methods: bind, assign, Refresh in both branches, no dispose
    ''' of the report replaced.
    ''' </summary>
    Friend Sub cargar_reporte_estad(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New estadistica_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            Else
                Dim o As New estadistica
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Only the English branch sets o to Nothing. The Spanish branch leaves it set, with the same
    ''' result, because o goes out of scope at End If.
    ''' </summary>
    Friend Sub cargar_etiqueta_cliente(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New etiqueta_cliente_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
                o = Nothing
            Else
                Dim o As New etiqueta_cliente
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' If dts does not fit the report layout, the exception from SetDataSource ends the method
    ''' before the assignment, so the earlier report stays on screen.
    ''' </summary>
    Friend Sub cargar_reporte_averia(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New reporte_averia_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            Else
                Dim o As New reporte_averia
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' idioma is read at each call, not stored by the form. Changing it between two calls switches
    ''' the layout chosen by the second call.
    ''' </summary>
    Friend Sub cargar_datos_usuarios(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New Reporte_Datos_usuarios_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            Else
                Dim o As New Reporte_Datos_usuarios
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Picks between Reporte_Datos_usuarios_horarios_eng and Reporte_Datos_usuarios_horarios using
    ''' the same test on idioma.
    ''' </summary>
    Friend Sub cargar_datos_usuarios_horarios(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New Reporte_Datos_usuarios_horarios_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            Else
                Dim o As New Reporte_Datos_usuarios_horarios
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Calling this after cargar_reporte replaces Historicos in the viewer, but this method does
    ''' not dispose it; only cargar_reporte and FormClosed dispose reports.
    ''' </summary>
    Friend Sub cargar_datos_usuarios_zonas(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New Reporte_Datos_usuarios_zonas_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            Else
                Dim o As New Reporte_Datos_usuarios_zonas
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Both branches run the same three steps, and only the report type differs.
    ''' </summary>
    Friend Sub cargar_datos_zonas(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New Reporte_Datos_zonas_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            Else
                Dim o As New Reporte_Datos_zonas
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' The report is bound before it is assigned, so the viewer is never handed an unbound report.
    ''' A failure leaves ReportSource unchanged.
    ''' </summary>
    Friend Sub cargar_datos_zonas_horarios(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New Reporte_Datos_zonas_horarios_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            Else
                Dim o As New Reporte_Datos_zonas_horarios
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern, choosing between reporte_usuarios_eng and reporte_usuarios.
    ''' </summary>
    Friend Sub cargar_usuarios(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New reporte_usuarios_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            Else
                Dim o As New reporte_usuarios
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Whichever report this sets stays in ReportSource until another cargar_ call replaces it or
    ''' the form closes and FormClosed disposes it.
    ''' </summary>
    Friend Sub cargar_mantenimientos(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New Mantenimientos_total_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            Else
                Dim o As New Mantenimientos_total
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Vig_crt_ing_eng is shown only when idioma is exactly "English"; every other value selects
    ''' Vig_crt_ing.
    ''' </summary>
    Friend Sub cargar_reporte_vig_crt(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New Vig_crt_ing_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            Else
                Dim o As New Vig_crt_ing
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern, choosing between Vig_repo_eng and Vig_repo.
    ''' </summary>
    Friend Sub cargar_reporte_vig_repo(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New Vig_repo_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            Else
                Dim o As New Vig_repo
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern, choosing between Vig_Novedad_Repo_Eng and Vig_Novedad_Repo.
    ''' </summary>
    Friend Sub cargar_reporte_novedades(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New Vig_Novedad_Repo_Eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            Else
                Dim o As New Vig_Novedad_Repo
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern, choosing between reporte_zonas_eng and reporte_zonas, with Refresh in both
    ''' branches.
    ''' </summary>
    Friend Sub cargar_zonas(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New reporte_zonas_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            Else
                Dim o As New reporte_zonas
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern, choosing between reporte_horario_eng and reporte_horario.
    ''' </summary>
    Friend Sub cargar_horario(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New reporte_horario_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            Else
                Dim o As New reporte_horario
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' The caller gets no return value and no error signal, so it cannot tell whether the viewer
    ''' now shows this report.
    ''' </summary>
    Friend Sub cargar_usuario_horario(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New reporte_usuario_horario_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            Else
                Dim o As New reporte_usuario_horario
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern, choosing between Reporte_usuario_zonas_eng and Reporte_usuario_zonas.
    ''' </summary>
    Friend Sub cargar_usuario_zonas(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New Reporte_usuario_zonas_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            Else
                Dim o As New Reporte_usuario_zonas
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern, choosing between reporte_zonas_horario_eng and reporte_zonas_horario.
    ''' </summary>
    Friend Sub cargar_zonas_horario(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New reporte_zonas_horario_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            Else
                Dim o As New reporte_zonas_horario
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' The last cargar_ method. It has the same shape as the Friend methods above, choosing between
    ''' Reporte_usuarios_zonas_horario_eng and Reporte_usuarios_zonas_horario.
    ''' </summary>
    Friend Sub cargar_usuarios_zonas_horarios(ByVal dts As DataSet)
        Try
            If idioma = "English" Then
                Dim o As New Reporte_usuarios_zonas_horario_eng
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            Else
                Dim o As New Reporte_usuarios_zonas_horario
                o.SetDataSource(dts)
                Me.CrystalReportViewer1.ReportSource = o
                Me.CrystalReportViewer1.Refresh()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' The Handles MyBase.FormClosed clause wires this handler to the form's own FormClosed event;
    ''' its name plays no part in that.
    ''' </summary>
    Private Sub Frm_web_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Runs once the form has closed. Any exception while clearing the viewer's parameter info
        ' or closing its view is discarded, so closing the form always completes.
        Try
            ' Parameter info is cleared first, before the view is closed and the source detached.
            Me.CrystalReportViewer1.ParameterFieldInfo.Clear()
            ' The current source is kept in a local before the viewer lets go of it, so it can
            ' still be disposed once ReportSource is Nothing.
            Dim actual As Object = Me.CrystalReportViewer1.ReportSource
            Me.CrystalReportViewer1.CloseView(Me)
            ' The viewer is detached before the report is disposed, so it never refers to a
            ' disposed report.
            Me.CrystalReportViewer1.ReportSource = Nothing
            ' If no cargar_ call ever succeeded, actual is Nothing, the TypeOf test is False, and
            ' nothing is disposed.
            If TypeOf actual Is ReportDocument Then CType(actual, ReportDocument).Dispose()
            rep_hist = Nothing
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' The form only sees Escape because KeyPreview is set to True in the designer. The viewer
    ''' fills the whole client area and holds the focus, so without KeyPreview this handler would
    ''' not run and Escape would go only to the viewer.
    ''' </summary>
    Private Sub Frm_reporte_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Only Escape is acted on. e.Handled is left unset, so every key, Escape included, still
        ' reaches the viewer as usual.
        If e.KeyCode = Keys.Escape Then
            ' Close raises FormClosed, where the viewer's parameters and view are cleared.
            Me.Close()
        End If
    End Sub

End Class

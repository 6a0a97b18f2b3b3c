Imports GMap.NET
Imports GMap.NET.WindowsForms
Imports GMap.NET.WindowsForms.Markers

Namespace Rastreador_GPS_Gmap_Tellatra.Delegates_ad.mapa_ad
''' <summary>
''' One refresh of the map, called every 10 seconds by frm_gpsMap.ubicar2 from its own thread: every
''' device of disp_gps with a position in gps_reg (joined by id_disp) gets a marker at its latitude and
''' longitude, its name goes into the tracking list, and the map centres on the device chosen there
''' (the first one while none is chosen) at the zoom of the track bar. With "today" checked only the
''' positions of today's date (fecha, dd/MM/yyyy) are shown. Every exception is swallowed.
''' </summary>
Public Module Container
    Private Delegate Sub DELappendText(ByVal Frm As Form, ByVal mapa As GMapControl, ByVal cb_seguimiento As ComboBox, ByVal zoom As TrackBar, ByVal hoy As CheckBox, ByVal cb_dispositivos As ComboBox)

    Public Sub appendText(ByVal Frm As Form, ByVal mapa As GMapControl, ByVal cb_seguimiento As ComboBox, ByVal zoom As TrackBar, ByVal hoy As CheckBox, ByVal cb_dispositivos As ComboBox)
        Try
            If Frm Is Nothing Then Exit Sub
            If Frm.IsDisposed Then Exit Sub
            ' Invoke blocks the refresh thread until the UI thread has run this same method.
            If Frm.InvokeRequired Then
                Dim d As New DELappendText(AddressOf appendText)
                Frm.Invoke(d, New Object() {Frm, mapa, cb_seguimiento, zoom, hoy, cb_dispositivos})
                Exit Sub
            End If
            Dim cn As New ADODB.Connection
            If Not carga_db(cn, "tellatra") Then Exit Sub
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = cn
            cmd.CommandText = "select disp_gps.name, gps_reg.latitud, gps_reg.longitud, gps_reg.fecha, gps_reg.hora from disp_gps inner join gps_reg on gps_reg.id_disp = disp_gps.id_disp"
            If hoy.Checked Then
                cmd.CommandText &= " where gps_reg.fecha = ?"
                cmd.Parameters.Append(cmd.CreateParameter("fecha", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 10, Format(Now, "dd/MM/yyyy")))
            End If
            cmd.CommandText &= " order by disp_gps.name"
            Dim rst As New ADODB.Recordset
            rst.Open(cmd, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Dim capa As GMapOverlay = Nothing
            For Each o As GMapOverlay In mapa.Overlays
                If o.Id = "dispositivos" Then capa = o
            Next
            If capa Is Nothing Then
                capa = New GMapOverlay("dispositivos")
                mapa.Overlays.Add(capa)
            End If
            capa.Markers.Clear()
            Dim centro As Boolean = False
            Do Until rst.EOF
                Dim nombre As String = rst.Fields("name").Value.ToString
                ' Val reads the stored text with a point as decimal separator, whatever the culture.
                Dim punto As New PointLatLng(Val(rst.Fields("latitud").Value.ToString), Val(rst.Fields("longitud").Value.ToString))
                Dim marca As New GMarkerGoogle(punto, GMarkerGoogleType.red)
                ' hora (TIME) comes as a date of 30/12/1899; only its time is shown.
                marca.ToolTipText = nombre & vbCrLf & rst.Fields("fecha").Value.ToString & " " & If(IsDBNull(rst.Fields("hora").Value), "", Format(rst.Fields("hora").Value, "HH:mm:ss"))
                marca.ToolTipMode = MarkerTooltipMode.Always
                capa.Markers.Add(marca)
                If Not cb_dispositivos.Items.Contains(nombre) Then cb_dispositivos.Items.Add(nombre)
                If nombre = cb_seguimiento.Text Or (cb_seguimiento.Text = "" And Not centro) Then
                    mapa.Position = punto
                    centro = True
                End If
                rst.MoveNext()
            Loop
            rst.Close()
            cn.Close()
            mapa.Zoom = zoom.Value
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
End Module
End Namespace

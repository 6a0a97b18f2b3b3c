Namespace Rastreador_GPS_Gmap_Tellatra
''' <summary>
''' Replaces the Spanish designer captions of the GPS map screens with English ones.
''' </summary>
Public Class lenguaje

    Public Sub lgj_frm_pri()
        ' Any other language leaves the designer captions untouched.
        If idioma = "English" Then
            frm_gpsMap.Text = "Tellatra GPS Map"
            frm_gpsMap.HistorialToolStripMenuItem.Text = "File"
            frm_gpsMap.DispositivosToolStripMenuItem.Text = "Devices"
            frm_gpsMap.HistorialToolStripMenuItem1.Text = "History"
            frm_gpsMap.Label1.Text = "Tracking"
        End If
    End Sub
    Public Sub lgj_frm_rutas()
        If idioma = "English" Then
            Frm_rutas.Text = "Routes"
            Frm_rutas.SalirToolStripMenuItem.Text = "Exit"
            Frm_rutas.Label1.Text = "Name"
            Frm_rutas.Label2.Text = "Description"
            Frm_rutas.Button1.Text = "Add"
            Frm_rutas.Button2.Text = "Delete"
            Frm_rutas.Button3.Text = "Assign"
            Frm_rutas.ListView1.Columns(1).Text = "Name"
            Frm_rutas.ListView1.Columns(2).Text = "Description"
        End If
    End Sub
    Public Sub lgj_frm_aplica_horarios()
        ' cargar_evento sets the other captions itself.
        If idioma = "English" Then
            frm_aplicar_horarios.GroupBox1.Text = "Device Id"
        End If
    End Sub
    Public Sub lgj_frm_dispositivos()
        If idioma = "English" Then
            Frm_dispositivos.Text = "GPS Devices"
            Frm_dispositivos.SalirToolStripMenuItem.Text = "Exit"
            Frm_dispositivos.RutasToolStripMenuItem.Text = "Routes"
            Frm_dispositivos.Label1.Text = "Device Id"
            Frm_dispositivos.Label2.Text = "Name"
            Frm_dispositivos.Label3.Text = "Phone"
            Frm_dispositivos.Label4.Text = "Route"
            Frm_dispositivos.Button1.Text = "Save"
            Frm_dispositivos.Button2.Text = "Delete"
            Frm_dispositivos.ListView1.Columns(1).Text = "Device Id"
            Frm_dispositivos.ListView1.Columns(2).Text = "Name"
            Frm_dispositivos.ListView1.Columns(3).Text = "Phone"
            Frm_dispositivos.ListView1.Columns(4).Text = "Route"
        End If
    End Sub
    Public Sub lgj_frm_gps_hst()
        If idioma = "English" Then
            frm_gps_hst.Text = "GPS History"
            frm_gps_hst.SalirToolStripMenuItem.Text = "Exit"
            frm_gps_hst.Label1.Text = "Device"
            frm_gps_hst.Label2.Text = "Date"
            frm_gps_hst.Button1.Text = "Search"
            frm_gps_hst.ListView1.Columns(0).Text = "Date"
            frm_gps_hst.ListView1.Columns(1).Text = "Time"
            frm_gps_hst.ListView1.Columns(2).Text = "Latitude"
            frm_gps_hst.ListView1.Columns(3).Text = "Longitude"
            frm_gps_hst.ListView1.Columns(4).Text = "Description"
        End If
    End Sub
End Class
End Namespace

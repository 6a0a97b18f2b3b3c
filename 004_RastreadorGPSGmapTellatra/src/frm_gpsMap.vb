' Runs the main map form. On load it sets Spanish as the default culture for threads created
' afterwards, opens the shared settings database if it is closed, applies the language texts,
' makes sure the disp_gps table exists and checks for an internet connection. If the check passes,
' it starts a background cycle that passes the map controls to appendText every 10 seconds,
' starting a fresh thread for each pass. Closing the form releases the shared ADO objects
' (server_rst, serv_cn, dbs, dbs1) and ends the application.
Imports ADODB
Imports GMap.NET
Imports GMap.NET.WindowsForms

Namespace Rastreador_GPS_Gmap_Tellatra
Public Class frm_gpsMap
    Dim lengua As New lenguaje
    Private contador As Integer
    Private indicador_termino As Integer
    ''' <summary>
    ''' Holds only the most recently started update thread, because every cycle replaces it.
    ''' </summary>
    Dim proceso_ubi As Threading.Thread 'Create New Thread object

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' A State above zero means the object is open, since adStateClosed is 0. Only dbs and dbs1 are
    ''' tested for Nothing before their State is read.
    ''' </summary>
    Private Sub frm_gpsMap_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        System.Windows.Forms.Application.ExitThread()
        rst_gps = Nothing
        If server_rst.State > 0 Then
            server_rst.Close()
            server_rst = Nothing
        End If
        If serv_cn.State > 0 Then
            serv_cn.Close()
            serv_cn = Nothing
        End If
        If Not dbs Is Nothing Then
            If dbs.State > 0 Then
                dbs.Close()
            End If
            dbs = Nothing
        End If
        If Not dbs1 Is Nothing Then
            If dbs1.State > 0 Then
                dbs1.Close()
            End If
            dbs1 = Nothing
        End If
        System.Windows.Forms.Application.Exit()
        End
    End Sub

    Private Sub frm_gpsMap_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' These defaults apply to threads created after this point, including the update
            ' thread started below.
            Globalization.CultureInfo.DefaultThreadCurrentCulture = New Globalization.CultureInfo("es-ES")
            Globalization.CultureInfo.DefaultThreadCurrentUICulture = New Globalization.CultureInfo("es-ES")
            ' The settings database is opened only when the shared recordset is still closed.
            If server_rst.State = ADODB.ObjectStateEnum.adStateClosed Then
                base_dat()
            End If
            lengua.lgj_frm_pri()
            If carga_db(dbs, "tellatra") Then
                ' IF NOT EXISTS leaves an existing table and its rows untouched on later loads.
                dbs.Execute("CREATE TABLE  If Not exists disp_gps (id_disp  VARCHAR(20)  NULL,phone  VARCHAR(25)  NULL,name  VARCHAR(25)  NULL,id  serial,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp3  VARCHAR(255)  NULL)")
                base_datver()
                ' If there is no connection, the form stays open but the update cycle never
                ' starts.
                If Not verificar_conexion_internet() Then
                    Exit Sub
                End If
                reinicia_thread()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ubicar2()
        Try
            Delegates_ad.mapa_ad.Container.appendText(Me, GMapControl1, ComboBox1, TrackBar_zoom, CheckBox1, ComboBox1)
            ' A failed pass waits the same 10 seconds before it retries, so errors never cause a
            ' tight loop.
            Threading.Thread.Sleep(10000)
            reinicia_thread()
        Catch ex As Exception
            Err.Clear()
            Threading.Thread.Sleep(10000)
            reinicia_thread()
        End Try
    End Sub

    Private Sub reinicia_thread()
        'reinicia el thread 
        Try
            ' A new thread is created on each call, and the calling thread then finishes, so
            ' exactly one pass runs at a time.
            proceso_ubi = New Threading.Thread(AddressOf ubicar2)
            proceso_ubi.Start()
        Catch ex As Exception
            Err.Clear()
            proceso_ubi = New Threading.Thread(AddressOf ubicar2)
            proceso_ubi.Start()
        End Try
    End Sub

    Private Sub base_dat()
        Try
            Dim archivo_bd As String
            archivo_bd = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\tellatra\server.dll"

            serv_cn = New ADODB.Connection
            serv_cn.Open("Provider = Microsoft.Jet.OLEDB.4.0; data source=" & archivo_bd & ";Jet OLEDB:Database Password=<DB_PASSWORD>")
            server_rst.Open("select * from serv_com", serv_cn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            ' idioma changes only when lenguaje on the current record is neither null nor empty;
            ' otherwise the earlier value is kept.
            If Not IsDBNull(server_rst.Fields("lenguaje").Value) Then
                If server_rst.Fields("lenguaje").Value.ToString <> "" Then
                    idioma = server_rst.Fields("lenguaje").Value.ToString
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Function verificar_conexion_internet() As Boolean
        Dim myWebRequest As Net.WebRequest
        ' Any exception while getting the response is treated as having no connection.
        myWebRequest = Net.WebRequest.Create(New Uri("http://www.google.com/"))
        Try
            myWebRequest.GetResponse().Close()
            myWebRequest = Nothing
            Return True
        Catch
            myWebRequest = Nothing
            ' Only the exact value "English" gives the English message; any other value gives the
            ' Spanish one.
            If idioma = "English" Then
                MsgBox("Not Connected to the Internet, Options Disabled...!", MsgBoxStyle.Exclamation, "Notification")
            Else
                MsgBox("No esta Conectado a internet, Opciones deshabilitadas...!", MsgBoxStyle.Exclamation, "Notificacion")
            End If
            Return False
        End Try
    End Function

    Private Sub GroupBox2_Enter(sender As Object, e As EventArgs)
    End Sub

    Private Sub GMapControl1_Resize(sender As Object, e As EventArgs)
        Try
            ' Keeps the zoom slider 100 pixels above the map's bottom edge and 50 pixels left of
            ' its width.
            TrackBar_zoom.Top = GMapControl1.Bottom - 100
            TrackBar_zoom.Left = GMapControl1.Width - 50
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub DispositivosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DispositivosToolStripMenuItem.Click
        Frm_dispositivos.TopLevel = True
        ' ShowDialog blocks this form until the device window closes.
        Frm_dispositivos.ShowDialog()
    End Sub

    Private Sub HistorialToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles HistorialToolStripMenuItem1.Click
        frm_gps_hst.TopLevel = True
        frm_gps_hst.ShowDialog()
    End Sub
End Class
End Namespace

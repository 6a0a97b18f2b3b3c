' Part of the main form that prepares database tables and opens secondary windows from its menu.
' Two routines send CREATE TABLE IF NOT EXISTS statements through the shared connections
' dbs_mantenimiento and dbs_reg_equipos. Because of that clause, they can run on every start
' without touching tables that already exist. Each menu handler sets TopLevel and shows its dialog
' modally. Exceptions are caught locally, Err is cleared and the message is shown, so a failure is
' reported instead of propagating.
Imports System.Data.OleDb

Imports RemotePhoneService
Imports System.Data.SqlClient
Imports GMap.NET.MapProviders
Imports GMap.NET
Imports GMap.NET.WindowsForms
Imports GMap.NET.WindowsForms.Markers
Imports ADODB
Imports System.Net.Mail

Partial Public Class Frmmon
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Creates log_opr, registros and zonas in the maintenance database. Dates and times are stored
    ''' as VARCHAR(25) text, and each table gets a serial id column that the database fills in.
    ''' </summary>
    Private Sub verifica_tablas_mt()
        Try
            ' All three statements share one Try, so if one fails, the statements after it are
            ' skipped and only that first error is shown.
            dbs_mantenimiento.Execute("CREATE TABLE if not exists log_opr (id  serial,operador  VARCHAR(255)  NULL,fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,cuenta_mst  VARCHAR(255)  NULL,accion  VARCHAR(255)  NULL,id_cli  VARCHAR(255)  NULL)")
            dbs_mantenimiento.Execute("CREATE TABLE if not exists registros (nombre  VARCHAR(255) null,cuenta varchar(10) null,vigilante  VARCHAR(255)  NULL,fecha  VARCHAR(25)  NULL,empresa  VARCHAR(255)  NULL,id  serial,turno  VARCHAR(25)  NULL,puestos  VARCHAR(25)  NULL,eventos_red_r  VARCHAR(25)  NULL,eventos_red_v  VARCHAR(25)  NULL,eventos_linea_r  VARCHAR(25)  NULL,eventos_linea_v  VARCHAR(25)  NULL,falla_bateria_r  VARCHAR(25)  NULL,falla_bateria_v  VARCHAR(25)  NULL,falla_ac_r  VARCHAR(25)  NULL,fecha_ini  VARCHAR(25)  NULL,falla_ac_v  VARCHAR(25)  NULL,dls_linea_r  VARCHAR(25)  NULL,dls_linea_v  VARCHAR(25)  NULL,fecha_fin  VARCHAR(25)  NULL,dls_red_r  VARCHAR(25)  NULL,dls_red_v  VARCHAR(25)  NULL,dialer_r  VARCHAR(25)  NULL,dialer_v  VARCHAR(25)  NULL,falla_sirena_r  VARCHAR(25)  NULL,falla_sirena_v  VARCHAR(25)  NULL,observaciones  text  NULL, estacion VARCHAR(10) NULL, culminado VARCHAR (10) null, tecnico VARCHAR (255) null)")
            dbs_mantenimiento.Execute("create table if not exists zonas (zona varchar(25) null,cuenta_mst varchar(25) null,num_part varchar(25) null,descripcion varchar(255) null,correccion text null,prueba_r varchar(25) null,prueba_v varchar(25) null,id_cli varchar(255) null,id serial)")
        Catch ex As Exception
            ' Resets the legacy VB Err object so code that checks Err later does not see this
            ' handled error.
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same pattern as verifica_tablas_mt, but for the sistemas and dispositivos tables in
    ''' the equipment database. If the first statement fails, the second one is not attempted.
    ''' </summary>
    Private Sub verifica_tablas_equ()

        Try
            dbs_reg_equipos.Execute("CREATE TABLE if not exists sistemas (id  serial,cuenta_mst  VARCHAR(10)  NULL,nom_cuenta  VARCHAR(100)  NULL,equipo  VARCHAR(100)  NULL,estacion  VARCHAR(25)  NULL)")
            dbs_reg_equipos.Execute("CREATE TABLE if not exists dispositivos (id_sistema  VARCHAR(25) null,nombre varchar(100) null,marca  VARCHAR(100)  NULL,serie  VARCHAR(100)  NULL,modelo  VARCHAR(100)  NULL,version varchar(100) null,direccion_ip  VARCHAR(25)  NULL,direccion_mac  VARCHAR(30)  NULL,fecha_install  VARCHAR(25)  NULL,usuario  VARCHAR(100)  NULL,password  VARCHAR(100)  NULL,cod_activo  VARCHAR(100)  NULL,mask VARCHAR(30)  NULL,gateway  VARCHAR(30)  NULL,dns  VARCHAR(100)  NULL,detalles  VARCHAR(1000)  NULL,ubicacion  VARCHAR(500)  NULL,estado varchar(30) null, id  serial, estacion varchar(10) null)")

        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub CambioDeOperadorToolStripMenuItem_DoubleClick(sender As Object, e As EventArgs) Handles CambioDeOperadorToolStripMenuItem.DoubleClick

    End Sub

    ''' <summary>
    ''' ShowDialog blocks until the dialog closes, so the main form cannot be used while it is open,
    ''' and this handler returns only afterwards.
    ''' </summary>
    Private Sub EmpresasToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EmpresasToolStripMenuItem.Click
        Try
            Frm_empresas.TopLevel = True
            Frm_empresas.ShowDialog()
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same modal pattern as the companies menu item, with its own error message.
    ''' </summary>
    Private Sub RegistroEquiposToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RegistroEquiposToolStripMenuItem.Click
        Try
            frm_equipos.TopLevel = True
            frm_equipos.ShowDialog()
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same modal pattern, and a failure while showing the window only produces a
    ''' message box.
    ''' </summary>
    Private Sub PruebasToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PruebasToolStripMenuItem.Click
        Try
            Frm_pruebas.TopLevel = True
            Frm_pruebas.ShowDialog()
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same modal pattern as the other menu handlers in this class.
    ''' </summary>
    Private Sub AppExternaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AppExternaToolStripMenuItem.Click
        Try
            Frm_app_ext.TopLevel = True
            Frm_app_ext.ShowDialog()
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub LogoTellatraToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LogoTellatraToolStripMenuItem.Click
        Try
            Frm_img_logo.TopLevel = True
            Frm_img_logo.ShowDialog()
        Catch ex As Exception
            ' As with the other menu items, errors opening the logo dialog are shown in a
            ' message.
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub


End Class

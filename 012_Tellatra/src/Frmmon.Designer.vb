Partial Class Frmmon
    Inherits System.Windows.Forms.Form

    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    Friend WithEvents Timer4 As System.Windows.Forms.Timer
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ArchivoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CambioDeOperadorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SalirToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BitácoraToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BitácoraDeNovedadesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColumnHeader11 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader10 As System.Windows.Forms.ColumnHeader
    Friend WithEvents AdministradorDeClientesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AdministrarCuentasToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DesactivarCuentasToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConfiguraciónToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TablasDeEventosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MiscelaneasToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReportesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MonitoreoDeAlarmasToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReportesDeBitácoraToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BuscarUsuariosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tellatra_pross As System.Diagnostics.Process
    Friend WithEvents PuertrodeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents PizarraDigitalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EstadoDeCuentasToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UltimosHistoricosDeLasCuentasToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CorreoElectronicotoolstripmenuitem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReceiberSerialToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ArchivoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CambioDeOperadorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SalirToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BitácoraToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BitácoraDeNovedadesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PizarraDigitalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AuditoriaMantenimientosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ControlVigilanciaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AdministradorDeClientesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AdministrarCuentasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BastonesGPRSEBSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DesactivarCuentasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EstadoDeCuentasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UltimosHistoricosDeLasCuentasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RegistroEquiposToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConfiguraciónToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TablasDeEventosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MiscelaneasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CorreoElectronicotoolstripmenuitem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PuertrodeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EmpresasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AppExternaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LogoTellatraToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MonitoreoDeAlarmasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportesDeBitácoraToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BuscarUsuariosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PruebasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReceiberSerialToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReceiberIPToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReceiberGPSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MensajesSMSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WathsappToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PollingDeREDToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader6 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader7 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader8 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader9 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader10 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader11 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader12 = New System.Windows.Forms.ColumnHeader()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.ListView2 = New System.Windows.Forms.ListView()
        Me.ColumnHeader13 = New System.Windows.Forms.ColumnHeader()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel4 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel5 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel6 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel7 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel8 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel9 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer4 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer5 = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStrip1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ArchivoToolStripMenuItem, Me.BitácoraToolStripMenuItem, Me.AdministradorDeClientesToolStripMenuItem, Me.ConfiguraciónToolStripMenuItem, Me.ReportesToolStripMenuItem, Me.PruebasToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1280, 24)
        Me.MenuStrip1.TabIndex = 0
        '
        'ArchivoToolStripMenuItem
        '
        Me.ArchivoToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CambioDeOperadorToolStripMenuItem, Me.SalirToolStripMenuItem})
        Me.ArchivoToolStripMenuItem.Name = "ArchivoToolStripMenuItem"
        Me.ArchivoToolStripMenuItem.Text = "Archivo"
        '
        'CambioDeOperadorToolStripMenuItem
        '
        Me.CambioDeOperadorToolStripMenuItem.Name = "CambioDeOperadorToolStripMenuItem"
        Me.CambioDeOperadorToolStripMenuItem.Text = "Cambio de Operador"
        '
        'SalirToolStripMenuItem
        '
        Me.SalirToolStripMenuItem.Name = "SalirToolStripMenuItem"
        Me.SalirToolStripMenuItem.Text = "Salir"
        '
        'BitácoraToolStripMenuItem
        '
        Me.BitácoraToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BitácoraDeNovedadesToolStripMenuItem, Me.PizarraDigitalToolStripMenuItem, Me.AuditoriaMantenimientosToolStripMenuItem, Me.ControlVigilanciaToolStripMenuItem})
        Me.BitácoraToolStripMenuItem.Name = "BitácoraToolStripMenuItem"
        Me.BitácoraToolStripMenuItem.Text = "Bitácora"
        '
        'BitácoraDeNovedadesToolStripMenuItem
        '
        Me.BitácoraDeNovedadesToolStripMenuItem.Name = "BitácoraDeNovedadesToolStripMenuItem"
        Me.BitácoraDeNovedadesToolStripMenuItem.Text = "Bitácora de Novedades"
        '
        'PizarraDigitalToolStripMenuItem
        '
        Me.PizarraDigitalToolStripMenuItem.Name = "PizarraDigitalToolStripMenuItem"
        Me.PizarraDigitalToolStripMenuItem.Text = "Pizarra Digital"
        '
        'AuditoriaMantenimientosToolStripMenuItem
        '
        Me.AuditoriaMantenimientosToolStripMenuItem.Name = "AuditoriaMantenimientosToolStripMenuItem"
        Me.AuditoriaMantenimientosToolStripMenuItem.Text = "Auditoría de Mantenimientos"
        '
        'ControlVigilanciaToolStripMenuItem
        '
        Me.ControlVigilanciaToolStripMenuItem.Name = "ControlVigilanciaToolStripMenuItem"
        Me.ControlVigilanciaToolStripMenuItem.Text = "Control de Vigilancia"
        '
        'AdministradorDeClientesToolStripMenuItem
        '
        Me.AdministradorDeClientesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AdministrarCuentasToolStripMenuItem, Me.BastonesGPRSEBSToolStripMenuItem, Me.DesactivarCuentasToolStripMenuItem, Me.EstadoDeCuentasToolStripMenuItem, Me.UltimosHistoricosDeLasCuentasToolStripMenuItem, Me.RegistroEquiposToolStripMenuItem})
        Me.AdministradorDeClientesToolStripMenuItem.Name = "AdministradorDeClientesToolStripMenuItem"
        Me.AdministradorDeClientesToolStripMenuItem.Text = "Administrador de Clientes"
        '
        'AdministrarCuentasToolStripMenuItem
        '
        Me.AdministrarCuentasToolStripMenuItem.Name = "AdministrarCuentasToolStripMenuItem"
        Me.AdministrarCuentasToolStripMenuItem.Text = "Administrar Cuentas"
        '
        'BastonesGPRSEBSToolStripMenuItem
        '
        Me.BastonesGPRSEBSToolStripMenuItem.Name = "BastonesGPRSEBSToolStripMenuItem"
        Me.BastonesGPRSEBSToolStripMenuItem.Text = "Bastones GPRS EBS"
        '
        'DesactivarCuentasToolStripMenuItem
        '
        Me.DesactivarCuentasToolStripMenuItem.Name = "DesactivarCuentasToolStripMenuItem"
        Me.DesactivarCuentasToolStripMenuItem.Text = "Desactivar Cuentas"
        '
        'EstadoDeCuentasToolStripMenuItem
        '
        Me.EstadoDeCuentasToolStripMenuItem.Name = "EstadoDeCuentasToolStripMenuItem"
        Me.EstadoDeCuentasToolStripMenuItem.Text = "Estado de Cuentas"
        '
        'UltimosHistoricosDeLasCuentasToolStripMenuItem
        '
        Me.UltimosHistoricosDeLasCuentasToolStripMenuItem.Name = "UltimosHistoricosDeLasCuentasToolStripMenuItem"
        Me.UltimosHistoricosDeLasCuentasToolStripMenuItem.Text = "Últimos Históricos de las Cuentas"
        '
        'RegistroEquiposToolStripMenuItem
        '
        Me.RegistroEquiposToolStripMenuItem.Name = "RegistroEquiposToolStripMenuItem"
        Me.RegistroEquiposToolStripMenuItem.Text = "Registro de Equipos"
        '
        'ConfiguraciónToolStripMenuItem
        '
        Me.ConfiguraciónToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TablasDeEventosToolStripMenuItem, Me.MiscelaneasToolStripMenuItem, Me.OToolStripMenuItem, Me.CorreoElectronicotoolstripmenuitem, Me.PuertrodeToolStripMenuItem, Me.EmpresasToolStripMenuItem, Me.AppExternaToolStripMenuItem, Me.LogoTellatraToolStripMenuItem})
        Me.ConfiguraciónToolStripMenuItem.Name = "ConfiguraciónToolStripMenuItem"
        Me.ConfiguraciónToolStripMenuItem.Text = "Configuración"
        '
        'TablasDeEventosToolStripMenuItem
        '
        Me.TablasDeEventosToolStripMenuItem.Name = "TablasDeEventosToolStripMenuItem"
        Me.TablasDeEventosToolStripMenuItem.Text = "Tablas de Eventos"
        '
        'MiscelaneasToolStripMenuItem
        '
        Me.MiscelaneasToolStripMenuItem.Name = "MiscelaneasToolStripMenuItem"
        Me.MiscelaneasToolStripMenuItem.Text = "Misceláneas"
        '
        'OToolStripMenuItem
        '
        Me.OToolStripMenuItem.Name = "OToolStripMenuItem"
        Me.OToolStripMenuItem.Text = "Operadores"
        '
        'CorreoElectronicotoolstripmenuitem
        '
        Me.CorreoElectronicotoolstripmenuitem.Name = "CorreoElectronicotoolstripmenuitem"
        Me.CorreoElectronicotoolstripmenuitem.Text = "Correo Electrónico"
        '
        'PuertrodeToolStripMenuItem
        '
        Me.PuertrodeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReceiberSerialToolStripMenuItem1, Me.ReceiberIPToolStripMenuItem1, Me.ReceiberGPSToolStripMenuItem, Me.MensajesSMSToolStripMenuItem, Me.WathsappToolStripMenuItem, Me.PollingDeREDToolStripMenuItem})
        Me.PuertrodeToolStripMenuItem.Name = "PuertrodeToolStripMenuItem"
        Me.PuertrodeToolStripMenuItem.Text = "Puertos de Recepción"
        '
        'ReceiberSerialToolStripMenuItem1
        '
        Me.ReceiberSerialToolStripMenuItem1.Name = "ReceiberSerialToolStripMenuItem1"
        Me.ReceiberSerialToolStripMenuItem1.Text = "Receiber Serial"
        '
        'ReceiberIPToolStripMenuItem1
        '
        Me.ReceiberIPToolStripMenuItem1.Name = "ReceiberIPToolStripMenuItem1"
        Me.ReceiberIPToolStripMenuItem1.Text = "Receiber IP"
        '
        'ReceiberGPSToolStripMenuItem
        '
        Me.ReceiberGPSToolStripMenuItem.Name = "ReceiberGPSToolStripMenuItem"
        Me.ReceiberGPSToolStripMenuItem.Text = "Receiber GPS"
        '
        'MensajesSMSToolStripMenuItem
        '
        Me.MensajesSMSToolStripMenuItem.Name = "MensajesSMSToolStripMenuItem"
        Me.MensajesSMSToolStripMenuItem.Text = "Mensajes SMS"
        '
        'WathsappToolStripMenuItem
        '
        Me.WathsappToolStripMenuItem.Name = "WathsappToolStripMenuItem"
        Me.WathsappToolStripMenuItem.Text = "Whatsapp"
        '
        'PollingDeREDToolStripMenuItem
        '
        Me.PollingDeREDToolStripMenuItem.Name = "PollingDeREDToolStripMenuItem"
        Me.PollingDeREDToolStripMenuItem.Text = "Polling de Red"
        '
        'EmpresasToolStripMenuItem
        '
        Me.EmpresasToolStripMenuItem.Name = "EmpresasToolStripMenuItem"
        Me.EmpresasToolStripMenuItem.Text = "Empresas"
        '
        'AppExternaToolStripMenuItem
        '
        Me.AppExternaToolStripMenuItem.Name = "AppExternaToolStripMenuItem"
        Me.AppExternaToolStripMenuItem.Text = "App Externa"
        '
        'LogoTellatraToolStripMenuItem
        '
        Me.LogoTellatraToolStripMenuItem.Name = "LogoTellatraToolStripMenuItem"
        Me.LogoTellatraToolStripMenuItem.Text = "Logo Tellatra"
        '
        'ReportesToolStripMenuItem
        '
        Me.ReportesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MonitoreoDeAlarmasToolStripMenuItem, Me.ReportesDeBitácoraToolStripMenuItem, Me.BuscarUsuariosToolStripMenuItem})
        Me.ReportesToolStripMenuItem.Name = "ReportesToolStripMenuItem"
        Me.ReportesToolStripMenuItem.Text = "Reportes"
        '
        'MonitoreoDeAlarmasToolStripMenuItem
        '
        Me.MonitoreoDeAlarmasToolStripMenuItem.Name = "MonitoreoDeAlarmasToolStripMenuItem"
        Me.MonitoreoDeAlarmasToolStripMenuItem.Text = "Monitoreo de Alarmas"
        '
        'ReportesDeBitácoraToolStripMenuItem
        '
        Me.ReportesDeBitácoraToolStripMenuItem.Name = "ReportesDeBitácoraToolStripMenuItem"
        Me.ReportesDeBitácoraToolStripMenuItem.Text = "Reportes de Bitácora"
        '
        'BuscarUsuariosToolStripMenuItem
        '
        Me.BuscarUsuariosToolStripMenuItem.Name = "BuscarUsuariosToolStripMenuItem"
        Me.BuscarUsuariosToolStripMenuItem.Text = "Buscar Usuarios"
        '
        'PruebasToolStripMenuItem
        '
        Me.PruebasToolStripMenuItem.Name = "PruebasToolStripMenuItem"
        Me.PruebasToolStripMenuItem.Text = "Pruebas"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(4, 30)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(33, 18)
        Me.Label5.Text = "Fecha"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Location = New System.Drawing.Point(40, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(70, 18)
        Me.Label1.Text = ""
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(115, 30)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(30, 18)
        Me.Label6.Text = "Hora"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label2.Location = New System.Drawing.Point(148, 30)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(52, 18)
        Me.Label2.Text = ""
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(205, 30)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(28, 18)
        Me.Label7.Text = "Opr:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label4.Location = New System.Drawing.Point(236, 30)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(36, 18)
        Me.Label4.Text = ""
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(275, 30)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(46, 18)
        Me.Label8.Text = "Nombre"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label3.Location = New System.Drawing.Point(324, 30)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(112, 18)
        Me.Label3.Text = ""
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(439, 30)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(112, 18)
        Me.Label9.Text = "Eventos Pendientes"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label10
        '
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label10.Location = New System.Drawing.Point(554, 30)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(26, 18)
        Me.Label10.Text = "0"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(583, 27)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(86, 24)
        Me.Button1.Text = "Vista Mosaico"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(672, 27)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(112, 24)
        Me.Button2.Text = "Ocultar Estaciones"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(787, 27)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(48, 24)
        Me.Button4.Text = "Filtrar"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button8
        '
        Me.Button8.Location = New System.Drawing.Point(838, 27)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(48, 24)
        Me.Button8.Text = "Omitir"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(889, 27)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(48, 24)
        Me.Button7.Text = "Estado"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(940, 27)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(70, 24)
        Me.Button3.Text = "Estaciones"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.Location = New System.Drawing.Point(1013, 30)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(76, 18)
        Me.CheckBox2.Text = "Cámaras"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Controls.Add(Me.Label14)
        Me.GroupBox1.Controls.Add(Me.Label15)
        Me.GroupBox1.Controls.Add(Me.Label16)
        Me.GroupBox1.Controls.Add(Me.Label17)
        Me.GroupBox1.Controls.Add(Me.Label18)
        Me.GroupBox1.Controls.Add(Me.Label19)
        Me.GroupBox1.Controls.Add(Me.Label20)
        Me.GroupBox1.Controls.Add(Me.Label21)
        Me.GroupBox1.Location = New System.Drawing.Point(1092, 22)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(186, 31)
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label11.Location = New System.Drawing.Point(3, 12)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(76, 16)
        Me.Label11.Text = "Estaciones Activas"
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Red
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label12.Location = New System.Drawing.Point(79, 12)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(9, 14)
        Me.Label12.Text = "1"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.Red
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label13.Location = New System.Drawing.Point(89, 12)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(9, 14)
        Me.Label13.Text = "2"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.Color.Red
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label14.Location = New System.Drawing.Point(99, 12)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(9, 14)
        Me.Label14.Text = "3"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.Red
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label15.Location = New System.Drawing.Point(109, 12)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(9, 14)
        Me.Label15.Text = "4"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.Red
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label16.Location = New System.Drawing.Point(119, 12)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(9, 14)
        Me.Label16.Text = "5"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.Color.Red
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label17.Location = New System.Drawing.Point(129, 12)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(9, 14)
        Me.Label17.Text = "6"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label18
        '
        Me.Label18.BackColor = System.Drawing.Color.Red
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label18.Location = New System.Drawing.Point(139, 12)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(9, 14)
        Me.Label18.Text = "7"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label19
        '
        Me.Label19.BackColor = System.Drawing.Color.Red
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label19.Location = New System.Drawing.Point(149, 12)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(9, 14)
        Me.Label19.Text = "8"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label20
        '
        Me.Label20.BackColor = System.Drawing.Color.Red
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label20.Location = New System.Drawing.Point(159, 12)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(9, 14)
        Me.Label20.Text = "9"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label21
        '
        Me.Label21.BackColor = System.Drawing.Color.Red
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.Label21.Location = New System.Drawing.Point(169, 12)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(9, 14)
        Me.Label21.Text = "0"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ListView1
        '
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader6, Me.ColumnHeader7, Me.ColumnHeader8, Me.ColumnHeader9, Me.ColumnHeader10, Me.ColumnHeader11, Me.ColumnHeader12})
        Me.ListView1.FullRowSelect = True
        Me.ListView1.GridLines = True
        Me.ListView1.HideSelection = False
        Me.ListView1.Location = New System.Drawing.Point(5, 55)
        Me.ListView1.MultiSelect = False
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(1260, 695)
        Me.ListView1.TabIndex = 1
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "P"
        Me.ColumnHeader1.Width = 30
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Hora"
        Me.ColumnHeader2.Width = 65
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Cuenta"
        Me.ColumnHeader3.Width = 60
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Nombre Cliente"
        Me.ColumnHeader4.Width = 190
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Partición"
        Me.ColumnHeader5.Width = 130
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "N° Part"
        Me.ColumnHeader6.Width = 50
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Text = "Código"
        Me.ColumnHeader7.Width = 60
        '
        'ColumnHeader8
        '
        Me.ColumnHeader8.Text = "Tipo"
        Me.ColumnHeader8.Width = 130
        '
        'ColumnHeader9
        '
        Me.ColumnHeader9.Text = "Descripción"
        Me.ColumnHeader9.Width = 270
        '
        'ColumnHeader10
        '
        Me.ColumnHeader10.Text = "Indice"
        Me.ColumnHeader10.Width = 60
        '
        'ColumnHeader11
        '
        Me.ColumnHeader11.Text = "Receptor"
        Me.ColumnHeader11.Width = 60
        '
        'ColumnHeader12
        '
        Me.ColumnHeader12.Text = "Línea"
        Me.ColumnHeader12.Width = 50
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.ComboBox1)
        Me.GroupBox2.Controls.Add(Me.Button5)
        Me.GroupBox2.Controls.Add(Me.Label22)
        Me.GroupBox2.Controls.Add(Me.ComboBox2)
        Me.GroupBox2.Controls.Add(Me.CheckBox1)
        Me.GroupBox2.Controls.Add(Me.Button6)
        Me.GroupBox2.Location = New System.Drawing.Point(700, 55)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(360, 110)
        Me.GroupBox2.Text = "Tipos"
        Me.GroupBox2.Visible = False
        '
        'ComboBox1
        '
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.Location = New System.Drawing.Point(10, 20)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(200, 21)
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(220, 18)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(130, 24)
        Me.Button5.Text = "Filtrar Ahora"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(10, 50)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(75, 18)
        Me.Label22.Text = "Clasificación"
        '
        'ComboBox2
        '
        Me.ComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox2.Location = New System.Drawing.Point(90, 47)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(120, 21)
        '
        'CheckBox1
        '
        Me.CheckBox1.Location = New System.Drawing.Point(10, 80)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(160, 20)
        Me.CheckBox1.Text = "Incluir Pendientes"
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(220, 76)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(130, 24)
        Me.Button6.Text = "Procesar Eventos"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.ListView2)
        Me.GroupBox3.Location = New System.Drawing.Point(840, 55)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(220, 260)
        Me.GroupBox3.Text = "Tipos"
        Me.GroupBox3.Visible = False
        '
        'ListView2
        '
        Me.ListView2.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader13})
        Me.ListView2.FullRowSelect = True
        Me.ListView2.HideSelection = False
        Me.ListView2.Location = New System.Drawing.Point(8, 18)
        Me.ListView2.MultiSelect = False
        Me.ListView2.Name = "ListView2"
        Me.ListView2.Size = New System.Drawing.Size(204, 232)
        Me.ListView2.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader13
        '
        Me.ColumnHeader13.Text = "Omitir"
        Me.ColumnHeader13.Width = 180
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripStatusLabel2, Me.ToolStripStatusLabel3, Me.ToolStripStatusLabel4, Me.ToolStripStatusLabel5, Me.ToolStripStatusLabel6, Me.ToolStripStatusLabel7, Me.ToolStripStatusLabel8, Me.ToolStripStatusLabel9})
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1280, 22)
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        '
        'ToolStripStatusLabel4
        '
        Me.ToolStripStatusLabel4.Name = "ToolStripStatusLabel4"
        '
        'ToolStripStatusLabel5
        '
        Me.ToolStripStatusLabel5.Name = "ToolStripStatusLabel5"
        '
        'ToolStripStatusLabel6
        '
        Me.ToolStripStatusLabel6.Name = "ToolStripStatusLabel6"
        '
        'ToolStripStatusLabel7
        '
        Me.ToolStripStatusLabel7.Name = "ToolStripStatusLabel7"
        '
        'ToolStripStatusLabel8
        '
        Me.ToolStripStatusLabel8.Name = "ToolStripStatusLabel8"
        '
        'ToolStripStatusLabel9
        '
        Me.ToolStripStatusLabel9.Name = "ToolStripStatusLabel9"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        '
        'Frmmon
        '
        Me.ClientSize = New System.Drawing.Size(1280, 800)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.Button8)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Frmmon"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class

' Declares the state of a Windows Forms window: its menu items, timers, buttons, status-bar
' labels, group boxes, list view, combo boxes and check boxes, each held in a WithEvents field so
' that handlers with Handles clauses can bind to its events. It also holds per-window state:
' integer flags, a lenguaje instance, several ADODB recordsets and references to background
' threads. The constructor calls InitializeComponent. Dispose releases the components container
' before handing off to the base form.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Drawing.Printing

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Frmmon
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes sure the base form is disposed even if disposing the components
        ' container throws.
        Try
            ' The container is disposed only on an explicit Dispose (disposing True), not when
            ' called from finalization, and only if it was ever created, since it stays Nothing
            ' otherwise.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Form.Dispose releases the window handle and the child controls, so this must run on
            ' every path.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because the field is WithEvents, assigning a new instance to it detaches handlers from the
    ''' old object and attaches them to the new one.
    ''' </summary>
    Friend WithEvents ReceiberIPToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' These are Windows Forms timers, so their Tick events run on the UI thread and their handlers
    ''' can touch controls without marshalling.
    ''' </summary>
    Friend WithEvents Timer5 As System.Windows.Forms.Timer
    Friend WithEvents Timer6 As System.Windows.Forms.Timer
    Friend WithEvents MensajesSMSToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Button1 As System.Windows.Forms.Button
    ''' <summary>
    ''' The status strip carries ten separate labels, numbered 1 to 10, each addressable on its own.
    ''' </summary>
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel3 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel4 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel5 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel6 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel7 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel8 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel9 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel10 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents PollingDeREDToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader12 As System.Windows.Forms.ColumnHeader
    Friend WithEvents WathsappToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents ReceiberGPSToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents BastonesGPRSEBSToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents AuditoriaMantenimientosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ControlVigilanciaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents ListView2 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader13 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents EmpresasToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RegistroEquiposToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents PruebasToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AppExternaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LogoTellatraToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Field initializers run before the constructor body. So bloq_lv, filtrar_n and omitir_n start
    ''' at 0 and ver_estaciones at 1 before InitializeComponent is called.
    ''' </summary>
    Private bloq_lv As Integer = 0
    ''' <summary>
    ''' Each window gets its own lenguaje instance, created during construction.
    ''' </summary>
    Private lengua As New lenguaje
    ''' <summary>
    ''' Holds False until something assigns it, as Boolean fields default to False.
    ''' </summary>
    Private NotClose As Boolean
    ''' <summary>
    ''' Public, so code outside the form can read or set it; it starts at 0.
    ''' </summary>
    Public frm_rec As Integer
    Private ver_estaciones As Integer = 1
    ''' <summary>
    ''' The recordset fields are only declared here and stay Nothing until assigned.
    ''' </summary>
    Private rst_whats As ADODB.Recordset
    Private rst_tmp_bkp As ADODB.Recordset
    Private rst_sms_conf As ADODB.Recordset
    Private rst_correo As ADODB.Recordset
    ''' <summary>
    ''' The Thread fields are Nothing until a thread is created. Code running on those threads must
    ''' use Invoke to reach controls, because Windows Forms controls may only be touched from the
    ''' thread that created them.
    ''' </summary>
    Private fecha_hora_thread As Threading.Thread
    Private rst_evt_serial As ADODB.Recordset
    Private rst_evt_gprs As ADODB.Recordset
    Private rst_evt_internet As ADODB.Recordset
    Private rst_evt_android As ADODB.Recordset
    Private thread_sms_msj As Threading.Thread
    Private recibe_evt_ser As Threading.Thread
    Private filtrar_n As Integer = 0
    ''' <summary>
    ''' Friend rather than Private, so any code in the same assembly can change omitir_n, while
    ''' filtrar_n is reachable only inside the form.
    ''' </summary>
    Friend omitir_n As Integer = 0
    Private thread_agrega_lv As Threading.Thread
    Private thread_elimina_lv As Threading.Thread
    Private thread_pop_up As Threading.Thread

    ''' <summary>
    ''' Any constructor setup that touches the control fields has to come after the
    ''' InitializeComponent call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class

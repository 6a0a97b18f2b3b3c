Option Strict Off
Option Explicit On

'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.Serializable(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.ComponentModel.ToolboxItem(true),  _
 Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedDataSetSchema"),  _
 Global.System.Xml.Serialization.XmlRootAttribute("reportviewer"),  _
 Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.DataSet")>  _
Partial Public Class reportviewer
    Inherits Global.System.Data.DataSet
    
    Private tablerpt_averia As rpt_averiaDataTable
    
    Private tablerpt_bitacora As rpt_bitacoraDataTable
    
    Private tablerpt_cliente As rpt_clienteDataTable
    
    Private tablerpt_etiq_cliente As rpt_etiq_clienteDataTable
    
    Private tablerpt_historia As rpt_historiaDataTable
    
    Private tablerpt_horario As rpt_horarioDataTable
    
    Private tablerpt_list_cliente As rpt_list_clienteDataTable
    
    Private tablerpt_list_correo As rpt_list_correoDataTable
    
    Private tablerpt_list_mensajes As rpt_list_mensajesDataTable
    
    Private tablerpt_list_telegram As rpt_list_telegramDataTable
    
    Private tablerpt_operador As rpt_operadorDataTable
    
    Private tablerpt_panel As rpt_panelDataTable
    
    Private tablerpt_part As rpt_partDataTable
    
    Private tablerpt_usr As rpt_usrDataTable
    
    Private tablerpt_zone As rpt_zoneDataTable
    
    Private tablerpt_estadistica As rpt_estadisticaDataTable
    
    Private tablemantenimientos As mantenimientosDataTable
    
    Private tablezonas_mant As zonas_mantDataTable
    
    Private tablelog_opr_mant As log_opr_mantDataTable
    
    Private tablerpt_ctr_vig As rpt_ctr_vigDataTable
    
    Private tablerpt_vig_repo As rpt_vig_repoDataTable
    
    Private tablerpt_equip As rpt_equipDataTable
    
    Private tablenovedades As novedadesDataTable
    
    Private tablereport_mant_hst As report_mant_hstDataTable
    
    Private tablelogo_tellatra As logo_tellatraDataTable
    
    Private _schemaSerializationMode As Global.System.Data.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler MyBase.Relations.CollectionChanged, schemaChangedHandler
        Me.EndInit
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context, false)
        If (Me.IsBinarySerialized(info, context) = true) Then
            Me.InitVars(false)
            Dim schemaChangedHandler1 As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
            AddHandler Me.Tables.CollectionChanged, schemaChangedHandler1
            AddHandler Me.Relations.CollectionChanged, schemaChangedHandler1
            Return
        End If
        Dim strSchema As String = CType(info.GetValue("XmlSchema", GetType(String)),String)
        If (Me.DetermineSchemaSerializationMode(info, context) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
            If (Not (ds.Tables("rpt_averia")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_averiaDataTable(ds.Tables("rpt_averia")))
            End If
            If (Not (ds.Tables("rpt_bitacora")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_bitacoraDataTable(ds.Tables("rpt_bitacora")))
            End If
            If (Not (ds.Tables("rpt_cliente")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_clienteDataTable(ds.Tables("rpt_cliente")))
            End If
            If (Not (ds.Tables("rpt_etiq_cliente")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_etiq_clienteDataTable(ds.Tables("rpt_etiq_cliente")))
            End If
            If (Not (ds.Tables("rpt_historia")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_historiaDataTable(ds.Tables("rpt_historia")))
            End If
            If (Not (ds.Tables("rpt_horario")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_horarioDataTable(ds.Tables("rpt_horario")))
            End If
            If (Not (ds.Tables("rpt_list_cliente")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_list_clienteDataTable(ds.Tables("rpt_list_cliente")))
            End If
            If (Not (ds.Tables("rpt_list_correo")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_list_correoDataTable(ds.Tables("rpt_list_correo")))
            End If
            If (Not (ds.Tables("rpt_list_mensajes")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_list_mensajesDataTable(ds.Tables("rpt_list_mensajes")))
            End If
            If (Not (ds.Tables("rpt_list_telegram")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_list_telegramDataTable(ds.Tables("rpt_list_telegram")))
            End If
            If (Not (ds.Tables("rpt_operador")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_operadorDataTable(ds.Tables("rpt_operador")))
            End If
            If (Not (ds.Tables("rpt_panel")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_panelDataTable(ds.Tables("rpt_panel")))
            End If
            If (Not (ds.Tables("rpt_part")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_partDataTable(ds.Tables("rpt_part")))
            End If
            If (Not (ds.Tables("rpt_usr")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_usrDataTable(ds.Tables("rpt_usr")))
            End If
            If (Not (ds.Tables("rpt_zone")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_zoneDataTable(ds.Tables("rpt_zone")))
            End If
            If (Not (ds.Tables("rpt_estadistica")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_estadisticaDataTable(ds.Tables("rpt_estadistica")))
            End If
            If (Not (ds.Tables("mantenimientos")) Is Nothing) Then
                MyBase.Tables.Add(New mantenimientosDataTable(ds.Tables("mantenimientos")))
            End If
            If (Not (ds.Tables("zonas_mant")) Is Nothing) Then
                MyBase.Tables.Add(New zonas_mantDataTable(ds.Tables("zonas_mant")))
            End If
            If (Not (ds.Tables("log_opr_mant")) Is Nothing) Then
                MyBase.Tables.Add(New log_opr_mantDataTable(ds.Tables("log_opr_mant")))
            End If
            If (Not (ds.Tables("rpt_ctr_vig")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_ctr_vigDataTable(ds.Tables("rpt_ctr_vig")))
            End If
            If (Not (ds.Tables("rpt_vig_repo")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_vig_repoDataTable(ds.Tables("rpt_vig_repo")))
            End If
            If (Not (ds.Tables("rpt_equip")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_equipDataTable(ds.Tables("rpt_equip")))
            End If
            If (Not (ds.Tables("novedades")) Is Nothing) Then
                MyBase.Tables.Add(New novedadesDataTable(ds.Tables("novedades")))
            End If
            If (Not (ds.Tables("report_mant_hst")) Is Nothing) Then
                MyBase.Tables.Add(New report_mant_hstDataTable(ds.Tables("report_mant_hst")))
            End If
            If (Not (ds.Tables("logo_tellatra")) Is Nothing) Then
                MyBase.Tables.Add(New logo_tellatraDataTable(ds.Tables("logo_tellatra")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            Me.InitVars
        Else
            Me.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
        End If
        Me.GetSerializationData(info, context)
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler Me.Relations.CollectionChanged, schemaChangedHandler
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property rpt_averia() As rpt_averiaDataTable
        Get
            Return Me.tablerpt_averia
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property rpt_bitacora() As rpt_bitacoraDataTable
        Get
            Return Me.tablerpt_bitacora
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property rpt_cliente() As rpt_clienteDataTable
        Get
            Return Me.tablerpt_cliente
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property rpt_etiq_cliente() As rpt_etiq_clienteDataTable
        Get
            Return Me.tablerpt_etiq_cliente
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property rpt_historia() As rpt_historiaDataTable
        Get
            Return Me.tablerpt_historia
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property rpt_horario() As rpt_horarioDataTable
        Get
            Return Me.tablerpt_horario
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property rpt_list_cliente() As rpt_list_clienteDataTable
        Get
            Return Me.tablerpt_list_cliente
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property rpt_list_correo() As rpt_list_correoDataTable
        Get
            Return Me.tablerpt_list_correo
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property rpt_list_mensajes() As rpt_list_mensajesDataTable
        Get
            Return Me.tablerpt_list_mensajes
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property rpt_list_telegram() As rpt_list_telegramDataTable
        Get
            Return Me.tablerpt_list_telegram
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property rpt_operador() As rpt_operadorDataTable
        Get
            Return Me.tablerpt_operador
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property rpt_panel() As rpt_panelDataTable
        Get
            Return Me.tablerpt_panel
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property rpt_part() As rpt_partDataTable
        Get
            Return Me.tablerpt_part
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property rpt_usr() As rpt_usrDataTable
        Get
            Return Me.tablerpt_usr
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property rpt_zone() As rpt_zoneDataTable
        Get
            Return Me.tablerpt_zone
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property rpt_estadistica() As rpt_estadisticaDataTable
        Get
            Return Me.tablerpt_estadistica
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property mantenimientos() As mantenimientosDataTable
        Get
            Return Me.tablemantenimientos
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property zonas_mant() As zonas_mantDataTable
        Get
            Return Me.tablezonas_mant
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property log_opr_mant() As log_opr_mantDataTable
        Get
            Return Me.tablelog_opr_mant
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property rpt_ctr_vig() As rpt_ctr_vigDataTable
        Get
            Return Me.tablerpt_ctr_vig
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property rpt_vig_repo() As rpt_vig_repoDataTable
        Get
            Return Me.tablerpt_vig_repo
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property rpt_equip() As rpt_equipDataTable
        Get
            Return Me.tablerpt_equip
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property novedades() As novedadesDataTable
        Get
            Return Me.tablenovedades
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property report_mant_hst() As report_mant_hstDataTable
        Get
            Return Me.tablereport_mant_hst
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property logo_tellatra() As logo_tellatraDataTable
        Get
            Return Me.tablelogo_tellatra
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.BrowsableAttribute(true),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible)>  _
    Public Overrides Property SchemaSerializationMode() As Global.System.Data.SchemaSerializationMode
        Get
            Return Me._schemaSerializationMode
        End Get
        Set
            Me._schemaSerializationMode = value
        End Set
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Shadows ReadOnly Property Tables() As Global.System.Data.DataTableCollection
        Get
            Return MyBase.Tables
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Shadows ReadOnly Property Relations() As Global.System.Data.DataRelationCollection
        Get
            Return MyBase.Relations
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Protected Overrides Sub InitializeDerivedDataSet()
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As reportviewer = CType(MyBase.Clone,reportviewer)
        cln.InitVars
        cln.SchemaSerializationMode = Me.SchemaSerializationMode
        Return cln
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Protected Overrides Function ShouldSerializeTables() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Protected Overrides Sub ReadXmlSerializable(ByVal reader As Global.System.Xml.XmlReader)
        If (Me.DetermineSchemaSerializationMode(reader) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Me.Reset
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXml(reader)
            If (Not (ds.Tables("rpt_averia")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_averiaDataTable(ds.Tables("rpt_averia")))
            End If
            If (Not (ds.Tables("rpt_bitacora")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_bitacoraDataTable(ds.Tables("rpt_bitacora")))
            End If
            If (Not (ds.Tables("rpt_cliente")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_clienteDataTable(ds.Tables("rpt_cliente")))
            End If
            If (Not (ds.Tables("rpt_etiq_cliente")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_etiq_clienteDataTable(ds.Tables("rpt_etiq_cliente")))
            End If
            If (Not (ds.Tables("rpt_historia")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_historiaDataTable(ds.Tables("rpt_historia")))
            End If
            If (Not (ds.Tables("rpt_horario")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_horarioDataTable(ds.Tables("rpt_horario")))
            End If
            If (Not (ds.Tables("rpt_list_cliente")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_list_clienteDataTable(ds.Tables("rpt_list_cliente")))
            End If
            If (Not (ds.Tables("rpt_list_correo")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_list_correoDataTable(ds.Tables("rpt_list_correo")))
            End If
            If (Not (ds.Tables("rpt_list_mensajes")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_list_mensajesDataTable(ds.Tables("rpt_list_mensajes")))
            End If
            If (Not (ds.Tables("rpt_list_telegram")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_list_telegramDataTable(ds.Tables("rpt_list_telegram")))
            End If
            If (Not (ds.Tables("rpt_operador")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_operadorDataTable(ds.Tables("rpt_operador")))
            End If
            If (Not (ds.Tables("rpt_panel")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_panelDataTable(ds.Tables("rpt_panel")))
            End If
            If (Not (ds.Tables("rpt_part")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_partDataTable(ds.Tables("rpt_part")))
            End If
            If (Not (ds.Tables("rpt_usr")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_usrDataTable(ds.Tables("rpt_usr")))
            End If
            If (Not (ds.Tables("rpt_zone")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_zoneDataTable(ds.Tables("rpt_zone")))
            End If
            If (Not (ds.Tables("rpt_estadistica")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_estadisticaDataTable(ds.Tables("rpt_estadistica")))
            End If
            If (Not (ds.Tables("mantenimientos")) Is Nothing) Then
                MyBase.Tables.Add(New mantenimientosDataTable(ds.Tables("mantenimientos")))
            End If
            If (Not (ds.Tables("zonas_mant")) Is Nothing) Then
                MyBase.Tables.Add(New zonas_mantDataTable(ds.Tables("zonas_mant")))
            End If
            If (Not (ds.Tables("log_opr_mant")) Is Nothing) Then
                MyBase.Tables.Add(New log_opr_mantDataTable(ds.Tables("log_opr_mant")))
            End If
            If (Not (ds.Tables("rpt_ctr_vig")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_ctr_vigDataTable(ds.Tables("rpt_ctr_vig")))
            End If
            If (Not (ds.Tables("rpt_vig_repo")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_vig_repoDataTable(ds.Tables("rpt_vig_repo")))
            End If
            If (Not (ds.Tables("rpt_equip")) Is Nothing) Then
                MyBase.Tables.Add(New rpt_equipDataTable(ds.Tables("rpt_equip")))
            End If
            If (Not (ds.Tables("novedades")) Is Nothing) Then
                MyBase.Tables.Add(New novedadesDataTable(ds.Tables("novedades")))
            End If
            If (Not (ds.Tables("report_mant_hst")) Is Nothing) Then
                MyBase.Tables.Add(New report_mant_hstDataTable(ds.Tables("report_mant_hst")))
            End If
            If (Not (ds.Tables("logo_tellatra")) Is Nothing) Then
                MyBase.Tables.Add(New logo_tellatraDataTable(ds.Tables("logo_tellatra")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            Me.InitVars
        Else
            Me.ReadXml(reader)
            Me.InitVars
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Protected Overrides Function GetSchemaSerializable() As Global.System.Xml.Schema.XmlSchema
        Dim stream As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
        Me.WriteXmlSchema(New Global.System.Xml.XmlTextWriter(stream, Nothing))
        stream.Position = 0
        Return Global.System.Xml.Schema.XmlSchema.Read(New Global.System.Xml.XmlTextReader(stream), Nothing)
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Friend Overloads Sub InitVars()
        Me.InitVars(true)
    End Sub
    
End Class

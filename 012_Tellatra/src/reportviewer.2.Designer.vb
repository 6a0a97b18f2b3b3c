Option Strict Off
Option Explicit On

Partial Public Class reportviewer
    Inherits Global.System.Data.DataSet
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Friend Overloads Sub InitVars(ByVal initTable As Boolean)
        Me.tablerpt_averia = CType(MyBase.Tables("rpt_averia"),rpt_averiaDataTable)
        If (initTable = true) Then
            If (Not (Me.tablerpt_averia) Is Nothing) Then
                Me.tablerpt_averia.InitVars
            End If
        End If
        Me.tablerpt_bitacora = CType(MyBase.Tables("rpt_bitacora"),rpt_bitacoraDataTable)
        If (initTable = true) Then
            If (Not (Me.tablerpt_bitacora) Is Nothing) Then
                Me.tablerpt_bitacora.InitVars
            End If
        End If
        Me.tablerpt_cliente = CType(MyBase.Tables("rpt_cliente"),rpt_clienteDataTable)
        If (initTable = true) Then
            If (Not (Me.tablerpt_cliente) Is Nothing) Then
                Me.tablerpt_cliente.InitVars
            End If
        End If
        Me.tablerpt_etiq_cliente = CType(MyBase.Tables("rpt_etiq_cliente"),rpt_etiq_clienteDataTable)
        If (initTable = true) Then
            If (Not (Me.tablerpt_etiq_cliente) Is Nothing) Then
                Me.tablerpt_etiq_cliente.InitVars
            End If
        End If
        Me.tablerpt_historia = CType(MyBase.Tables("rpt_historia"),rpt_historiaDataTable)
        If (initTable = true) Then
            If (Not (Me.tablerpt_historia) Is Nothing) Then
                Me.tablerpt_historia.InitVars
            End If
        End If
        Me.tablerpt_horario = CType(MyBase.Tables("rpt_horario"),rpt_horarioDataTable)
        If (initTable = true) Then
            If (Not (Me.tablerpt_horario) Is Nothing) Then
                Me.tablerpt_horario.InitVars
            End If
        End If
        Me.tablerpt_list_cliente = CType(MyBase.Tables("rpt_list_cliente"),rpt_list_clienteDataTable)
        If (initTable = true) Then
            If (Not (Me.tablerpt_list_cliente) Is Nothing) Then
                Me.tablerpt_list_cliente.InitVars
            End If
        End If
        Me.tablerpt_list_correo = CType(MyBase.Tables("rpt_list_correo"),rpt_list_correoDataTable)
        If (initTable = true) Then
            If (Not (Me.tablerpt_list_correo) Is Nothing) Then
                Me.tablerpt_list_correo.InitVars
            End If
        End If
        Me.tablerpt_list_mensajes = CType(MyBase.Tables("rpt_list_mensajes"),rpt_list_mensajesDataTable)
        If (initTable = true) Then
            If (Not (Me.tablerpt_list_mensajes) Is Nothing) Then
                Me.tablerpt_list_mensajes.InitVars
            End If
        End If
        Me.tablerpt_list_telegram = CType(MyBase.Tables("rpt_list_telegram"),rpt_list_telegramDataTable)
        If (initTable = true) Then
            If (Not (Me.tablerpt_list_telegram) Is Nothing) Then
                Me.tablerpt_list_telegram.InitVars
            End If
        End If
        Me.tablerpt_operador = CType(MyBase.Tables("rpt_operador"),rpt_operadorDataTable)
        If (initTable = true) Then
            If (Not (Me.tablerpt_operador) Is Nothing) Then
                Me.tablerpt_operador.InitVars
            End If
        End If
        Me.tablerpt_panel = CType(MyBase.Tables("rpt_panel"),rpt_panelDataTable)
        If (initTable = true) Then
            If (Not (Me.tablerpt_panel) Is Nothing) Then
                Me.tablerpt_panel.InitVars
            End If
        End If
        Me.tablerpt_part = CType(MyBase.Tables("rpt_part"),rpt_partDataTable)
        If (initTable = true) Then
            If (Not (Me.tablerpt_part) Is Nothing) Then
                Me.tablerpt_part.InitVars
            End If
        End If
        Me.tablerpt_usr = CType(MyBase.Tables("rpt_usr"),rpt_usrDataTable)
        If (initTable = true) Then
            If (Not (Me.tablerpt_usr) Is Nothing) Then
                Me.tablerpt_usr.InitVars
            End If
        End If
        Me.tablerpt_zone = CType(MyBase.Tables("rpt_zone"),rpt_zoneDataTable)
        If (initTable = true) Then
            If (Not (Me.tablerpt_zone) Is Nothing) Then
                Me.tablerpt_zone.InitVars
            End If
        End If
        Me.tablerpt_estadistica = CType(MyBase.Tables("rpt_estadistica"),rpt_estadisticaDataTable)
        If (initTable = true) Then
            If (Not (Me.tablerpt_estadistica) Is Nothing) Then
                Me.tablerpt_estadistica.InitVars
            End If
        End If
        Me.tablemantenimientos = CType(MyBase.Tables("mantenimientos"),mantenimientosDataTable)
        If (initTable = true) Then
            If (Not (Me.tablemantenimientos) Is Nothing) Then
                Me.tablemantenimientos.InitVars
            End If
        End If
        Me.tablezonas_mant = CType(MyBase.Tables("zonas_mant"),zonas_mantDataTable)
        If (initTable = true) Then
            If (Not (Me.tablezonas_mant) Is Nothing) Then
                Me.tablezonas_mant.InitVars
            End If
        End If
        Me.tablelog_opr_mant = CType(MyBase.Tables("log_opr_mant"),log_opr_mantDataTable)
        If (initTable = true) Then
            If (Not (Me.tablelog_opr_mant) Is Nothing) Then
                Me.tablelog_opr_mant.InitVars
            End If
        End If
        Me.tablerpt_ctr_vig = CType(MyBase.Tables("rpt_ctr_vig"),rpt_ctr_vigDataTable)
        If (initTable = true) Then
            If (Not (Me.tablerpt_ctr_vig) Is Nothing) Then
                Me.tablerpt_ctr_vig.InitVars
            End If
        End If
        Me.tablerpt_vig_repo = CType(MyBase.Tables("rpt_vig_repo"),rpt_vig_repoDataTable)
        If (initTable = true) Then
            If (Not (Me.tablerpt_vig_repo) Is Nothing) Then
                Me.tablerpt_vig_repo.InitVars
            End If
        End If
        Me.tablerpt_equip = CType(MyBase.Tables("rpt_equip"),rpt_equipDataTable)
        If (initTable = true) Then
            If (Not (Me.tablerpt_equip) Is Nothing) Then
                Me.tablerpt_equip.InitVars
            End If
        End If
        Me.tablenovedades = CType(MyBase.Tables("novedades"),novedadesDataTable)
        If (initTable = true) Then
            If (Not (Me.tablenovedades) Is Nothing) Then
                Me.tablenovedades.InitVars
            End If
        End If
        Me.tablereport_mant_hst = CType(MyBase.Tables("report_mant_hst"),report_mant_hstDataTable)
        If (initTable = true) Then
            If (Not (Me.tablereport_mant_hst) Is Nothing) Then
                Me.tablereport_mant_hst.InitVars
            End If
        End If
        Me.tablelogo_tellatra = CType(MyBase.Tables("logo_tellatra"),logo_tellatraDataTable)
        If (initTable = true) Then
            If (Not (Me.tablelogo_tellatra) Is Nothing) Then
                Me.tablelogo_tellatra.InitVars
            End If
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Sub InitClass()
        Me.DataSetName = "reportviewer"
        Me.Prefix = ""
        Me.Namespace = "http://tempuri.org/reportviewer.xsd"
        Me.EnforceConstraints = true
        Me.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
        Me.tablerpt_averia = New rpt_averiaDataTable()
        MyBase.Tables.Add(Me.tablerpt_averia)
        Me.tablerpt_bitacora = New rpt_bitacoraDataTable()
        MyBase.Tables.Add(Me.tablerpt_bitacora)
        Me.tablerpt_cliente = New rpt_clienteDataTable()
        MyBase.Tables.Add(Me.tablerpt_cliente)
        Me.tablerpt_etiq_cliente = New rpt_etiq_clienteDataTable()
        MyBase.Tables.Add(Me.tablerpt_etiq_cliente)
        Me.tablerpt_historia = New rpt_historiaDataTable()
        MyBase.Tables.Add(Me.tablerpt_historia)
        Me.tablerpt_horario = New rpt_horarioDataTable()
        MyBase.Tables.Add(Me.tablerpt_horario)
        Me.tablerpt_list_cliente = New rpt_list_clienteDataTable()
        MyBase.Tables.Add(Me.tablerpt_list_cliente)
        Me.tablerpt_list_correo = New rpt_list_correoDataTable()
        MyBase.Tables.Add(Me.tablerpt_list_correo)
        Me.tablerpt_list_mensajes = New rpt_list_mensajesDataTable()
        MyBase.Tables.Add(Me.tablerpt_list_mensajes)
        Me.tablerpt_list_telegram = New rpt_list_telegramDataTable()
        MyBase.Tables.Add(Me.tablerpt_list_telegram)
        Me.tablerpt_operador = New rpt_operadorDataTable()
        MyBase.Tables.Add(Me.tablerpt_operador)
        Me.tablerpt_panel = New rpt_panelDataTable()
        MyBase.Tables.Add(Me.tablerpt_panel)
        Me.tablerpt_part = New rpt_partDataTable()
        MyBase.Tables.Add(Me.tablerpt_part)
        Me.tablerpt_usr = New rpt_usrDataTable()
        MyBase.Tables.Add(Me.tablerpt_usr)
        Me.tablerpt_zone = New rpt_zoneDataTable()
        MyBase.Tables.Add(Me.tablerpt_zone)
        Me.tablerpt_estadistica = New rpt_estadisticaDataTable()
        MyBase.Tables.Add(Me.tablerpt_estadistica)
        Me.tablemantenimientos = New mantenimientosDataTable()
        MyBase.Tables.Add(Me.tablemantenimientos)
        Me.tablezonas_mant = New zonas_mantDataTable()
        MyBase.Tables.Add(Me.tablezonas_mant)
        Me.tablelog_opr_mant = New log_opr_mantDataTable()
        MyBase.Tables.Add(Me.tablelog_opr_mant)
        Me.tablerpt_ctr_vig = New rpt_ctr_vigDataTable()
        MyBase.Tables.Add(Me.tablerpt_ctr_vig)
        Me.tablerpt_vig_repo = New rpt_vig_repoDataTable()
        MyBase.Tables.Add(Me.tablerpt_vig_repo)
        Me.tablerpt_equip = New rpt_equipDataTable()
        MyBase.Tables.Add(Me.tablerpt_equip)
        Me.tablenovedades = New novedadesDataTable()
        MyBase.Tables.Add(Me.tablenovedades)
        Me.tablereport_mant_hst = New report_mant_hstDataTable()
        MyBase.Tables.Add(Me.tablereport_mant_hst)
        Me.tablelogo_tellatra = New logo_tellatraDataTable()
        MyBase.Tables.Add(Me.tablelogo_tellatra)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializerpt_averia() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializerpt_bitacora() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializerpt_cliente() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializerpt_etiq_cliente() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializerpt_historia() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializerpt_horario() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializerpt_list_cliente() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializerpt_list_correo() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializerpt_list_mensajes() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializerpt_list_telegram() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializerpt_operador() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializerpt_panel() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializerpt_part() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializerpt_usr() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializerpt_zone() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializerpt_estadistica() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializemantenimientos() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializezonas_mant() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializelog_opr_mant() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializerpt_ctr_vig() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializerpt_vig_repo() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializerpt_equip() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializenovedades() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializereport_mant_hst() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializelogo_tellatra() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Sub SchemaChanged(ByVal sender As Object, ByVal e As Global.System.ComponentModel.CollectionChangeEventArgs)
        If (e.Action = Global.System.ComponentModel.CollectionChangeAction.Remove) Then
            Me.InitVars
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Public Shared Function GetTypedDataSetSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
        Dim ds As reportviewer = New reportviewer()
        Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
        Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
        Dim any As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
        any.Namespace = ds.Namespace
        sequence.Items.Add(any)
        type.Particle = sequence
        Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
        If xs.Contains(dsSchema.TargetNamespace) Then
            Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
            Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
            Try 
                Dim schema As Global.System.Xml.Schema.XmlSchema = Nothing
                dsSchema.Write(s1)
                Dim schemas As Global.System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                Do While schemas.MoveNext
                    schema = CType(schemas.Current,Global.System.Xml.Schema.XmlSchema)
                    s2.SetLength(0)
                    schema.Write(s2)
                    If (s1.Length = s2.Length) Then
                        s1.Position = 0
                        s2.Position = 0
                        
                        Do While ((s1.Position <> s1.Length)  _
                                    AndAlso (s1.ReadByte = s2.ReadByte))
                            
                            
                        Loop
                        If (s1.Position = s1.Length) Then
                            Return type
                        End If
                    End If
                    
                Loop
            Finally
                If (Not (s1) Is Nothing) Then
                    s1.Close
                End If
                If (Not (s2) Is Nothing) Then
                    s2.Close
                End If
            End Try
        End If
        xs.Add(dsSchema)
        Return type
    End Function
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable(),  _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Partial Public Class rpt_averiaDataTable
        Inherits Global.System.Data.TypedTableBase(Of rpt_averiaRow)
        
        Private columncuenta_mst As Global.System.Data.DataColumn
        
        Private columnfecha As Global.System.Data.DataColumn
        
        Private columnhora As Global.System.Data.DataColumn
        
        Private columncliente As Global.System.Data.DataColumn
        
        Private columnfecha_r As Global.System.Data.DataColumn
        
        Private columnhora_r As Global.System.Data.DataColumn
        
        Private columnidtecnico As Global.System.Data.DataColumn
        
        Private columndetalle As Global.System.Data.DataColumn
        
        Private columncomentario As Global.System.Data.DataColumn
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "rpt_averia"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property cuenta_mstColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columncuenta_mst
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property fechaColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnfecha
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property horaColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnhora
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property clienteColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columncliente
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property fecha_rColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnfecha_r
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property hora_rColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnhora_r
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property idtecnicoColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnidtecnico
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property detalleColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columndetalle
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property comentarioColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columncomentario
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As rpt_averiaRow
            Get
                Return CType(Me.Rows(index),rpt_averiaRow)
            End Get
        End Property
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event rpt_averiaRowChanging As rpt_averiaRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event rpt_averiaRowChanged As rpt_averiaRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event rpt_averiaRowDeleting As rpt_averiaRowChangeEventHandler
        
    End Class
    
End Class

Option Strict Off
Option Explicit On

Partial Public Class reportviewer
    Inherits Global.System.Data.DataSet
    
    <Global.System.Serializable(),  _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Partial Public Class mantenimientosDataTable
        Inherits Global.System.Data.TypedTableBase(Of mantenimientosRow)
        
        Private columnnombre As Global.System.Data.DataColumn
        
        Private columncuenta As Global.System.Data.DataColumn
        
        Private columntecnico As Global.System.Data.DataColumn
        
        Private columnfecha_ini As Global.System.Data.DataColumn
        
        Private columnfecha_fin As Global.System.Data.DataColumn
        
        Private columnevt_linea_r As Global.System.Data.DataColumn
        
        Private columnevt_linea_v As Global.System.Data.DataColumn
        
        Private columnevt_red_r As Global.System.Data.DataColumn
        
        Private columnevt_red_v As Global.System.Data.DataColumn
        
        Private columnfalla_bat_r As Global.System.Data.DataColumn
        
        Private columnfalla_bat_v As Global.System.Data.DataColumn
        
        Private columnfalla_ac_v As Global.System.Data.DataColumn
        
        Private columnfalla_ac_r As Global.System.Data.DataColumn
        
        Private columndls_linea_r As Global.System.Data.DataColumn
        
        Private columndls_linea_v As Global.System.Data.DataColumn
        
        Private columndls_red_r As Global.System.Data.DataColumn
        
        Private columndls_red_v As Global.System.Data.DataColumn
        
        Private columndialer_r As Global.System.Data.DataColumn
        
        Private columndialer_v As Global.System.Data.DataColumn
        
        Private columnfalla_sirena_r As Global.System.Data.DataColumn
        
        Private columnfalla_sirena_v As Global.System.Data.DataColumn
        
        Private columnobservaciones As Global.System.Data.DataColumn
        
        Private columnculminado As Global.System.Data.DataColumn
        
        Private columnid_cli As Global.System.Data.DataColumn
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "mantenimientos"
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
        Public ReadOnly Property nombreColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnnombre
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property cuentaColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columncuenta
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property tecnicoColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columntecnico
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property fecha_iniColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnfecha_ini
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property fecha_finColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnfecha_fin
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property evt_linea_rColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnevt_linea_r
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property evt_linea_vColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnevt_linea_v
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property evt_red_rColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnevt_red_r
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property evt_red_vColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnevt_red_v
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property falla_bat_rColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnfalla_bat_r
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property falla_bat_vColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnfalla_bat_v
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property falla_ac_vColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnfalla_ac_v
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property falla_ac_rColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnfalla_ac_r
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property dls_linea_rColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columndls_linea_r
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property dls_linea_vColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columndls_linea_v
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property dls_red_rColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columndls_red_r
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property dls_red_vColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columndls_red_v
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property dialer_rColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columndialer_r
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property dialer_vColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columndialer_v
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property falla_sirena_rColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnfalla_sirena_r
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property falla_sirena_vColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnfalla_sirena_v
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property observacionesColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnobservaciones
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property culminadoColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnculminado
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property id_cliColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnid_cli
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
        Public Default ReadOnly Property Item(ByVal index As Integer) As mantenimientosRow
            Get
                Return CType(Me.Rows(index),mantenimientosRow)
            End Get
        End Property
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event mantenimientosRowChanging As mantenimientosRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event mantenimientosRowChanged As mantenimientosRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event mantenimientosRowDeleting As mantenimientosRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event mantenimientosRowDeleted As mantenimientosRowChangeEventHandler
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overloads Sub AddmantenimientosRow(ByVal row As mantenimientosRow)
            Me.Rows.Add(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overloads Function AddmantenimientosRow( _
                    ByVal nombre As String,  _
                    ByVal cuenta As String,  _
                    ByVal tecnico As String,  _
                    ByVal fecha_ini As Date,  _
                    ByVal fecha_fin As Date,  _
                    ByVal evt_linea_r As String,  _
                    ByVal evt_linea_v As String,  _
                    ByVal evt_red_r As String,  _
                    ByVal evt_red_v As String,  _
                    ByVal falla_bat_r As String,  _
                    ByVal falla_bat_v As String,  _
                    ByVal falla_ac_v As String,  _
                    ByVal falla_ac_r As String,  _
                    ByVal dls_linea_r As String,  _
                    ByVal dls_linea_v As String,  _
                    ByVal dls_red_r As String,  _
                    ByVal dls_red_v As String,  _
                    ByVal dialer_r As String,  _
                    ByVal dialer_v As String,  _
                    ByVal falla_sirena_r As String,  _
                    ByVal falla_sirena_v As String,  _
                    ByVal observaciones As String,  _
                    ByVal culminado As String,  _
                    ByVal id_cli As String) As mantenimientosRow
            Dim rowmantenimientosRow As mantenimientosRow = CType(Me.NewRow,mantenimientosRow)
            Dim columnValuesArray() As Object = New Object() {nombre, cuenta, tecnico, fecha_ini, fecha_fin, evt_linea_r, evt_linea_v, evt_red_r, evt_red_v, falla_bat_r, falla_bat_v, falla_ac_v, falla_ac_r, dls_linea_r, dls_linea_v, dls_red_r, dls_red_v, dialer_r, dialer_v, falla_sirena_r, falla_sirena_v, observaciones, culminado, id_cli}
            rowmantenimientosRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowmantenimientosRow)
            Return rowmantenimientosRow
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As mantenimientosDataTable = CType(MyBase.Clone,mantenimientosDataTable)
            cln.InitVars
            Return cln
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New mantenimientosDataTable()
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Friend Sub InitVars()
            Me.columnnombre = MyBase.Columns("nombre")
            Me.columncuenta = MyBase.Columns("cuenta")
            Me.columntecnico = MyBase.Columns("tecnico")
            Me.columnfecha_ini = MyBase.Columns("fecha_ini")
            Me.columnfecha_fin = MyBase.Columns("fecha_fin")
            Me.columnevt_linea_r = MyBase.Columns("evt_linea_r")
            Me.columnevt_linea_v = MyBase.Columns("evt_linea_v")
            Me.columnevt_red_r = MyBase.Columns("evt_red_r")
            Me.columnevt_red_v = MyBase.Columns("evt_red_v")
            Me.columnfalla_bat_r = MyBase.Columns("falla_bat_r")
            Me.columnfalla_bat_v = MyBase.Columns("falla_bat_v")
            Me.columnfalla_ac_v = MyBase.Columns("falla_ac_v")
            Me.columnfalla_ac_r = MyBase.Columns("falla_ac_r")
            Me.columndls_linea_r = MyBase.Columns("dls_linea_r")
            Me.columndls_linea_v = MyBase.Columns("dls_linea_v")
            Me.columndls_red_r = MyBase.Columns("dls_red_r")
            Me.columndls_red_v = MyBase.Columns("dls_red_v")
            Me.columndialer_r = MyBase.Columns("dialer_r")
            Me.columndialer_v = MyBase.Columns("dialer_v")
            Me.columnfalla_sirena_r = MyBase.Columns("falla_sirena_r")
            Me.columnfalla_sirena_v = MyBase.Columns("falla_sirena_v")
            Me.columnobservaciones = MyBase.Columns("observaciones")
            Me.columnculminado = MyBase.Columns("culminado")
            Me.columnid_cli = MyBase.Columns("id_cli")
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Private Sub InitClass()
            Me.columnnombre = New Global.System.Data.DataColumn("nombre", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnnombre)
            Me.columncuenta = New Global.System.Data.DataColumn("cuenta", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columncuenta)
            Me.columntecnico = New Global.System.Data.DataColumn("tecnico", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columntecnico)
            Me.columnfecha_ini = New Global.System.Data.DataColumn("fecha_ini", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnfecha_ini)
            Me.columnfecha_fin = New Global.System.Data.DataColumn("fecha_fin", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnfecha_fin)
            Me.columnevt_linea_r = New Global.System.Data.DataColumn("evt_linea_r", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnevt_linea_r)
            Me.columnevt_linea_v = New Global.System.Data.DataColumn("evt_linea_v", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnevt_linea_v)
            Me.columnevt_red_r = New Global.System.Data.DataColumn("evt_red_r", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnevt_red_r)
            Me.columnevt_red_v = New Global.System.Data.DataColumn("evt_red_v", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnevt_red_v)
            Me.columnfalla_bat_r = New Global.System.Data.DataColumn("falla_bat_r", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnfalla_bat_r)
            Me.columnfalla_bat_v = New Global.System.Data.DataColumn("falla_bat_v", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnfalla_bat_v)
            Me.columnfalla_ac_v = New Global.System.Data.DataColumn("falla_ac_v", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnfalla_ac_v)
            Me.columnfalla_ac_r = New Global.System.Data.DataColumn("falla_ac_r", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnfalla_ac_r)
            Me.columndls_linea_r = New Global.System.Data.DataColumn("dls_linea_r", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columndls_linea_r)
            Me.columndls_linea_v = New Global.System.Data.DataColumn("dls_linea_v", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columndls_linea_v)
            Me.columndls_red_r = New Global.System.Data.DataColumn("dls_red_r", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columndls_red_r)
            Me.columndls_red_v = New Global.System.Data.DataColumn("dls_red_v", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columndls_red_v)
            Me.columndialer_r = New Global.System.Data.DataColumn("dialer_r", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columndialer_r)
            Me.columndialer_v = New Global.System.Data.DataColumn("dialer_v", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columndialer_v)
            Me.columnfalla_sirena_r = New Global.System.Data.DataColumn("falla_sirena_r", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnfalla_sirena_r)
            Me.columnfalla_sirena_v = New Global.System.Data.DataColumn("falla_sirena_v", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnfalla_sirena_v)
            Me.columnobservaciones = New Global.System.Data.DataColumn("observaciones", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnobservaciones)
            Me.columnculminado = New Global.System.Data.DataColumn("culminado", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnculminado)
            Me.columnid_cli = New Global.System.Data.DataColumn("id_cli", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnid_cli)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function NewmantenimientosRow() As mantenimientosRow
            Return CType(Me.NewRow,mantenimientosRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New mantenimientosRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(mantenimientosRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.mantenimientosRowChangedEvent) Is Nothing) Then
                RaiseEvent mantenimientosRowChanged(Me, New mantenimientosRowChangeEvent(CType(e.Row,mantenimientosRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.mantenimientosRowChangingEvent) Is Nothing) Then
                RaiseEvent mantenimientosRowChanging(Me, New mantenimientosRowChangeEvent(CType(e.Row,mantenimientosRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.mantenimientosRowDeletedEvent) Is Nothing) Then
                RaiseEvent mantenimientosRowDeleted(Me, New mantenimientosRowChangeEvent(CType(e.Row,mantenimientosRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.mantenimientosRowDeletingEvent) Is Nothing) Then
                RaiseEvent mantenimientosRowDeleting(Me, New mantenimientosRowChangeEvent(CType(e.Row,mantenimientosRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub RemovemantenimientosRow(ByVal row As mantenimientosRow)
            Me.Rows.Remove(row)
        End Sub
        
    End Class
    
End Class

Option Strict Off
Option Explicit On

' The parts of the typed DataSet reportviewer that its generated files (reportviewer*.Designer.vb) lack: the
' row-change event types, and the DataTable and DataRow members and classes no other part holds. Same shape
' as the generated parts, without their designer attributes.
Partial Public Class reportviewer

    Public Delegate Sub rpt_averiaRowChangeEventHandler(ByVal sender As Object, ByVal e As rpt_averiaRowChangeEvent)

    Public Class rpt_averiaRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As rpt_averiaRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As rpt_averiaRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Public Delegate Sub rpt_bitacoraRowChangeEventHandler(ByVal sender As Object, ByVal e As rpt_bitacoraRowChangeEvent)

    Public Class rpt_bitacoraRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As rpt_bitacoraRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As rpt_bitacoraRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Public Delegate Sub rpt_clienteRowChangeEventHandler(ByVal sender As Object, ByVal e As rpt_clienteRowChangeEvent)

    Public Class rpt_clienteRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As rpt_clienteRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As rpt_clienteRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Public Delegate Sub rpt_etiq_clienteRowChangeEventHandler(ByVal sender As Object, ByVal e As rpt_etiq_clienteRowChangeEvent)

    Public Class rpt_etiq_clienteRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As rpt_etiq_clienteRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As rpt_etiq_clienteRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Public Delegate Sub rpt_historiaRowChangeEventHandler(ByVal sender As Object, ByVal e As rpt_historiaRowChangeEvent)

    Public Class rpt_historiaRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As rpt_historiaRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As rpt_historiaRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Partial Public Class rpt_horarioDataTable
        Inherits Global.System.Data.TypedTableBase(Of rpt_horarioRow)
        Public Sub New()
            MyBase.New
            Me.TableName = "rpt_horario"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        Public ReadOnly Property cuenta_mstColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columncuenta_mst
            End Get
        End Property
        Public ReadOnly Property num_partColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnnum_part
            End Get
        End Property
        Public ReadOnly Property lunes_ap1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnlunes_ap1
            End Get
        End Property
        Public ReadOnly Property martes_ap1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnmartes_ap1
            End Get
        End Property
        Public ReadOnly Property miercoles_ap1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnmiercoles_ap1
            End Get
        End Property
        Public ReadOnly Property jueves_ap1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnjueves_ap1
            End Get
        End Property
        Public ReadOnly Property viernes_ap1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnviernes_ap1
            End Get
        End Property
        Public ReadOnly Property sabado_ap1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnsabado_ap1
            End Get
        End Property
        Public ReadOnly Property domingo_ap1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columndomingo_ap1
            End Get
        End Property
        Public ReadOnly Property activo2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnactivo2
            End Get
        End Property
        Public ReadOnly Property activo1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnactivo1
            End Get
        End Property
        Public ReadOnly Property lunes_ap2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnlunes_ap2
            End Get
        End Property
        Public ReadOnly Property martes_ap2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnmartes_ap2
            End Get
        End Property
        Public ReadOnly Property miercoles_ap2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnmiercoles_ap2
            End Get
        End Property
        Public ReadOnly Property jueves_ap2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnjueves_ap2
            End Get
        End Property
        Public ReadOnly Property viernes_ap2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnviernes_ap2
            End Get
        End Property
        Public ReadOnly Property sabado_ap2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnsabado_ap2
            End Get
        End Property
        Public ReadOnly Property domingo_ap2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columndomingo_ap2
            End Get
        End Property
        Public ReadOnly Property lunes_ci1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnlunes_ci1
            End Get
        End Property
        Public ReadOnly Property martes_ci1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnmartes_ci1
            End Get
        End Property
        Public ReadOnly Property miercoles_ci1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnmiercoles_ci1
            End Get
        End Property
        Public ReadOnly Property jueves_ci1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnjueves_ci1
            End Get
        End Property
        Public ReadOnly Property viernes_ci1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnviernes_ci1
            End Get
        End Property
        Public ReadOnly Property sabado_ci1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnsabado_ci1
            End Get
        End Property
        Public ReadOnly Property domingo_ci1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columndomingo_ci1
            End Get
        End Property
        Public ReadOnly Property lunes_ci2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnlunes_ci2
            End Get
        End Property
        Public ReadOnly Property martes_ci2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnmartes_ci2
            End Get
        End Property
        Public ReadOnly Property miercoles_ci2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnmiercoles_ci2
            End Get
        End Property
        Public ReadOnly Property jueves_ci2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnjueves_ci2
            End Get
        End Property
        Public ReadOnly Property viernes_ci2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnviernes_ci2
            End Get
        End Property
        Public ReadOnly Property sabado_ci2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnsabado_ci2
            End Get
        End Property
        Public ReadOnly Property domingo_ci2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columndomingo_ci2
            End Get
        End Property
        Public Event rpt_horarioRowChanging As rpt_horarioRowChangeEventHandler
        Public Event rpt_horarioRowChanged As rpt_horarioRowChangeEventHandler
        Public Event rpt_horarioRowDeleting As rpt_horarioRowChangeEventHandler
        Public Event rpt_horarioRowDeleted As rpt_horarioRowChangeEventHandler
        Friend Sub InitVars()
            Me.columncuenta_mst = MyBase.Columns("cuenta_mst")
            Me.columnnum_part = MyBase.Columns("num_part")
            Me.columnlunes_ap1 = MyBase.Columns("lunes_ap1")
            Me.columnmartes_ap1 = MyBase.Columns("martes_ap1")
            Me.columnmiercoles_ap1 = MyBase.Columns("miercoles_ap1")
            Me.columnjueves_ap1 = MyBase.Columns("jueves_ap1")
            Me.columnviernes_ap1 = MyBase.Columns("viernes_ap1")
            Me.columnsabado_ap1 = MyBase.Columns("sabado_ap1")
            Me.columndomingo_ap1 = MyBase.Columns("domingo_ap1")
            Me.columnactivo2 = MyBase.Columns("activo2")
            Me.columnactivo1 = MyBase.Columns("activo1")
            Me.columnlunes_ap2 = MyBase.Columns("lunes_ap2")
            Me.columnmartes_ap2 = MyBase.Columns("martes_ap2")
            Me.columnmiercoles_ap2 = MyBase.Columns("miercoles_ap2")
            Me.columnjueves_ap2 = MyBase.Columns("jueves_ap2")
            Me.columnviernes_ap2 = MyBase.Columns("viernes_ap2")
            Me.columnsabado_ap2 = MyBase.Columns("sabado_ap2")
            Me.columndomingo_ap2 = MyBase.Columns("domingo_ap2")
            Me.columnlunes_ci1 = MyBase.Columns("lunes_ci1")
            Me.columnmartes_ci1 = MyBase.Columns("martes_ci1")
            Me.columnmiercoles_ci1 = MyBase.Columns("miercoles_ci1")
            Me.columnjueves_ci1 = MyBase.Columns("jueves_ci1")
            Me.columnviernes_ci1 = MyBase.Columns("viernes_ci1")
            Me.columnsabado_ci1 = MyBase.Columns("sabado_ci1")
            Me.columndomingo_ci1 = MyBase.Columns("domingo_ci1")
            Me.columnlunes_ci2 = MyBase.Columns("lunes_ci2")
            Me.columnmartes_ci2 = MyBase.Columns("martes_ci2")
            Me.columnmiercoles_ci2 = MyBase.Columns("miercoles_ci2")
            Me.columnjueves_ci2 = MyBase.Columns("jueves_ci2")
            Me.columnviernes_ci2 = MyBase.Columns("viernes_ci2")
            Me.columnsabado_ci2 = MyBase.Columns("sabado_ci2")
            Me.columndomingo_ci2 = MyBase.Columns("domingo_ci2")
        End Sub
    End Class

    Public Delegate Sub rpt_horarioRowChangeEventHandler(ByVal sender As Object, ByVal e As rpt_horarioRowChangeEvent)

    Public Class rpt_horarioRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As rpt_horarioRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As rpt_horarioRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Partial Public Class rpt_list_clienteRow
        Inherits Global.System.Data.DataRow
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tablerpt_list_cliente = CType(Me.Table,rpt_list_clienteDataTable)
        End Sub
    End Class

    Public Delegate Sub rpt_list_clienteRowChangeEventHandler(ByVal sender As Object, ByVal e As rpt_list_clienteRowChangeEvent)

    Public Class rpt_list_clienteRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As rpt_list_clienteRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As rpt_list_clienteRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Partial Public Class rpt_list_correoDataTable
        Inherits Global.System.Data.TypedTableBase(Of rpt_list_correoRow)
        Private columncuenta_mst As Global.System.Data.DataColumn
        Private columnnom_cuenta As Global.System.Data.DataColumn
        Private columncorreo As Global.System.Data.DataColumn
        Private columnreferencia As Global.System.Data.DataColumn
        Public Sub New()
            MyBase.New
            Me.TableName = "rpt_list_correo"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        Public ReadOnly Property cuenta_mstColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columncuenta_mst
            End Get
        End Property
        Public ReadOnly Property nom_cuentaColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnnom_cuenta
            End Get
        End Property
        Public ReadOnly Property correoColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columncorreo
            End Get
        End Property
        Public ReadOnly Property referenciaColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnreferencia
            End Get
        End Property
        Public Event rpt_list_correoRowChanging As rpt_list_correoRowChangeEventHandler
        Public Event rpt_list_correoRowChanged As rpt_list_correoRowChangeEventHandler
        Public Event rpt_list_correoRowDeleting As rpt_list_correoRowChangeEventHandler
        Public Event rpt_list_correoRowDeleted As rpt_list_correoRowChangeEventHandler
        Friend Sub InitVars()
            Me.columncuenta_mst = MyBase.Columns("cuenta_mst")
            Me.columnnom_cuenta = MyBase.Columns("nom_cuenta")
            Me.columncorreo = MyBase.Columns("correo")
            Me.columnreferencia = MyBase.Columns("referencia")
        End Sub
        Private Sub InitClass()
            Me.columncuenta_mst = New Global.System.Data.DataColumn("cuenta_mst", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columncuenta_mst)
            Me.columnnom_cuenta = New Global.System.Data.DataColumn("nom_cuenta", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnnom_cuenta)
            Me.columncorreo = New Global.System.Data.DataColumn("correo", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columncorreo)
            Me.columnreferencia = New Global.System.Data.DataColumn("referencia", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnreferencia)
        End Sub
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New rpt_list_correoRow(builder)
        End Function
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(rpt_list_correoRow)
        End Function
    End Class

    Public Delegate Sub rpt_list_correoRowChangeEventHandler(ByVal sender As Object, ByVal e As rpt_list_correoRowChangeEvent)

    Public Class rpt_list_correoRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As rpt_list_correoRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As rpt_list_correoRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Partial Public Class rpt_list_mensajesDataTable
        Inherits Global.System.Data.TypedTableBase(Of rpt_list_mensajesRow)
        Public Sub New()
            MyBase.New
            Me.TableName = "rpt_list_mensajes"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        Public ReadOnly Property cuenta_mstColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columncuenta_mst
            End Get
        End Property
        Public ReadOnly Property nom_cuentaColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnnom_cuenta
            End Get
        End Property
        Public ReadOnly Property num_smsColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnnum_sms
            End Get
        End Property
        Public ReadOnly Property referenciaColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnreferencia
            End Get
        End Property
    End Class

    Public Delegate Sub rpt_list_mensajesRowChangeEventHandler(ByVal sender As Object, ByVal e As rpt_list_mensajesRowChangeEvent)

    Public Class rpt_list_mensajesRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As rpt_list_mensajesRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As rpt_list_mensajesRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Partial Public Class rpt_list_telegramDataTable
        Inherits Global.System.Data.TypedTableBase(Of rpt_list_telegramRow)
        Private Sub InitClass()
            Me.columncuenta_mst = New Global.System.Data.DataColumn("cuenta_mst", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columncuenta_mst)
            Me.columnnom_cuenta = New Global.System.Data.DataColumn("nom_cuenta", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnnom_cuenta)
            Me.columnnum_telegram = New Global.System.Data.DataColumn("num_telegram", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnnum_telegram)
            Me.columnreferencia = New Global.System.Data.DataColumn("referencia", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnreferencia)
        End Sub
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New rpt_list_telegramRow(builder)
        End Function
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(rpt_list_telegramRow)
        End Function
    End Class

    Public Delegate Sub rpt_list_telegramRowChangeEventHandler(ByVal sender As Object, ByVal e As rpt_list_telegramRowChangeEvent)

    Public Class rpt_list_telegramRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As rpt_list_telegramRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As rpt_list_telegramRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Partial Public Class rpt_operadorDataTable
        Inherits Global.System.Data.TypedTableBase(Of rpt_operadorRow)
        Private columnfecha As Global.System.Data.DataColumn
        Private columnhora As Global.System.Data.DataColumn
        Private columncuenta_mst As Global.System.Data.DataColumn
        Private columnnum_part As Global.System.Data.DataColumn
        Private columnopr As Global.System.Data.DataColumn
        Private columntipo As Global.System.Data.DataColumn
        Private columndescripcion As Global.System.Data.DataColumn
        Private columncomentario As Global.System.Data.DataColumn
        Public Sub New()
            MyBase.New
            Me.TableName = "rpt_operador"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        Public ReadOnly Property fechaColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnfecha
            End Get
        End Property
        Public ReadOnly Property horaColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnhora
            End Get
        End Property
        Public ReadOnly Property cuenta_mstColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columncuenta_mst
            End Get
        End Property
        Public ReadOnly Property num_partColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnnum_part
            End Get
        End Property
        Public ReadOnly Property oprColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnopr
            End Get
        End Property
        Public ReadOnly Property tipoColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columntipo
            End Get
        End Property
        Public ReadOnly Property descripcionColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columndescripcion
            End Get
        End Property
        Public ReadOnly Property comentarioColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columncomentario
            End Get
        End Property
        Public Event rpt_operadorRowChanging As rpt_operadorRowChangeEventHandler
        Public Event rpt_operadorRowChanged As rpt_operadorRowChangeEventHandler
        Public Event rpt_operadorRowDeleting As rpt_operadorRowChangeEventHandler
        Public Event rpt_operadorRowDeleted As rpt_operadorRowChangeEventHandler
        Friend Sub InitVars()
            Me.columnfecha = MyBase.Columns("fecha")
            Me.columnhora = MyBase.Columns("hora")
            Me.columncuenta_mst = MyBase.Columns("cuenta_mst")
            Me.columnnum_part = MyBase.Columns("num_part")
            Me.columnopr = MyBase.Columns("opr")
            Me.columntipo = MyBase.Columns("tipo")
            Me.columndescripcion = MyBase.Columns("descripcion")
            Me.columncomentario = MyBase.Columns("comentario")
        End Sub
        Private Sub InitClass()
            Me.columnfecha = New Global.System.Data.DataColumn("fecha", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnfecha)
            Me.columnhora = New Global.System.Data.DataColumn("hora", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnhora)
            Me.columncuenta_mst = New Global.System.Data.DataColumn("cuenta_mst", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columncuenta_mst)
            Me.columnnum_part = New Global.System.Data.DataColumn("num_part", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnnum_part)
            Me.columnopr = New Global.System.Data.DataColumn("opr", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnopr)
            Me.columntipo = New Global.System.Data.DataColumn("tipo", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columntipo)
            Me.columndescripcion = New Global.System.Data.DataColumn("descripcion", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columndescripcion)
            Me.columncomentario = New Global.System.Data.DataColumn("comentario", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columncomentario)
        End Sub
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New rpt_operadorRow(builder)
        End Function
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(rpt_operadorRow)
        End Function
    End Class

    Public Delegate Sub rpt_operadorRowChangeEventHandler(ByVal sender As Object, ByVal e As rpt_operadorRowChangeEvent)

    Public Class rpt_operadorRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As rpt_operadorRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As rpt_operadorRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Public Delegate Sub rpt_panelRowChangeEventHandler(ByVal sender As Object, ByVal e As rpt_panelRowChangeEvent)

    Public Class rpt_panelRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As rpt_panelRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As rpt_panelRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Partial Public Class rpt_partDataTable
        Inherits Global.System.Data.TypedTableBase(Of rpt_partRow)
        Private columncuenta_mst As Global.System.Data.DataColumn
        Private columnnum_part As Global.System.Data.DataColumn
        Private columnparticion As Global.System.Data.DataColumn
        Private columntelefono1 As Global.System.Data.DataColumn
        Private columntelefono2 As Global.System.Data.DataColumn
        Private columntelefono3 As Global.System.Data.DataColumn
        Public Sub New()
            MyBase.New
            Me.TableName = "rpt_part"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        Public ReadOnly Property cuenta_mstColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columncuenta_mst
            End Get
        End Property
        Public ReadOnly Property num_partColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnnum_part
            End Get
        End Property
        Public ReadOnly Property particionColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnparticion
            End Get
        End Property
        Public ReadOnly Property telefono1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columntelefono1
            End Get
        End Property
        Public ReadOnly Property telefono2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columntelefono2
            End Get
        End Property
        Public ReadOnly Property telefono3Column() As Global.System.Data.DataColumn
            Get
                Return Me.columntelefono3
            End Get
        End Property
        Public Event rpt_partRowChanging As rpt_partRowChangeEventHandler
        Public Event rpt_partRowChanged As rpt_partRowChangeEventHandler
        Public Event rpt_partRowDeleting As rpt_partRowChangeEventHandler
        Public Event rpt_partRowDeleted As rpt_partRowChangeEventHandler
        Friend Sub InitVars()
            Me.columncuenta_mst = MyBase.Columns("cuenta_mst")
            Me.columnnum_part = MyBase.Columns("num_part")
            Me.columnparticion = MyBase.Columns("particion")
            Me.columntelefono1 = MyBase.Columns("telefono1")
            Me.columntelefono2 = MyBase.Columns("telefono2")
            Me.columntelefono3 = MyBase.Columns("telefono3")
        End Sub
        Private Sub InitClass()
            Me.columncuenta_mst = New Global.System.Data.DataColumn("cuenta_mst", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columncuenta_mst)
            Me.columnnum_part = New Global.System.Data.DataColumn("num_part", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnnum_part)
            Me.columnparticion = New Global.System.Data.DataColumn("particion", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnparticion)
            Me.columntelefono1 = New Global.System.Data.DataColumn("telefono1", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columntelefono1)
            Me.columntelefono2 = New Global.System.Data.DataColumn("telefono2", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columntelefono2)
            Me.columntelefono3 = New Global.System.Data.DataColumn("telefono3", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columntelefono3)
        End Sub
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New rpt_partRow(builder)
        End Function
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(rpt_partRow)
        End Function
    End Class

    Public Delegate Sub rpt_partRowChangeEventHandler(ByVal sender As Object, ByVal e As rpt_partRowChangeEvent)

    Public Class rpt_partRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As rpt_partRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As rpt_partRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Partial Public Class rpt_usrDataTable
        Inherits Global.System.Data.TypedTableBase(Of rpt_usrRow)
        Public Sub New()
            MyBase.New
            Me.TableName = "rpt_usr"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        Public ReadOnly Property cuenta_mstColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columncuenta_mst
            End Get
        End Property
        Public ReadOnly Property num_partColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnnum_part
            End Get
        End Property
        Public ReadOnly Property usrColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnusr
            End Get
        End Property
        Public ReadOnly Property nom_usrColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnnom_usr
            End Get
        End Property
        Public ReadOnly Property direccion_usrColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columndireccion_usr
            End Get
        End Property
        Public ReadOnly Property telefono1_usrColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columntelefono1_usr
            End Get
        End Property
        Public ReadOnly Property titulo1_usrColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columntitulo1_usr
            End Get
        End Property
        Public ReadOnly Property telefono2_usrColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columntelefono2_usr
            End Get
        End Property
        Public ReadOnly Property titulo2_usrColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columntitulo2_usr
            End Get
        End Property
        Public ReadOnly Property cargoColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columncargo
            End Get
        End Property
    End Class

    Partial Public Class rpt_usrRow
        Inherits Global.System.Data.DataRow
        Private tablerpt_usr As rpt_usrDataTable
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tablerpt_usr = CType(Me.Table,rpt_usrDataTable)
        End Sub
    End Class

    Public Delegate Sub rpt_usrRowChangeEventHandler(ByVal sender As Object, ByVal e As rpt_usrRowChangeEvent)

    Public Class rpt_usrRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As rpt_usrRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As rpt_usrRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Partial Public Class rpt_zoneRow
        Inherits Global.System.Data.DataRow
        Private tablerpt_zone As rpt_zoneDataTable
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tablerpt_zone = CType(Me.Table,rpt_zoneDataTable)
        End Sub
    End Class

    Public Delegate Sub rpt_zoneRowChangeEventHandler(ByVal sender As Object, ByVal e As rpt_zoneRowChangeEvent)

    Public Class rpt_zoneRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As rpt_zoneRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As rpt_zoneRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Partial Public Class rpt_estadisticaRow
        Inherits Global.System.Data.DataRow
        Private tablerpt_estadistica As rpt_estadisticaDataTable
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tablerpt_estadistica = CType(Me.Table,rpt_estadisticaDataTable)
        End Sub
    End Class

    Public Delegate Sub rpt_estadisticaRowChangeEventHandler(ByVal sender As Object, ByVal e As rpt_estadisticaRowChangeEvent)

    Public Class rpt_estadisticaRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As rpt_estadisticaRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As rpt_estadisticaRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Partial Public Class mantenimientosRow
        Inherits Global.System.Data.DataRow
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tablemantenimientos = CType(Me.Table,mantenimientosDataTable)
        End Sub
    End Class

    Public Delegate Sub mantenimientosRowChangeEventHandler(ByVal sender As Object, ByVal e As mantenimientosRowChangeEvent)

    Public Class mantenimientosRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As mantenimientosRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As mantenimientosRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Partial Public Class zonas_mantDataTable
        Inherits Global.System.Data.TypedTableBase(Of zonas_mantRow)
        Private columnzona As Global.System.Data.DataColumn
        Private columncuenta_mst As Global.System.Data.DataColumn
        Private columnnum_part As Global.System.Data.DataColumn
        Private columndescripcion As Global.System.Data.DataColumn
        Private columncorreccion As Global.System.Data.DataColumn
        Private columnprueba_r As Global.System.Data.DataColumn
        Private columnprueba_v As Global.System.Data.DataColumn
        Private columnid_cli As Global.System.Data.DataColumn
        Public Sub New()
            MyBase.New
            Me.TableName = "zonas_mant"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        Public ReadOnly Property zonaColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnzona
            End Get
        End Property
        Public ReadOnly Property cuenta_mstColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columncuenta_mst
            End Get
        End Property
        Public ReadOnly Property num_partColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnnum_part
            End Get
        End Property
        Public ReadOnly Property descripcionColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columndescripcion
            End Get
        End Property
        Public ReadOnly Property correccionColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columncorreccion
            End Get
        End Property
        Public ReadOnly Property prueba_rColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnprueba_r
            End Get
        End Property
        Public ReadOnly Property prueba_vColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnprueba_v
            End Get
        End Property
        Public ReadOnly Property id_cliColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnid_cli
            End Get
        End Property
        Public Event zonas_mantRowChanging As zonas_mantRowChangeEventHandler
        Public Event zonas_mantRowChanged As zonas_mantRowChangeEventHandler
        Public Event zonas_mantRowDeleting As zonas_mantRowChangeEventHandler
        Public Event zonas_mantRowDeleted As zonas_mantRowChangeEventHandler
        Friend Sub InitVars()
            Me.columnzona = MyBase.Columns("zona")
            Me.columncuenta_mst = MyBase.Columns("cuenta_mst")
            Me.columnnum_part = MyBase.Columns("num_part")
            Me.columndescripcion = MyBase.Columns("descripcion")
            Me.columncorreccion = MyBase.Columns("correccion")
            Me.columnprueba_r = MyBase.Columns("prueba_r")
            Me.columnprueba_v = MyBase.Columns("prueba_v")
            Me.columnid_cli = MyBase.Columns("id_cli")
        End Sub
        Private Sub InitClass()
            Me.columnzona = New Global.System.Data.DataColumn("zona", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnzona)
            Me.columncuenta_mst = New Global.System.Data.DataColumn("cuenta_mst", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columncuenta_mst)
            Me.columnnum_part = New Global.System.Data.DataColumn("num_part", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnnum_part)
            Me.columndescripcion = New Global.System.Data.DataColumn("descripcion", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columndescripcion)
            Me.columncorreccion = New Global.System.Data.DataColumn("correccion", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columncorreccion)
            Me.columnprueba_r = New Global.System.Data.DataColumn("prueba_r", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnprueba_r)
            Me.columnprueba_v = New Global.System.Data.DataColumn("prueba_v", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnprueba_v)
            Me.columnid_cli = New Global.System.Data.DataColumn("id_cli", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnid_cli)
        End Sub
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New zonas_mantRow(builder)
        End Function
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(zonas_mantRow)
        End Function
    End Class

    Partial Public Class zonas_mantRow
        Inherits Global.System.Data.DataRow
        Private tablezonas_mant As zonas_mantDataTable
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tablezonas_mant = CType(Me.Table,zonas_mantDataTable)
        End Sub
    End Class

    Public Delegate Sub zonas_mantRowChangeEventHandler(ByVal sender As Object, ByVal e As zonas_mantRowChangeEvent)

    Public Class zonas_mantRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As zonas_mantRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As zonas_mantRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Partial Public Class log_opr_mantDataTable
        Inherits Global.System.Data.TypedTableBase(Of log_opr_mantRow)
        Public Sub New()
            MyBase.New
            Me.TableName = "log_opr_mant"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        Public ReadOnly Property operadorColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnoperador
            End Get
        End Property
        Public ReadOnly Property cuenta_mstColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columncuenta_mst
            End Get
        End Property
        Public ReadOnly Property fechaColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnfecha
            End Get
        End Property
        Public ReadOnly Property horaColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnhora
            End Get
        End Property
        Public ReadOnly Property id_cliColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnid_cli
            End Get
        End Property
    End Class

    Partial Public Class log_opr_mantRow
        Inherits Global.System.Data.DataRow
        Private tablelog_opr_mant As log_opr_mantDataTable
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tablelog_opr_mant = CType(Me.Table,log_opr_mantDataTable)
        End Sub
    End Class

    Public Delegate Sub log_opr_mantRowChangeEventHandler(ByVal sender As Object, ByVal e As log_opr_mantRowChangeEvent)

    Public Class log_opr_mantRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As log_opr_mantRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As log_opr_mantRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Partial Public Class rpt_ctr_vigRow
        Inherits Global.System.Data.DataRow
        Private tablerpt_ctr_vig As rpt_ctr_vigDataTable
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tablerpt_ctr_vig = CType(Me.Table,rpt_ctr_vigDataTable)
        End Sub
    End Class

    Public Delegate Sub rpt_ctr_vigRowChangeEventHandler(ByVal sender As Object, ByVal e As rpt_ctr_vigRowChangeEvent)

    Public Class rpt_ctr_vigRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As rpt_ctr_vigRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As rpt_ctr_vigRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Partial Public Class rpt_vig_repoRow
        Inherits Global.System.Data.DataRow
        Private tablerpt_vig_repo As rpt_vig_repoDataTable
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tablerpt_vig_repo = CType(Me.Table,rpt_vig_repoDataTable)
        End Sub
    End Class

    Public Delegate Sub rpt_vig_repoRowChangeEventHandler(ByVal sender As Object, ByVal e As rpt_vig_repoRowChangeEvent)

    Public Class rpt_vig_repoRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As rpt_vig_repoRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As rpt_vig_repoRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Partial Public Class rpt_equipRow
        Inherits Global.System.Data.DataRow
        Private tablerpt_equip As rpt_equipDataTable
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tablerpt_equip = CType(Me.Table,rpt_equipDataTable)
        End Sub
    End Class

    Public Delegate Sub rpt_equipRowChangeEventHandler(ByVal sender As Object, ByVal e As rpt_equipRowChangeEvent)

    Public Class rpt_equipRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As rpt_equipRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As rpt_equipRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Partial Public Class novedadesRow
        Inherits Global.System.Data.DataRow
        Private tablenovedades As novedadesDataTable
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tablenovedades = CType(Me.Table,novedadesDataTable)
        End Sub
    End Class

    Public Delegate Sub novedadesRowChangeEventHandler(ByVal sender As Object, ByVal e As novedadesRowChangeEvent)

    Public Class novedadesRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As novedadesRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As novedadesRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Partial Public Class report_mant_hstDataTable
        Inherits Global.System.Data.TypedTableBase(Of report_mant_hstRow)
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        Public ReadOnly Property cuenta_mstColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columncuenta_mst
            End Get
        End Property
        Public ReadOnly Property horaColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnhora
            End Get
        End Property
        Public ReadOnly Property fechaColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnfecha
            End Get
        End Property
        Public ReadOnly Property nom_cuentaColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnnom_cuenta
            End Get
        End Property
        Public ReadOnly Property num_partColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnnum_part
            End Get
        End Property
        Public ReadOnly Property particionColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnparticion
            End Get
        End Property
        Public ReadOnly Property tipoColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columntipo
            End Get
        End Property
        Public ReadOnly Property codigoColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columncodigo
            End Get
        End Property
        Public ReadOnly Property descripcionColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columndescripcion
            End Get
        End Property
        Public ReadOnly Property comentarioColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columncomentario
            End Get
        End Property
        Public ReadOnly Property oprColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnopr
            End Get
        End Property
        Public ReadOnly Property lineaColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnlinea
            End Get
        End Property
        Public ReadOnly Property receptorColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnreceptor
            End Get
        End Property
        Public Event report_mant_hstRowChanging As report_mant_hstRowChangeEventHandler
        Public Event report_mant_hstRowChanged As report_mant_hstRowChangeEventHandler
        Public Event report_mant_hstRowDeleting As report_mant_hstRowChangeEventHandler
        Public Event report_mant_hstRowDeleted As report_mant_hstRowChangeEventHandler
        Friend Sub InitVars()
            Me.columncuenta_mst = MyBase.Columns("cuenta_mst")
            Me.columnhora = MyBase.Columns("hora")
            Me.columnfecha = MyBase.Columns("fecha")
            Me.columnnom_cuenta = MyBase.Columns("nom_cuenta")
            Me.columnnum_part = MyBase.Columns("num_part")
            Me.columnparticion = MyBase.Columns("particion")
            Me.columntipo = MyBase.Columns("tipo")
            Me.columncodigo = MyBase.Columns("codigo")
            Me.columndescripcion = MyBase.Columns("descripcion")
            Me.columncomentario = MyBase.Columns("comentario")
            Me.columnopr = MyBase.Columns("opr")
            Me.columnlinea = MyBase.Columns("linea")
            Me.columnreceptor = MyBase.Columns("receptor")
        End Sub
        Private Sub InitClass()
            Me.columncuenta_mst = New Global.System.Data.DataColumn("cuenta_mst", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columncuenta_mst)
            Me.columnhora = New Global.System.Data.DataColumn("hora", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnhora)
            Me.columnfecha = New Global.System.Data.DataColumn("fecha", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnfecha)
            Me.columnnom_cuenta = New Global.System.Data.DataColumn("nom_cuenta", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnnom_cuenta)
            Me.columnnum_part = New Global.System.Data.DataColumn("num_part", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnnum_part)
            Me.columnparticion = New Global.System.Data.DataColumn("particion", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnparticion)
            Me.columntipo = New Global.System.Data.DataColumn("tipo", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columntipo)
            Me.columncodigo = New Global.System.Data.DataColumn("codigo", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columncodigo)
            Me.columndescripcion = New Global.System.Data.DataColumn("descripcion", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columndescripcion)
            Me.columncomentario = New Global.System.Data.DataColumn("comentario", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columncomentario)
            Me.columnopr = New Global.System.Data.DataColumn("opr", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnopr)
            Me.columnlinea = New Global.System.Data.DataColumn("linea", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnlinea)
            Me.columnreceptor = New Global.System.Data.DataColumn("receptor", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnreceptor)
        End Sub
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New report_mant_hstRow(builder)
        End Function
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(report_mant_hstRow)
        End Function
    End Class

    Partial Public Class report_mant_hstRow
        Inherits Global.System.Data.DataRow
        Private tablereport_mant_hst As report_mant_hstDataTable
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tablereport_mant_hst = CType(Me.Table,report_mant_hstDataTable)
        End Sub
    End Class

    Public Delegate Sub report_mant_hstRowChangeEventHandler(ByVal sender As Object, ByVal e As report_mant_hstRowChangeEvent)

    Public Class report_mant_hstRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As report_mant_hstRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As report_mant_hstRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

    Partial Public Class logo_tellatraDataTable
        Inherits Global.System.Data.TypedTableBase(Of logo_tellatraRow)
        Public Sub New()
            MyBase.New
            Me.TableName = "logo_tellatra"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        Public ReadOnly Property logoColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnlogo
            End Get
        End Property
        Public Event logo_tellatraRowChanging As logo_tellatraRowChangeEventHandler
    End Class

    Partial Public Class logo_tellatraRow
        Inherits Global.System.Data.DataRow
        Private tablelogo_tellatra As logo_tellatraDataTable
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tablelogo_tellatra = CType(Me.Table,logo_tellatraDataTable)
        End Sub
    End Class

    Public Delegate Sub logo_tellatraRowChangeEventHandler(ByVal sender As Object, ByVal e As logo_tellatraRowChangeEvent)

    Public Class logo_tellatraRowChangeEvent
        Inherits Global.System.EventArgs
        Public ReadOnly Property Row As logo_tellatraRow
        Public ReadOnly Property Action As Global.System.Data.DataRowAction
        Public Sub New(ByVal row As logo_tellatraRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.Row = row
            Me.Action = action
        End Sub
    End Class

End Class

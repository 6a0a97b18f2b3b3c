' Stand-in for Crystal Reports for .NET (CrystalDecisions.CrystalReports.Engine, .ReportSource, .Shared,
' .Windows.Forms), which can't be had here, and for the .rpt layouts, which exist nowhere. A report keeps the
' DataSet given to SetDataSource; the viewer shows that DataSet's tables that hold rows, one tab with a grid
' per table, instead of a laid-out page. Only the members the program calls.
Namespace CrystalDecisions.Shared

    Public Class ExportOptions
    End Class

    Public Interface IParameterField
        ReadOnly Property Name As String
    End Interface

    Public Class RequestContext
    End Class

    Public Class ParameterFields
        Inherits List(Of IParameterField)
    End Class

End Namespace

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class Section
        Public Property Name As String
    End Class

    Public Class ReportDefinition
        Public ReadOnly Property Sections As New List(Of Section)
    End Class

    Public Class DataDefinition
        Public ReadOnly Property ParameterFields As New CrystalDecisions.Shared.ParameterFields
    End Class

    Public Class ReportDocument
        Inherits System.ComponentModel.Component

        Friend DataSource As DataSet

        Public Overridable Property ResourceName As String
        Public Overridable Property NewGenerator As Boolean
        Public Overridable Property FullResourceName As String
        Public ReadOnly Property ReportDefinition As New ReportDefinition
        Public ReadOnly Property DataDefinition As New DataDefinition

        Public Sub SetDataSource(ByVal dataSet As DataSet)
            DataSource = dataSet
        End Sub
    End Class

    Public Class ReportClass
        Inherits ReportDocument
    End Class

End Namespace

Namespace CrystalDecisions.ReportSource

    Public Interface ICachedReport
        Property IsCacheable As Boolean
        Property ShareDBLogonInfo As Boolean
        Property CacheTimeOut As TimeSpan
        Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String
    End Interface

    Public Class CachedReportConstants
        Public Shared ReadOnly DEFAULT_TIMEOUT As TimeSpan = TimeSpan.FromHours(6)
    End Class

End Namespace

Namespace CrystalDecisions.Windows.Forms

    Public Enum ToolPanelViewType
        None
        GroupTree
        ParameterPanel
    End Enum

    Public Class CrystalReportViewer
        Inherits UserControl

        Private ReadOnly pages As New TabControl With {.Dock = DockStyle.Fill, .Name = "pages"}
        Private source As Object

        Public Property ActiveViewIndex As Integer
        Public Property SelectionFormula As String
        Public Property ViewTimeSelectionFormula As String
        Public Property ToolPanelView As ToolPanelViewType
        Public ReadOnly Property ParameterFieldInfo As New CrystalDecisions.Shared.ParameterFields

        Public Sub New()
            Controls.Add(pages)
        End Sub

        Public Property ReportSource As Object
            Get
                Return source
            End Get
            Set(ByVal value As Object)
                source = value
                ShowReport()
            End Set
        End Property

        Public Overrides Sub Refresh()
            ShowReport()
            MyBase.Refresh()
        End Sub

        Public Sub CloseView(ByVal viewId As Object)
            source = Nothing
            ShowReport()
        End Sub

        ' One tab per table of the report's DataSet that holds rows, named after the table, with a read-only grid.
        Private Sub ShowReport()
            pages.TabPages.Clear()
            Dim report = TryCast(source, CrystalDecisions.CrystalReports.Engine.ReportDocument)
            If report Is Nothing OrElse report.DataSource Is Nothing Then Return
            For Each table As DataTable In report.DataSource.Tables
                If table.Rows.Count = 0 Then Continue For
                Dim page As New TabPage(table.TableName) With {.Name = table.TableName}
                Dim grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .DataSource = table}
                AddHandler grid.DataError, Sub(sender, e) e.ThrowException = False
                page.Controls.Add(grid)
                pages.TabPages.Add(page)
            Next
        End Sub
    End Class

End Namespace

' Declares a form with date-time pickers, a check box, a label, two menu items and a lenguaje
' object, and releases its component container when disposed.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frm_horarios
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these controls' events, and assigning a new control
    ''' to a field moves those handlers to it.
    ''' </summary>
    Friend WithEvents DateTimePicker47 As System.Windows.Forms.DateTimePicker
    Friend WithEvents DateTimePicker48 As System.Windows.Forms.DateTimePicker
    Friend WithEvents DateTimePicker49 As System.Windows.Forms.DateTimePicker
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents DateTimePicker50 As System.Windows.Forms.DateTimePicker
    Friend WithEvents DateTimePicker51 As System.Windows.Forms.DateTimePicker
    Friend WithEvents DateTimePicker52 As System.Windows.Forms.DateTimePicker
    Friend WithEvents DateTimePicker53 As System.Windows.Forms.DateTimePicker
    Friend WithEvents DateTimePicker54 As System.Windows.Forms.DateTimePicker
    Friend WithEvents DateTimePicker55 As System.Windows.Forms.DateTimePicker
    Friend WithEvents DateTimePicker56 As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents CopiarHorariosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AplicarHorariosAToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' A new lenguaje is created for each form instance before the constructor body runs.
    ''' </summary>
    Dim lengua As New lenguaje

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only on explicit disposal and only if the container exists.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' This sits in Finally so the base form is disposed even when releasing components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_emergentes
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.SalirToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AplicarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader6 = New System.Windows.Forms.ColumnHeader()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.Controls.Add(Me.MenuStrip1)
        '
        'SalirToolStripMenuItem
        '
        Me.SalirToolStripMenuItem.Name = "SalirToolStripMenuItem"
        Me.SalirToolStripMenuItem.Text = "Salir"
        Me.MenuStrip1.Items.Add(Me.SalirToolStripMenuItem)
        '
        'AplicarToolStripMenuItem
        '
        Me.AplicarToolStripMenuItem.Name = "AplicarToolStripMenuItem"
        Me.AplicarToolStripMenuItem.Text = "Aplicar a..."
        Me.MenuStrip1.Items.Add(Me.AplicarToolStripMenuItem)
        '
        'Label1
        '
        Me.Label1.Name = "Label1"
        Me.Label1.Location = New System.Drawing.Point(12, 38)
        Me.Label1.Size = New System.Drawing.Size(100, 18)
        Me.Label1.Text = "Número"
        Me.Controls.Add(Me.Label1)
        '
        'TextBox1
        '
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Location = New System.Drawing.Point(120, 35)
        Me.TextBox1.Size = New System.Drawing.Size(400, 22)
        Me.Controls.Add(Me.TextBox1)
        '
        'Label2
        '
        Me.Label2.Name = "Label2"
        Me.Label2.Location = New System.Drawing.Point(12, 66)
        Me.Label2.Size = New System.Drawing.Size(100, 18)
        Me.Label2.Text = "Nombre"
        Me.Controls.Add(Me.Label2)
        '
        'TextBox2
        '
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Location = New System.Drawing.Point(120, 63)
        Me.TextBox2.Size = New System.Drawing.Size(400, 22)
        Me.Controls.Add(Me.TextBox2)
        '
        'Label3
        '
        Me.Label3.Name = "Label3"
        Me.Label3.Location = New System.Drawing.Point(12, 94)
        Me.Label3.Size = New System.Drawing.Size(100, 18)
        Me.Label3.Text = "Relación"
        Me.Controls.Add(Me.Label3)
        '
        'TextBox3
        '
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Location = New System.Drawing.Point(120, 91)
        Me.TextBox3.Size = New System.Drawing.Size(400, 22)
        Me.Controls.Add(Me.TextBox3)
        '
        'Label5
        '
        Me.Label5.Name = "Label5"
        Me.Label5.Location = New System.Drawing.Point(12, 122)
        Me.Label5.Size = New System.Drawing.Size(100, 18)
        Me.Label5.Text = "Prioridad"
        Me.Controls.Add(Me.Label5)
        '
        'ComboBox1
        '
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Location = New System.Drawing.Point(120, 119)
        Me.ComboBox1.Size = New System.Drawing.Size(60, 22)
        Me.ComboBox1.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9"})
        Me.Controls.Add(Me.ComboBox1)
        '
        'Label4
        '
        Me.Label4.Name = "Label4"
        Me.Label4.Location = New System.Drawing.Point(12, 150)
        Me.Label4.Size = New System.Drawing.Size(100, 18)
        Me.Label4.Text = "Observaciones"
        Me.Controls.Add(Me.Label4)
        '
        'TextBox4
        '
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Location = New System.Drawing.Point(120, 147)
        Me.TextBox4.Size = New System.Drawing.Size(400, 22)
        Me.Controls.Add(Me.TextBox4)
        '
        'Button1
        '
        Me.Button1.Name = "Button1"
        Me.Button1.Location = New System.Drawing.Point(540, 35)
        Me.Button1.Size = New System.Drawing.Size(90, 28)
        Me.Button1.Text = "Agregar"
        Me.Controls.Add(Me.Button1)
        '
        'Button2
        '
        Me.Button2.Name = "Button2"
        Me.Button2.Location = New System.Drawing.Point(540, 70)
        Me.Button2.Size = New System.Drawing.Size(90, 28)
        Me.Button2.Text = "Eliminar"
        Me.Controls.Add(Me.Button2)
        '
        'ListView1
        '
        Me.ListView1.Name = "ListView1"
        Me.ListView1.View = System.Windows.Forms.View.Details
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HideSelection = False
        Me.ListView1.MultiSelect = False
        Me.ListView1.Location = New System.Drawing.Point(12, 180)
        Me.ListView1.Size = New System.Drawing.Size(620, 220)
        Me.Controls.Add(Me.ListView1)
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Name = "ColumnHeader1"
        Me.ColumnHeader1.Text = "Cuenta"
        Me.ColumnHeader1.Width = 60
        Me.ListView1.Columns.Add(Me.ColumnHeader1)
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Name = "ColumnHeader2"
        Me.ColumnHeader2.Text = "Número"
        Me.ColumnHeader2.Width = 100
        Me.ListView1.Columns.Add(Me.ColumnHeader2)
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Name = "ColumnHeader3"
        Me.ColumnHeader3.Text = "Nombre"
        Me.ColumnHeader3.Width = 150
        Me.ListView1.Columns.Add(Me.ColumnHeader3)
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Name = "ColumnHeader4"
        Me.ColumnHeader4.Text = "Relación"
        Me.ColumnHeader4.Width = 100
        Me.ListView1.Columns.Add(Me.ColumnHeader4)
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Name = "ColumnHeader5"
        Me.ColumnHeader5.Text = "Prioridad"
        Me.ColumnHeader5.Width = 60
        Me.ListView1.Columns.Add(Me.ColumnHeader5)
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Name = "ColumnHeader6"
        Me.ColumnHeader6.Text = "Observaciones"
        Me.ColumnHeader6.Width = 150
        Me.ListView1.Columns.Add(Me.ColumnHeader6)
        '
        'frm_emergentes
        '
        Me.ClientSize = New System.Drawing.Size(645, 410)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Números Emergentes de Apoyo"
        Me.Name = "frm_emergentes"
    End Sub

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents SalirToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AplicarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
End Class

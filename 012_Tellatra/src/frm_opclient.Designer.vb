<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_opclient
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
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ColumnHeader7 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader8 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader9 = New System.Windows.Forms.ColumnHeader()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.RadioButton4 = New System.Windows.Forms.RadioButton()
        Me.RadioButton5 = New System.Windows.Forms.RadioButton()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.RadioButton3 = New System.Windows.Forms.RadioButton()
        Me.RadioButton6 = New System.Windows.Forms.RadioButton()
        Me.RadioButton7 = New System.Windows.Forms.RadioButton()
        Me.RadioButton8 = New System.Windows.Forms.RadioButton()
        Me.RadioButton9 = New System.Windows.Forms.RadioButton()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.CheckBox5 = New System.Windows.Forms.CheckBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.RadioButton11 = New System.Windows.Forms.RadioButton()
        Me.RadioButton10 = New System.Windows.Forms.RadioButton()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ListView2 = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.ListView3 = New System.Windows.Forms.ListView()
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
        'SaveFileDialog1
        '
        '
        'TabControl1
        '
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.Location = New System.Drawing.Point(12, 32)
        Me.TabControl1.Size = New System.Drawing.Size(770, 480)
        Me.Controls.Add(Me.TabControl1)
        '
        'TabPage1
        '
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Text = "Agregar"
        Me.TabControl1.Controls.Add(Me.TabPage1)
        '
        'TabPage2
        '
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Text = "Modificar"
        Me.TabControl1.Controls.Add(Me.TabPage2)
        '
        'TabPage4
        '
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Text = "Eliminar"
        Me.TabControl1.Controls.Add(Me.TabPage4)
        '
        'TabPage3
        '
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Text = "Listar"
        Me.TabControl1.Controls.Add(Me.TabPage3)
        '
        'Label1
        '
        Me.Label1.Name = "Label1"
        Me.Label1.Location = New System.Drawing.Point(20, 30)
        Me.Label1.Size = New System.Drawing.Size(130, 18)
        Me.Label1.Text = "Número de Cuenta"
        Me.TabPage1.Controls.Add(Me.Label1)
        '
        'TextBox1
        '
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Location = New System.Drawing.Point(160, 27)
        Me.TextBox1.Size = New System.Drawing.Size(100, 22)
        Me.TabPage1.Controls.Add(Me.TextBox1)
        '
        'Button1
        '
        Me.Button1.Name = "Button1"
        Me.Button1.Location = New System.Drawing.Point(280, 25)
        Me.Button1.Size = New System.Drawing.Size(90, 26)
        Me.Button1.Text = "Agregar"
        Me.TabPage1.Controls.Add(Me.Button1)
        '
        'ListView1
        '
        Me.ListView1.Name = "ListView1"
        Me.ListView1.View = System.Windows.Forms.View.Details
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HideSelection = False
        Me.ListView1.MultiSelect = False
        Me.ListView1.Location = New System.Drawing.Point(10, 10)
        Me.ListView1.Size = New System.Drawing.Size(740, 330)
        Me.TabPage2.Controls.Add(Me.ListView1)
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Name = "ColumnHeader7"
        Me.ColumnHeader7.Text = "Cuenta"
        Me.ColumnHeader7.Width = 80
        Me.ListView1.Columns.Add(Me.ColumnHeader7)
        '
        'ColumnHeader8
        '
        Me.ColumnHeader8.Name = "ColumnHeader8"
        Me.ColumnHeader8.Text = "Nombre de Cuenta"
        Me.ColumnHeader8.Width = 300
        Me.ListView1.Columns.Add(Me.ColumnHeader8)
        '
        'ColumnHeader9
        '
        Me.ColumnHeader9.Name = "ColumnHeader9"
        Me.ColumnHeader9.Text = "Dirección"
        Me.ColumnHeader9.Width = 330
        Me.ListView1.Columns.Add(Me.ColumnHeader9)
        '
        'GroupBox3
        '
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Location = New System.Drawing.Point(10, 345)
        Me.GroupBox3.Size = New System.Drawing.Size(740, 95)
        Me.GroupBox3.Text = "Buscar"
        Me.TabPage2.Controls.Add(Me.GroupBox3)
        '
        'Label7
        '
        Me.Label7.Name = "Label7"
        Me.Label7.Location = New System.Drawing.Point(10, 25)
        Me.Label7.Size = New System.Drawing.Size(60, 18)
        Me.Label7.Text = "Buscar"
        Me.GroupBox3.Controls.Add(Me.Label7)
        '
        'TextBox4
        '
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Location = New System.Drawing.Point(80, 22)
        Me.TextBox4.Size = New System.Drawing.Size(250, 22)
        Me.GroupBox3.Controls.Add(Me.TextBox4)
        '
        'RadioButton4
        '
        Me.RadioButton4.Name = "RadioButton4"
        Me.RadioButton4.Location = New System.Drawing.Point(345, 22)
        Me.RadioButton4.Size = New System.Drawing.Size(90, 20)
        Me.RadioButton4.Text = "Nombre"
        Me.GroupBox3.Controls.Add(Me.RadioButton4)
        '
        'RadioButton5
        '
        Me.RadioButton5.Name = "RadioButton5"
        Me.RadioButton5.Location = New System.Drawing.Point(440, 22)
        Me.RadioButton5.Size = New System.Drawing.Size(90, 20)
        Me.RadioButton5.Text = "Dirección"
        Me.GroupBox3.Controls.Add(Me.RadioButton5)
        '
        'Button5
        '
        Me.Button5.Name = "Button5"
        Me.Button5.Location = New System.Drawing.Point(10, 55)
        Me.Button5.Size = New System.Drawing.Size(90, 26)
        Me.Button5.Text = "Buscar"
        Me.GroupBox3.Controls.Add(Me.Button5)
        '
        'Button6
        '
        Me.Button6.Name = "Button6"
        Me.Button6.Location = New System.Drawing.Point(110, 55)
        Me.Button6.Size = New System.Drawing.Size(90, 26)
        Me.Button6.Text = "Siguiente"
        Me.GroupBox3.Controls.Add(Me.Button6)
        '
        'Button7
        '
        Me.Button7.Name = "Button7"
        Me.Button7.Location = New System.Drawing.Point(210, 55)
        Me.Button7.Size = New System.Drawing.Size(90, 26)
        Me.Button7.Text = "Cancelar"
        Me.GroupBox3.Controls.Add(Me.Button7)
        '
        'Label2
        '
        Me.Label2.Name = "Label2"
        Me.Label2.Location = New System.Drawing.Point(20, 30)
        Me.Label2.Size = New System.Drawing.Size(130, 18)
        Me.Label2.Text = "Número de Cuenta"
        Me.TabPage4.Controls.Add(Me.Label2)
        '
        'TextBox2
        '
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Location = New System.Drawing.Point(160, 27)
        Me.TextBox2.Size = New System.Drawing.Size(100, 22)
        Me.TabPage4.Controls.Add(Me.TextBox2)
        '
        'Button2
        '
        Me.Button2.Name = "Button2"
        Me.Button2.Location = New System.Drawing.Point(280, 25)
        Me.Button2.Size = New System.Drawing.Size(90, 26)
        Me.Button2.Text = "Eliminar"
        Me.TabPage4.Controls.Add(Me.Button2)
        '
        'RadioButton1
        '
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Location = New System.Drawing.Point(10, 10)
        Me.RadioButton1.Size = New System.Drawing.Size(200, 20)
        Me.RadioButton1.Text = "Datos Generales"
        Me.TabPage3.Controls.Add(Me.RadioButton1)
        '
        'RadioButton2
        '
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Location = New System.Drawing.Point(10, 35)
        Me.RadioButton2.Size = New System.Drawing.Size(200, 20)
        Me.RadioButton2.Text = "Cuentas Asignadas"
        Me.TabPage3.Controls.Add(Me.RadioButton2)
        '
        'RadioButton3
        '
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Location = New System.Drawing.Point(10, 60)
        Me.RadioButton3.Size = New System.Drawing.Size(200, 20)
        Me.RadioButton3.Text = "Etiquetas de Dirección"
        Me.TabPage3.Controls.Add(Me.RadioButton3)
        '
        'RadioButton6
        '
        Me.RadioButton6.Name = "RadioButton6"
        Me.RadioButton6.Location = New System.Drawing.Point(10, 85)
        Me.RadioButton6.Size = New System.Drawing.Size(200, 20)
        Me.RadioButton6.Text = "Lista de Correos"
        Me.TabPage3.Controls.Add(Me.RadioButton6)
        '
        'RadioButton7
        '
        Me.RadioButton7.Name = "RadioButton7"
        Me.RadioButton7.Location = New System.Drawing.Point(10, 110)
        Me.RadioButton7.Size = New System.Drawing.Size(200, 20)
        Me.RadioButton7.Text = "Lista de SMS"
        Me.TabPage3.Controls.Add(Me.RadioButton7)
        '
        'RadioButton8
        '
        Me.RadioButton8.Name = "RadioButton8"
        Me.RadioButton8.Location = New System.Drawing.Point(10, 135)
        Me.RadioButton8.Size = New System.Drawing.Size(200, 20)
        Me.RadioButton8.Text = "Lista de Telegram"
        Me.TabPage3.Controls.Add(Me.RadioButton8)
        '
        'RadioButton9
        '
        Me.RadioButton9.Name = "RadioButton9"
        Me.RadioButton9.Location = New System.Drawing.Point(10, 160)
        Me.RadioButton9.Size = New System.Drawing.Size(200, 20)
        Me.RadioButton9.Text = "Lista de Paneles de Alarma"
        Me.TabPage3.Controls.Add(Me.RadioButton9)
        '
        'CheckBox1
        '
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Location = New System.Drawing.Point(10, 195)
        Me.CheckBox1.Size = New System.Drawing.Size(200, 20)
        Me.CheckBox1.Text = "Información General"
        Me.TabPage3.Controls.Add(Me.CheckBox1)
        '
        'CheckBox2
        '
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Location = New System.Drawing.Point(10, 220)
        Me.CheckBox2.Size = New System.Drawing.Size(200, 20)
        Me.CheckBox2.Text = "Usuarios"
        Me.TabPage3.Controls.Add(Me.CheckBox2)
        '
        'CheckBox3
        '
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Location = New System.Drawing.Point(10, 245)
        Me.CheckBox3.Size = New System.Drawing.Size(200, 20)
        Me.CheckBox3.Text = "Zonas"
        Me.TabPage3.Controls.Add(Me.CheckBox3)
        '
        'CheckBox4
        '
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Location = New System.Drawing.Point(10, 270)
        Me.CheckBox4.Size = New System.Drawing.Size(200, 20)
        Me.CheckBox4.Text = "Horario"
        Me.TabPage3.Controls.Add(Me.CheckBox4)
        '
        'CheckBox5
        '
        Me.CheckBox5.Name = "CheckBox5"
        Me.CheckBox5.Location = New System.Drawing.Point(10, 305)
        Me.CheckBox5.Size = New System.Drawing.Size(200, 20)
        Me.CheckBox5.Text = "Exportar a Excel"
        Me.TabPage3.Controls.Add(Me.CheckBox5)
        '
        'Button4
        '
        Me.Button4.Name = "Button4"
        Me.Button4.Location = New System.Drawing.Point(10, 340)
        Me.Button4.Size = New System.Drawing.Size(90, 26)
        Me.Button4.Text = "Aceptar"
        Me.TabPage3.Controls.Add(Me.Button4)
        '
        'GroupBox6
        '
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Location = New System.Drawing.Point(220, 5)
        Me.GroupBox6.Size = New System.Drawing.Size(530, 45)
        Me.TabPage3.Controls.Add(Me.GroupBox6)
        '
        'RadioButton11
        '
        Me.RadioButton11.Name = "RadioButton11"
        Me.RadioButton11.Location = New System.Drawing.Point(10, 17)
        Me.RadioButton11.Size = New System.Drawing.Size(180, 20)
        Me.RadioButton11.Text = "Grupo / Cliente"
        Me.GroupBox6.Controls.Add(Me.RadioButton11)
        '
        'RadioButton10
        '
        Me.RadioButton10.Name = "RadioButton10"
        Me.RadioButton10.Location = New System.Drawing.Point(200, 17)
        Me.RadioButton10.Size = New System.Drawing.Size(180, 20)
        Me.RadioButton10.Text = "Particiones"
        Me.GroupBox6.Controls.Add(Me.RadioButton10)
        '
        'GroupBox4
        '
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Location = New System.Drawing.Point(220, 55)
        Me.GroupBox4.Size = New System.Drawing.Size(530, 385)
        Me.TabPage3.Controls.Add(Me.GroupBox4)
        '
        'Label3
        '
        Me.Label3.Name = "Label3"
        Me.Label3.Location = New System.Drawing.Point(10, 25)
        Me.Label3.Size = New System.Drawing.Size(90, 18)
        Me.Label3.Text = "Grupos"
        Me.GroupBox4.Controls.Add(Me.Label3)
        '
        'ComboBox1
        '
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Location = New System.Drawing.Point(100, 22)
        Me.ComboBox1.Size = New System.Drawing.Size(250, 22)
        Me.GroupBox4.Controls.Add(Me.ComboBox1)
        '
        'Label4
        '
        Me.Label4.Name = "Label4"
        Me.Label4.Location = New System.Drawing.Point(10, 55)
        Me.Label4.Size = New System.Drawing.Size(90, 18)
        Me.Label4.Text = "Cuenta"
        Me.GroupBox4.Controls.Add(Me.Label4)
        '
        'TextBox3
        '
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Location = New System.Drawing.Point(100, 52)
        Me.TextBox3.Size = New System.Drawing.Size(80, 22)
        Me.GroupBox4.Controls.Add(Me.TextBox3)
        '
        'Button3
        '
        Me.Button3.Name = "Button3"
        Me.Button3.Location = New System.Drawing.Point(190, 50)
        Me.Button3.Size = New System.Drawing.Size(90, 26)
        Me.Button3.Text = "Buscar"
        Me.GroupBox4.Controls.Add(Me.Button3)
        '
        'Label5
        '
        Me.Label5.Name = "Label5"
        Me.Label5.Location = New System.Drawing.Point(10, 85)
        Me.Label5.Size = New System.Drawing.Size(90, 18)
        Me.Label5.Text = "Cliente"
        Me.GroupBox4.Controls.Add(Me.Label5)
        '
        'ComboBox2
        '
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Location = New System.Drawing.Point(100, 82)
        Me.ComboBox2.Size = New System.Drawing.Size(410, 22)
        Me.GroupBox4.Controls.Add(Me.ComboBox2)
        '
        'Label6
        '
        Me.Label6.Name = "Label6"
        Me.Label6.Location = New System.Drawing.Point(10, 115)
        Me.Label6.Size = New System.Drawing.Size(90, 18)
        Me.Label6.Text = "Particiones"
        Me.GroupBox4.Controls.Add(Me.Label6)
        '
        'ListView2
        '
        Me.ListView2.Name = "ListView2"
        Me.ListView2.View = System.Windows.Forms.View.Details
        Me.ListView2.FullRowSelect = True
        Me.ListView2.HideSelection = False
        Me.ListView2.Location = New System.Drawing.Point(10, 135)
        Me.ListView2.Size = New System.Drawing.Size(500, 235)
        Me.GroupBox4.Controls.Add(Me.ListView2)
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Name = "ColumnHeader1"
        Me.ColumnHeader1.Text = "Num_Part"
        Me.ColumnHeader1.Width = 80
        Me.ListView2.Columns.Add(Me.ColumnHeader1)
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Name = "ColumnHeader2"
        Me.ColumnHeader2.Text = "Particiones"
        Me.ColumnHeader2.Width = 380
        Me.ListView2.Columns.Add(Me.ColumnHeader2)
        '
        'GroupBox5
        '
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Location = New System.Drawing.Point(220, 55)
        Me.GroupBox5.Size = New System.Drawing.Size(530, 385)
        Me.TabPage3.Controls.Add(Me.GroupBox5)
        '
        'ListView3
        '
        Me.ListView3.Name = "ListView3"
        Me.ListView3.View = System.Windows.Forms.View.Details
        Me.ListView3.CheckBoxes = True
        Me.ListView3.FullRowSelect = True
        Me.ListView3.Location = New System.Drawing.Point(10, 20)
        Me.ListView3.Size = New System.Drawing.Size(510, 355)
        Me.GroupBox5.Controls.Add(Me.ListView3)
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Name = "ColumnHeader3"
        Me.ColumnHeader3.Text = "Cuenta"
        Me.ColumnHeader3.Width = 70
        Me.ListView3.Columns.Add(Me.ColumnHeader3)
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Name = "ColumnHeader4"
        Me.ColumnHeader4.Text = "Nombre de Cuenta"
        Me.ColumnHeader4.Width = 190
        Me.ListView3.Columns.Add(Me.ColumnHeader4)
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Name = "ColumnHeader5"
        Me.ColumnHeader5.Text = "Num_Part"
        Me.ColumnHeader5.Width = 70
        Me.ListView3.Columns.Add(Me.ColumnHeader5)
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Name = "ColumnHeader6"
        Me.ColumnHeader6.Text = "Partición"
        Me.ColumnHeader6.Width = 170
        Me.ListView3.Columns.Add(Me.ColumnHeader6)
        '
        'frm_opclient
        '
        Me.ClientSize = New System.Drawing.Size(795, 525)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Agregar / Modificar / Eliminar / Listar"
        Me.Name = "frm_opclient"
    End Sub

    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton10 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton11 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents SalirToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
End Class

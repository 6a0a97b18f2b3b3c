<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_client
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
        Me.FotosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecordatoriosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CámarasIPToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeguimientoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextBox8 = New System.Windows.Forms.TextBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.TextBox10 = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.DateTimePicker2 = New System.Windows.Forms.DateTimePicker()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.TextBox9 = New System.Windows.Forms.TextBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.TextBox11 = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ComboBox3 = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.ComboBox4 = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TextBox7 = New System.Windows.Forms.TextBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.DateTimePicker1 = New System.Windows.Forms.DateTimePicker()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.Button13 = New System.Windows.Forms.Button()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.ComboBox5 = New System.Windows.Forms.ComboBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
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
        'FotosToolStripMenuItem
        '
        Me.FotosToolStripMenuItem.Name = "FotosToolStripMenuItem"
        Me.FotosToolStripMenuItem.Text = "Fotos"
        Me.MenuStrip1.Items.Add(Me.FotosToolStripMenuItem)
        '
        'RecordatoriosToolStripMenuItem
        '
        Me.RecordatoriosToolStripMenuItem.Name = "RecordatoriosToolStripMenuItem"
        Me.RecordatoriosToolStripMenuItem.Text = "Recordatorios"
        Me.MenuStrip1.Items.Add(Me.RecordatoriosToolStripMenuItem)
        '
        'CámarasIPToolStripMenuItem
        '
        Me.CámarasIPToolStripMenuItem.Name = "CámarasIPToolStripMenuItem"
        Me.CámarasIPToolStripMenuItem.Text = "Cámaras IP"
        Me.MenuStrip1.Items.Add(Me.CámarasIPToolStripMenuItem)
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Text = "Datos del Panel"
        Me.MenuStrip1.Items.Add(Me.ToolStripMenuItem1)
        '
        'SeguimientoToolStripMenuItem
        '
        Me.SeguimientoToolStripMenuItem.Name = "SeguimientoToolStripMenuItem"
        Me.SeguimientoToolStripMenuItem.Text = "Seguimiento"
        Me.MenuStrip1.Items.Add(Me.SeguimientoToolStripMenuItem)
        '
        'Label2
        '
        Me.Label2.Name = "Label2"
        Me.Label2.Location = New System.Drawing.Point(12, 38)
        Me.Label2.Size = New System.Drawing.Size(90, 18)
        Me.Label2.Text = "Cuenta"
        Me.Controls.Add(Me.Label2)
        '
        'Label1
        '
        Me.Label1.Name = "Label1"
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Location = New System.Drawing.Point(110, 35)
        Me.Label1.Size = New System.Drawing.Size(80, 22)
        Me.Controls.Add(Me.Label1)
        '
        'Label3
        '
        Me.Label3.Name = "Label3"
        Me.Label3.Location = New System.Drawing.Point(12, 68)
        Me.Label3.Size = New System.Drawing.Size(90, 18)
        Me.Label3.Text = "Nombre"
        Me.Controls.Add(Me.Label3)
        '
        'TextBox1
        '
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Location = New System.Drawing.Point(110, 65)
        Me.TextBox1.Size = New System.Drawing.Size(300, 22)
        Me.Controls.Add(Me.TextBox1)
        '
        'Label4
        '
        Me.Label4.Name = "Label4"
        Me.Label4.Location = New System.Drawing.Point(12, 98)
        Me.Label4.Size = New System.Drawing.Size(90, 18)
        Me.Label4.Text = "Dirección"
        Me.Controls.Add(Me.Label4)
        '
        'TextBox2
        '
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Location = New System.Drawing.Point(110, 95)
        Me.TextBox2.Size = New System.Drawing.Size(300, 22)
        Me.Controls.Add(Me.TextBox2)
        '
        'Label6
        '
        Me.Label6.Name = "Label6"
        Me.Label6.Location = New System.Drawing.Point(12, 128)
        Me.Label6.Size = New System.Drawing.Size(90, 18)
        Me.Label6.Text = "Ciudad"
        Me.Controls.Add(Me.Label6)
        '
        'ComboBox1
        '
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Location = New System.Drawing.Point(110, 125)
        Me.ComboBox1.Size = New System.Drawing.Size(200, 22)
        Me.Controls.Add(Me.ComboBox1)
        '
        'ComboBox2
        '
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Location = New System.Drawing.Point(320, 125)
        Me.ComboBox2.Size = New System.Drawing.Size(90, 22)
        Me.Controls.Add(Me.ComboBox2)
        '
        'Label5
        '
        Me.Label5.Name = "Label5"
        Me.Label5.Location = New System.Drawing.Point(12, 158)
        Me.Label5.Size = New System.Drawing.Size(160, 18)
        Me.Label5.Text = "Clave General de Pánico"
        Me.Controls.Add(Me.Label5)
        '
        'TextBox8
        '
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Location = New System.Drawing.Point(180, 155)
        Me.TextBox8.Size = New System.Drawing.Size(230, 22)
        Me.Controls.Add(Me.TextBox8)
        '
        'Label29
        '
        Me.Label29.Name = "Label29"
        Me.Label29.Location = New System.Drawing.Point(12, 188)
        Me.Label29.Size = New System.Drawing.Size(90, 18)
        Me.Label29.Text = "Mapa Google"
        Me.Controls.Add(Me.Label29)
        '
        'TextBox10
        '
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Location = New System.Drawing.Point(110, 185)
        Me.TextBox10.Size = New System.Drawing.Size(300, 22)
        Me.Controls.Add(Me.TextBox10)
        '
        'Label31
        '
        Me.Label31.Name = "Label31"
        Me.Label31.Location = New System.Drawing.Point(12, 218)
        Me.Label31.Size = New System.Drawing.Size(110, 18)
        Me.Label31.Text = "Inicio Monitoreo"
        Me.Controls.Add(Me.Label31)
        '
        'DateTimePicker2
        '
        Me.DateTimePicker2.Name = "DateTimePicker2"
        Me.DateTimePicker2.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.DateTimePicker2.Location = New System.Drawing.Point(130, 215)
        Me.DateTimePicker2.Size = New System.Drawing.Size(120, 22)
        Me.Controls.Add(Me.DateTimePicker2)
        '
        'GroupBox3
        '
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Location = New System.Drawing.Point(12, 245)
        Me.GroupBox3.Size = New System.Drawing.Size(398, 50)
        Me.Controls.Add(Me.GroupBox3)
        '
        'RadioButton1
        '
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Location = New System.Drawing.Point(10, 20)
        Me.RadioButton1.Size = New System.Drawing.Size(60, 20)
        Me.RadioButton1.Text = "RUC"
        Me.GroupBox3.Controls.Add(Me.RadioButton1)
        '
        'RadioButton2
        '
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Location = New System.Drawing.Point(75, 20)
        Me.RadioButton2.Size = New System.Drawing.Size(80, 20)
        Me.RadioButton2.Text = "Cédula"
        Me.GroupBox3.Controls.Add(Me.RadioButton2)
        '
        'TextBox9
        '
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Location = New System.Drawing.Point(160, 18)
        Me.TextBox9.Size = New System.Drawing.Size(225, 22)
        Me.GroupBox3.Controls.Add(Me.TextBox9)
        '
        'GroupBox6
        '
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Location = New System.Drawing.Point(12, 300)
        Me.GroupBox6.Size = New System.Drawing.Size(398, 50)
        Me.GroupBox6.Text = "Centro de Costos"
        Me.Controls.Add(Me.GroupBox6)
        '
        'TextBox11
        '
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Location = New System.Drawing.Point(10, 18)
        Me.TextBox11.Size = New System.Drawing.Size(375, 22)
        Me.GroupBox6.Controls.Add(Me.TextBox11)
        '
        'Label28
        '
        Me.Label28.Name = "Label28"
        Me.Label28.Location = New System.Drawing.Point(12, 358)
        Me.Label28.Size = New System.Drawing.Size(200, 18)
        Me.Label28.Text = "Notas y Referencias"
        Me.Controls.Add(Me.Label28)
        '
        'TextBox3
        '
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Multiline = True
        Me.TextBox3.Location = New System.Drawing.Point(12, 378)
        Me.TextBox3.Size = New System.Drawing.Size(398, 70)
        Me.Controls.Add(Me.TextBox3)
        '
        'GroupBox4
        '
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Location = New System.Drawing.Point(12, 452)
        Me.GroupBox4.Size = New System.Drawing.Size(398, 95)
        Me.Controls.Add(Me.GroupBox4)
        '
        'Label15
        '
        Me.Label15.Name = "Label15"
        Me.Label15.Location = New System.Drawing.Point(10, 18)
        Me.Label15.Size = New System.Drawing.Size(90, 18)
        Me.Label15.Text = "Policía"
        Me.GroupBox4.Controls.Add(Me.Label15)
        '
        'Label17
        '
        Me.Label17.Name = "Label17"
        Me.Label17.Location = New System.Drawing.Point(10, 43)
        Me.Label17.Size = New System.Drawing.Size(90, 18)
        Me.Label17.Text = "Bomberos"
        Me.GroupBox4.Controls.Add(Me.Label17)
        '
        'Label18
        '
        Me.Label18.Name = "Label18"
        Me.Label18.Location = New System.Drawing.Point(110, 18)
        Me.Label18.Size = New System.Drawing.Size(90, 18)
        Me.GroupBox4.Controls.Add(Me.Label18)
        '
        'Label19
        '
        Me.Label19.Name = "Label19"
        Me.Label19.Location = New System.Drawing.Point(205, 18)
        Me.Label19.Size = New System.Drawing.Size(90, 18)
        Me.GroupBox4.Controls.Add(Me.Label19)
        '
        'Label20
        '
        Me.Label20.Name = "Label20"
        Me.Label20.Location = New System.Drawing.Point(300, 18)
        Me.Label20.Size = New System.Drawing.Size(90, 18)
        Me.GroupBox4.Controls.Add(Me.Label20)
        '
        'Label21
        '
        Me.Label21.Name = "Label21"
        Me.Label21.Location = New System.Drawing.Point(110, 43)
        Me.Label21.Size = New System.Drawing.Size(90, 18)
        Me.GroupBox4.Controls.Add(Me.Label21)
        '
        'Label22
        '
        Me.Label22.Name = "Label22"
        Me.Label22.Location = New System.Drawing.Point(205, 43)
        Me.Label22.Size = New System.Drawing.Size(90, 18)
        Me.GroupBox4.Controls.Add(Me.Label22)
        '
        'Label23
        '
        Me.Label23.Name = "Label23"
        Me.Label23.Location = New System.Drawing.Point(300, 43)
        Me.Label23.Size = New System.Drawing.Size(90, 18)
        Me.GroupBox4.Controls.Add(Me.Label23)
        '
        'Label24
        '
        Me.Label24.Name = "Label24"
        Me.Label24.Location = New System.Drawing.Point(110, 68)
        Me.Label24.Size = New System.Drawing.Size(90, 18)
        Me.GroupBox4.Controls.Add(Me.Label24)
        '
        'Label25
        '
        Me.Label25.Name = "Label25"
        Me.Label25.Location = New System.Drawing.Point(205, 68)
        Me.Label25.Size = New System.Drawing.Size(90, 18)
        Me.GroupBox4.Controls.Add(Me.Label25)
        '
        'Label26
        '
        Me.Label26.Name = "Label26"
        Me.Label26.Location = New System.Drawing.Point(300, 68)
        Me.Label26.Size = New System.Drawing.Size(90, 18)
        Me.GroupBox4.Controls.Add(Me.Label26)
        '
        'Button6
        '
        Me.Button6.Name = "Button6"
        Me.Button6.Location = New System.Drawing.Point(12, 555)
        Me.Button6.Size = New System.Drawing.Size(60, 26)
        Me.Button6.Text = "SMS"
        Me.Controls.Add(Me.Button6)
        '
        'Button7
        '
        Me.Button7.Name = "Button7"
        Me.Button7.Location = New System.Drawing.Point(76, 555)
        Me.Button7.Size = New System.Drawing.Size(70, 26)
        Me.Button7.Text = "Correo"
        Me.Controls.Add(Me.Button7)
        '
        'Button10
        '
        Me.Button10.Name = "Button10"
        Me.Button10.Location = New System.Drawing.Point(150, 555)
        Me.Button10.Size = New System.Drawing.Size(80, 26)
        Me.Button10.Text = "WhatsApp"
        Me.Controls.Add(Me.Button10)
        '
        'Button8
        '
        Me.Button8.Name = "Button8"
        Me.Button8.Location = New System.Drawing.Point(234, 555)
        Me.Button8.Size = New System.Drawing.Size(70, 26)
        Me.Button8.Text = "Grupos"
        Me.Controls.Add(Me.Button8)
        '
        'Button12
        '
        Me.Button12.Name = "Button12"
        Me.Button12.Location = New System.Drawing.Point(308, 555)
        Me.Button12.Size = New System.Drawing.Size(140, 26)
        Me.Button12.Text = "Números Emergentes"
        Me.Controls.Add(Me.Button12)
        '
        'Button14
        '
        Me.Button14.Name = "Button14"
        Me.Button14.Location = New System.Drawing.Point(452, 555)
        Me.Button14.Size = New System.Drawing.Size(140, 26)
        Me.Button14.Text = "Aplicación Externa"
        Me.Controls.Add(Me.Button14)
        '
        'GroupBox1
        '
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Location = New System.Drawing.Point(425, 30)
        Me.GroupBox1.Size = New System.Drawing.Size(455, 520)
        Me.GroupBox1.Text = "Particiones"
        Me.Controls.Add(Me.GroupBox1)
        '
        'Label8
        '
        Me.Label8.Name = "Label8"
        Me.Label8.Location = New System.Drawing.Point(10, 28)
        Me.Label8.Size = New System.Drawing.Size(90, 18)
        Me.Label8.Text = "Número"
        Me.GroupBox1.Controls.Add(Me.Label8)
        '
        'ComboBox3
        '
        Me.ComboBox3.Name = "ComboBox3"
        Me.ComboBox3.Location = New System.Drawing.Point(100, 25)
        Me.ComboBox3.Size = New System.Drawing.Size(70, 22)
        Me.GroupBox1.Controls.Add(Me.ComboBox3)
        '
        'Label9
        '
        Me.Label9.Name = "Label9"
        Me.Label9.Location = New System.Drawing.Point(10, 58)
        Me.Label9.Size = New System.Drawing.Size(90, 18)
        Me.Label9.Text = "Nombre"
        Me.GroupBox1.Controls.Add(Me.Label9)
        '
        'TextBox4
        '
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Location = New System.Drawing.Point(100, 55)
        Me.TextBox4.Size = New System.Drawing.Size(300, 22)
        Me.GroupBox1.Controls.Add(Me.TextBox4)
        '
        'Label10
        '
        Me.Label10.Name = "Label10"
        Me.Label10.Location = New System.Drawing.Point(10, 88)
        Me.Label10.Size = New System.Drawing.Size(90, 18)
        Me.Label10.Text = "Tabla"
        Me.GroupBox1.Controls.Add(Me.Label10)
        '
        'ComboBox4
        '
        Me.ComboBox4.Name = "ComboBox4"
        Me.ComboBox4.Location = New System.Drawing.Point(100, 85)
        Me.ComboBox4.Size = New System.Drawing.Size(70, 22)
        Me.GroupBox1.Controls.Add(Me.ComboBox4)
        '
        'Label14
        '
        Me.Label14.Name = "Label14"
        Me.Label14.Location = New System.Drawing.Point(180, 88)
        Me.Label14.Size = New System.Drawing.Size(220, 18)
        Me.GroupBox1.Controls.Add(Me.Label14)
        '
        'Label11
        '
        Me.Label11.Name = "Label11"
        Me.Label11.Location = New System.Drawing.Point(10, 118)
        Me.Label11.Size = New System.Drawing.Size(90, 18)
        Me.Label11.Text = "Teléfono 1"
        Me.GroupBox1.Controls.Add(Me.Label11)
        '
        'TextBox5
        '
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Location = New System.Drawing.Point(100, 115)
        Me.TextBox5.Size = New System.Drawing.Size(200, 22)
        Me.GroupBox1.Controls.Add(Me.TextBox5)
        '
        'Label12
        '
        Me.Label12.Name = "Label12"
        Me.Label12.Location = New System.Drawing.Point(10, 148)
        Me.Label12.Size = New System.Drawing.Size(90, 18)
        Me.Label12.Text = "Teléfono 2"
        Me.GroupBox1.Controls.Add(Me.Label12)
        '
        'TextBox6
        '
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Location = New System.Drawing.Point(100, 145)
        Me.TextBox6.Size = New System.Drawing.Size(200, 22)
        Me.GroupBox1.Controls.Add(Me.TextBox6)
        '
        'Label13
        '
        Me.Label13.Name = "Label13"
        Me.Label13.Location = New System.Drawing.Point(10, 178)
        Me.Label13.Size = New System.Drawing.Size(90, 18)
        Me.Label13.Text = "Teléfono 3"
        Me.GroupBox1.Controls.Add(Me.Label13)
        '
        'TextBox7
        '
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Location = New System.Drawing.Point(100, 175)
        Me.TextBox7.Size = New System.Drawing.Size(200, 22)
        Me.GroupBox1.Controls.Add(Me.TextBox7)
        '
        'GroupBox5
        '
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Location = New System.Drawing.Point(10, 205)
        Me.GroupBox5.Size = New System.Drawing.Size(435, 55)
        Me.GroupBox1.Controls.Add(Me.GroupBox5)
        '
        'CheckBox1
        '
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Location = New System.Drawing.Point(10, 22)
        Me.CheckBox1.Size = New System.Drawing.Size(90, 20)
        Me.CheckBox1.Text = "Auto Test"
        Me.GroupBox5.Controls.Add(Me.CheckBox1)
        '
        'DateTimePicker1
        '
        Me.DateTimePicker1.Name = "DateTimePicker1"
        Me.DateTimePicker1.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.DateTimePicker1.ShowUpDown = True
        Me.DateTimePicker1.Location = New System.Drawing.Point(105, 20)
        Me.DateTimePicker1.Size = New System.Drawing.Size(100, 22)
        Me.GroupBox5.Controls.Add(Me.DateTimePicker1)
        '
        'CheckBox2
        '
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Location = New System.Drawing.Point(215, 22)
        Me.CheckBox2.Size = New System.Drawing.Size(100, 20)
        Me.CheckBox2.Text = "Sincrónico"
        Me.GroupBox5.Controls.Add(Me.CheckBox2)
        '
        'Button13
        '
        Me.Button13.Name = "Button13"
        Me.Button13.Location = New System.Drawing.Point(320, 18)
        Me.Button13.Size = New System.Drawing.Size(105, 26)
        Me.Button13.Text = "Aplicar a..."
        Me.GroupBox5.Controls.Add(Me.Button13)
        '
        'Label27
        '
        Me.Label27.Name = "Label27"
        Me.Label27.Location = New System.Drawing.Point(10, 278)
        Me.Label27.Size = New System.Drawing.Size(90, 18)
        Me.Label27.Text = "Inactividad"
        Me.GroupBox1.Controls.Add(Me.Label27)
        '
        'ComboBox5
        '
        Me.ComboBox5.Name = "ComboBox5"
        Me.ComboBox5.Location = New System.Drawing.Point(100, 275)
        Me.ComboBox5.Size = New System.Drawing.Size(50, 22)
        Me.GroupBox1.Controls.Add(Me.ComboBox5)
        '
        'Label30
        '
        Me.Label30.Name = "Label30"
        Me.Label30.Location = New System.Drawing.Point(155, 278)
        Me.Label30.Size = New System.Drawing.Size(40, 18)
        Me.Label30.Text = "Días"
        Me.GroupBox1.Controls.Add(Me.Label30)
        '
        'Button9
        '
        Me.Button9.Name = "Button9"
        Me.Button9.Location = New System.Drawing.Point(200, 272)
        Me.Button9.Size = New System.Drawing.Size(120, 26)
        Me.Button9.Text = "Notificaciones"
        Me.GroupBox1.Controls.Add(Me.Button9)
        '
        'CheckBox4
        '
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Location = New System.Drawing.Point(10, 310)
        Me.CheckBox4.Size = New System.Drawing.Size(200, 20)
        Me.CheckBox4.Text = "Control Retorno Apertura"
        Me.GroupBox1.Controls.Add(Me.CheckBox4)
        '
        'CheckBox3
        '
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Location = New System.Drawing.Point(215, 310)
        Me.CheckBox3.Size = New System.Drawing.Size(220, 20)
        Me.CheckBox3.Text = "No Llamar en Aperturas"
        Me.GroupBox1.Controls.Add(Me.CheckBox3)
        '
        'Button4
        '
        Me.Button4.Name = "Button4"
        Me.Button4.Location = New System.Drawing.Point(10, 345)
        Me.Button4.Size = New System.Drawing.Size(90, 28)
        Me.Button4.Text = "Guardar"
        Me.GroupBox1.Controls.Add(Me.Button4)
        '
        'Button5
        '
        Me.Button5.Name = "Button5"
        Me.Button5.Location = New System.Drawing.Point(110, 345)
        Me.Button5.Size = New System.Drawing.Size(90, 28)
        Me.Button5.Text = "Eliminar"
        Me.GroupBox1.Controls.Add(Me.Button5)
        '
        'Button11
        '
        Me.Button11.Name = "Button11"
        Me.Button11.Location = New System.Drawing.Point(210, 345)
        Me.Button11.Size = New System.Drawing.Size(90, 28)
        Me.Button11.Text = "Historia"
        Me.GroupBox1.Controls.Add(Me.Button11)
        '
        'Button1
        '
        Me.Button1.Name = "Button1"
        Me.Button1.Location = New System.Drawing.Point(10, 385)
        Me.Button1.Size = New System.Drawing.Size(90, 28)
        Me.Button1.Text = "Horario"
        Me.GroupBox1.Controls.Add(Me.Button1)
        '
        'Button2
        '
        Me.Button2.Name = "Button2"
        Me.Button2.Location = New System.Drawing.Point(110, 385)
        Me.Button2.Size = New System.Drawing.Size(90, 28)
        Me.Button2.Text = "Usuarios"
        Me.GroupBox1.Controls.Add(Me.Button2)
        '
        'Button3
        '
        Me.Button3.Name = "Button3"
        Me.Button3.Location = New System.Drawing.Point(210, 385)
        Me.Button3.Size = New System.Drawing.Size(90, 28)
        Me.Button3.Text = "Zonas"
        Me.GroupBox1.Controls.Add(Me.Button3)
        '
        'frm_client
        '
        Me.ClientSize = New System.Drawing.Size(895, 590)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Datos del Cliente"
        Me.Name = "frm_client"
    End Sub

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents SalirToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FotosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecordatoriosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CámarasIPToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox

    Dim lengua As New lenguaje
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_usr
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
        Me.CopiarUsuariosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox7 = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TextBox8 = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TextBox9 = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button9 = New System.Windows.Forms.Button()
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
        'CopiarUsuariosToolStripMenuItem
        '
        Me.CopiarUsuariosToolStripMenuItem.Name = "CopiarUsuariosToolStripMenuItem"
        Me.CopiarUsuariosToolStripMenuItem.Text = "Copiar Usuarios"
        Me.MenuStrip1.Items.Add(Me.CopiarUsuariosToolStripMenuItem)
        '
        'Label1
        '
        Me.Label1.Name = "Label1"
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Location = New System.Drawing.Point(12, 35)
        Me.Label1.Size = New System.Drawing.Size(60, 22)
        Me.Controls.Add(Me.Label1)
        '
        'Label2
        '
        Me.Label2.Name = "Label2"
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label2.Location = New System.Drawing.Point(80, 35)
        Me.Label2.Size = New System.Drawing.Size(330, 22)
        Me.Controls.Add(Me.Label2)
        '
        'Label4
        '
        Me.Label4.Name = "Label4"
        Me.Label4.Location = New System.Drawing.Point(12, 70)
        Me.Label4.Size = New System.Drawing.Size(110, 18)
        Me.Label4.Text = "Número"
        Me.Controls.Add(Me.Label4)
        '
        'ComboBox1
        '
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Location = New System.Drawing.Point(130, 67)
        Me.ComboBox1.Size = New System.Drawing.Size(80, 22)
        Me.Controls.Add(Me.ComboBox1)
        '
        'Label5
        '
        Me.Label5.Name = "Label5"
        Me.Label5.Location = New System.Drawing.Point(12, 100)
        Me.Label5.Size = New System.Drawing.Size(110, 18)
        Me.Label5.Text = "Nombre"
        Me.Controls.Add(Me.Label5)
        '
        'TextBox1
        '
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Location = New System.Drawing.Point(130, 97)
        Me.TextBox1.Size = New System.Drawing.Size(280, 22)
        Me.Controls.Add(Me.TextBox1)
        '
        'Label6
        '
        Me.Label6.Name = "Label6"
        Me.Label6.Location = New System.Drawing.Point(12, 130)
        Me.Label6.Size = New System.Drawing.Size(110, 18)
        Me.Label6.Text = "Dirección"
        Me.Controls.Add(Me.Label6)
        '
        'TextBox2
        '
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Location = New System.Drawing.Point(130, 127)
        Me.TextBox2.Size = New System.Drawing.Size(280, 22)
        Me.Controls.Add(Me.TextBox2)
        '
        'Label7
        '
        Me.Label7.Name = "Label7"
        Me.Label7.Location = New System.Drawing.Point(12, 160)
        Me.Label7.Size = New System.Drawing.Size(110, 18)
        Me.Label7.Text = "Teléfono 1"
        Me.Controls.Add(Me.Label7)
        '
        'TextBox3
        '
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Location = New System.Drawing.Point(130, 157)
        Me.TextBox3.Size = New System.Drawing.Size(280, 22)
        Me.Controls.Add(Me.TextBox3)
        '
        'Label8
        '
        Me.Label8.Name = "Label8"
        Me.Label8.Location = New System.Drawing.Point(12, 190)
        Me.Label8.Size = New System.Drawing.Size(110, 18)
        Me.Label8.Text = "Título Teléfono 1"
        Me.Controls.Add(Me.Label8)
        '
        'TextBox4
        '
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Location = New System.Drawing.Point(130, 187)
        Me.TextBox4.Size = New System.Drawing.Size(280, 22)
        Me.Controls.Add(Me.TextBox4)
        '
        'Label9
        '
        Me.Label9.Name = "Label9"
        Me.Label9.Location = New System.Drawing.Point(12, 220)
        Me.Label9.Size = New System.Drawing.Size(110, 18)
        Me.Label9.Text = "Teléfono 2"
        Me.Controls.Add(Me.Label9)
        '
        'TextBox5
        '
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Location = New System.Drawing.Point(130, 217)
        Me.TextBox5.Size = New System.Drawing.Size(280, 22)
        Me.Controls.Add(Me.TextBox5)
        '
        'Label10
        '
        Me.Label10.Name = "Label10"
        Me.Label10.Location = New System.Drawing.Point(12, 250)
        Me.Label10.Size = New System.Drawing.Size(110, 18)
        Me.Label10.Text = "Título Teléfono 2"
        Me.Controls.Add(Me.Label10)
        '
        'TextBox6
        '
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Location = New System.Drawing.Point(130, 247)
        Me.TextBox6.Size = New System.Drawing.Size(280, 22)
        Me.Controls.Add(Me.TextBox6)
        '
        'Label3
        '
        Me.Label3.Name = "Label3"
        Me.Label3.Location = New System.Drawing.Point(12, 280)
        Me.Label3.Size = New System.Drawing.Size(110, 18)
        Me.Label3.Text = "Cargo"
        Me.Controls.Add(Me.Label3)
        '
        'TextBox7
        '
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Location = New System.Drawing.Point(130, 277)
        Me.TextBox7.Size = New System.Drawing.Size(280, 22)
        Me.Controls.Add(Me.TextBox7)
        '
        'Label12
        '
        Me.Label12.Name = "Label12"
        Me.Label12.Location = New System.Drawing.Point(12, 310)
        Me.Label12.Size = New System.Drawing.Size(110, 18)
        Me.Label12.Text = "Clave"
        Me.Controls.Add(Me.Label12)
        '
        'TextBox8
        '
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Location = New System.Drawing.Point(130, 307)
        Me.TextBox8.Size = New System.Drawing.Size(280, 22)
        Me.Controls.Add(Me.TextBox8)
        '
        'Label11
        '
        Me.Label11.Name = "Label11"
        Me.Label11.Location = New System.Drawing.Point(12, 340)
        Me.Label11.Size = New System.Drawing.Size(110, 18)
        Me.Label11.Text = "Palabra Clave"
        Me.Controls.Add(Me.Label11)
        '
        'TextBox9
        '
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Location = New System.Drawing.Point(130, 337)
        Me.TextBox9.Size = New System.Drawing.Size(280, 22)
        Me.Controls.Add(Me.TextBox9)
        '
        'Button1
        '
        Me.Button1.Name = "Button1"
        Me.Button1.Location = New System.Drawing.Point(12, 375)
        Me.Button1.Size = New System.Drawing.Size(90, 28)
        Me.Button1.Text = "Guardar"
        Me.Controls.Add(Me.Button1)
        '
        'Button2
        '
        Me.Button2.Name = "Button2"
        Me.Button2.Location = New System.Drawing.Point(112, 375)
        Me.Button2.Size = New System.Drawing.Size(90, 28)
        Me.Button2.Text = "Eliminar"
        Me.Controls.Add(Me.Button2)
        '
        'Button9
        '
        Me.Button9.Name = "Button9"
        Me.Button9.Location = New System.Drawing.Point(212, 375)
        Me.Button9.Size = New System.Drawing.Size(90, 28)
        Me.Button9.Text = "Aplicar a..."
        Me.Controls.Add(Me.Button9)
        '
        'frm_usr
        '
        Me.ClientSize = New System.Drawing.Size(425, 415)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Usuarios"
        Me.Name = "frm_usr"
    End Sub

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents SalirToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopiarUsuariosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents TextBox8 As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button9 As System.Windows.Forms.Button
End Class

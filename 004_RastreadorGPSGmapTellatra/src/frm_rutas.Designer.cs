using System;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace Rastreador_GPS_Gmap_Tellatra
{
    [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public partial class Frm_rutas : System.Windows.Forms.Form
    {
        private System.ComponentModel.IContainer components;

        internal virtual System.Windows.Forms.MenuStrip MenuStrip1
        {
            get
            {
                return _MenuStrip1;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _MenuStrip1 = value;
            }
        }
        private System.Windows.Forms.MenuStrip _MenuStrip1;
        internal virtual System.Windows.Forms.ToolStripMenuItem SalirToolStripMenuItem
        {
            get
            {
                return _SalirToolStripMenuItem;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler _SalirToolStripMenuItem_ClickEventHandler = new EventHandler(SalirToolStripMenuItem_Click);
                if (_SalirToolStripMenuItem != null)
                {
                    _SalirToolStripMenuItem.Click -= _SalirToolStripMenuItem_ClickEventHandler;
                }

                _SalirToolStripMenuItem = value;
                if (_SalirToolStripMenuItem != null)
                {
                    _SalirToolStripMenuItem.Click += _SalirToolStripMenuItem_ClickEventHandler;
                }
            }
        }
        private System.Windows.Forms.ToolStripMenuItem _SalirToolStripMenuItem;
        internal virtual System.Windows.Forms.Button Button1
        {
            get
            {
                return _Button1;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler _Button1_ClickEventHandler = new EventHandler(Button1_Click);
                if (_Button1 != null)
                {
                    _Button1.Click -= _Button1_ClickEventHandler;
                }

                _Button1 = value;
                if (_Button1 != null)
                {
                    _Button1.Click += _Button1_ClickEventHandler;
                }
            }
        }
        private System.Windows.Forms.Button _Button1;
        internal virtual System.Windows.Forms.TextBox TextBox1
        {
            get
            {
                return _TextBox1;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                KeyPressEventHandler _TextBox1_KeyPressEventHandler = new KeyPressEventHandler(TextBox1_KeyPress);
                if (_TextBox1 != null)
                {
                    _TextBox1.KeyPress -= _TextBox1_KeyPressEventHandler;
                }

                _TextBox1 = value;
                if (_TextBox1 != null)
                {
                    _TextBox1.KeyPress += _TextBox1_KeyPressEventHandler;
                }
            }
        }
        private System.Windows.Forms.TextBox _TextBox1;
        internal virtual System.Windows.Forms.TextBox TextBox2
        {
            get
            {
                return _TextBox2;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                KeyPressEventHandler _TextBox2_KeyPressEventHandler = new KeyPressEventHandler(TextBox2_KeyPress);
                if (_TextBox2 != null)
                {
                    _TextBox2.KeyPress -= _TextBox2_KeyPressEventHandler;
                }

                _TextBox2 = value;
                if (_TextBox2 != null)
                {
                    _TextBox2.KeyPress += _TextBox2_KeyPressEventHandler;
                }
            }
        }
        private System.Windows.Forms.TextBox _TextBox2;
        internal virtual System.Windows.Forms.Label Label1
        {
            get
            {
                return _Label1;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _Label1 = value;
            }
        }
        private System.Windows.Forms.Label _Label1;
        internal virtual System.Windows.Forms.Label Label2
        {
            get
            {
                return _Label2;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _Label2 = value;
            }
        }
        private System.Windows.Forms.Label _Label2;
        internal virtual System.Windows.Forms.ListView ListView1
        {
            get
            {
                return _ListView1;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _ListView1 = value;
            }
        }
        private System.Windows.Forms.ListView _ListView1;
        internal virtual System.Windows.Forms.Button Button2
        {
            get
            {
                return _Button2;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler _Button2_ClickEventHandler = new EventHandler(Button2_Click);
                if (_Button2 != null)
                {
                    _Button2.Click -= _Button2_ClickEventHandler;
                }

                _Button2 = value;
                if (_Button2 != null)
                {
                    _Button2.Click += _Button2_ClickEventHandler;
                }
            }
        }
        private System.Windows.Forms.Button _Button2;
        internal virtual System.Windows.Forms.ColumnHeader ColumnHeader1
        {
            get
            {
                return _ColumnHeader1;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _ColumnHeader1 = value;
            }
        }
        private System.Windows.Forms.ColumnHeader _ColumnHeader1;
        internal virtual System.Windows.Forms.ColumnHeader ColumnHeader2
        {
            get
            {
                return _ColumnHeader2;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _ColumnHeader2 = value;
            }
        }
        private System.Windows.Forms.ColumnHeader _ColumnHeader2;
        internal virtual System.Windows.Forms.ColumnHeader ColumnHeader3
        {
            get
            {
                return _ColumnHeader3;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _ColumnHeader3 = value;
            }
        }
        private System.Windows.Forms.ColumnHeader _ColumnHeader3;
        internal virtual System.Windows.Forms.Button Button3
        {
            get
            {
                return _Button3;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler _Button3_ClickEventHandler = new EventHandler(Button3_Click);
                if (_Button3 != null)
                {
                    _Button3.Click -= _Button3_ClickEventHandler;
                }

                _Button3 = value;
                if (_Button3 != null)
                {
                    _Button3.Click += _Button3_ClickEventHandler;
                }
            }
        }
        private System.Windows.Forms.Button _Button3;
        public Frm_rutas()
        {
            Load += new EventHandler(Frm_rutas_Load);
            FormClosed += new FormClosedEventHandler(Frm_rutas_FormClosed);
            lengua = new lenguaje();
            InitializeComponent();
        }

        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            MenuStrip1 = new System.Windows.Forms.MenuStrip();
            SalirToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            Button1 = new System.Windows.Forms.Button();
            TextBox1 = new System.Windows.Forms.TextBox();
            TextBox2 = new System.Windows.Forms.TextBox();
            Label1 = new System.Windows.Forms.Label();
            Label2 = new System.Windows.Forms.Label();
            ListView1 = new System.Windows.Forms.ListView();
            ColumnHeader1 = new System.Windows.Forms.ColumnHeader();
            ColumnHeader2 = new System.Windows.Forms.ColumnHeader();
            ColumnHeader3 = new System.Windows.Forms.ColumnHeader();
            Button2 = new System.Windows.Forms.Button();
            Button3 = new System.Windows.Forms.Button();
            MenuStrip1.SuspendLayout();
            SuspendLayout();
            // 
            // MenuStrip1
            // 
            MenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { SalirToolStripMenuItem });
            MenuStrip1.Location = new System.Drawing.Point(0, 0);
            MenuStrip1.Name = "MenuStrip1";
            MenuStrip1.Size = new System.Drawing.Size(684, 24);
            MenuStrip1.TabIndex = 4;
            MenuStrip1.Text = "MenuStrip1";
            // 
            // SalirToolStripMenuItem
            // 
            SalirToolStripMenuItem.Name = "SalirToolStripMenuItem";
            SalirToolStripMenuItem.Size = new System.Drawing.Size(41, 20);
            SalirToolStripMenuItem.Text = "Salir";
            // 
            // Button1
            // 
            Button1.Location = new System.Drawing.Point(81, 91);
            Button1.Name = "Button1";
            Button1.Size = new System.Drawing.Size(62, 28);
            Button1.TabIndex = 5;
            Button1.Text = "Agregar";
            Button1.UseVisualStyleBackColor = true;
            // 
            // TextBox1
            // 
            TextBox1.Location = new System.Drawing.Point(81, 39);
            TextBox1.Name = "TextBox1";
            TextBox1.Size = new System.Drawing.Size(324, 20);
            TextBox1.TabIndex = 6;
            // 
            // TextBox2
            // 
            TextBox2.Location = new System.Drawing.Point(81, 65);
            TextBox2.Name = "TextBox2";
            TextBox2.Size = new System.Drawing.Size(493, 20);
            TextBox2.TabIndex = 7;
            // 
            // Label1
            // 
            Label1.AutoSize = true;
            Label1.Location = new System.Drawing.Point(12, 46);
            Label1.Name = "Label1";
            Label1.Size = new System.Drawing.Size(44, 13);
            Label1.TabIndex = 8;
            Label1.Text = "Nombre";
            // 
            // Label2
            // 
            Label2.AutoSize = true;
            Label2.Location = new System.Drawing.Point(12, 72);
            Label2.Name = "Label2";
            Label2.Size = new System.Drawing.Size(63, 13);
            Label2.TabIndex = 9;
            Label2.Text = "Descripcion";
            // 
            // ListView1
            // 
            ListView1.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] { ColumnHeader1, ColumnHeader2, ColumnHeader3 });
            ListView1.FullRowSelect = true;
            ListView1.GridLines = true;
            ListView1.LabelWrap = false;
            ListView1.Location = new System.Drawing.Point(0, 125);
            ListView1.MultiSelect = false;
            ListView1.Name = "ListView1";
            ListView1.Size = new System.Drawing.Size(684, 322);
            ListView1.Sorting = System.Windows.Forms.SortOrder.Ascending;
            ListView1.TabIndex = 10;
            ListView1.UseCompatibleStateImageBehavior = false;
            ListView1.View = System.Windows.Forms.View.Details;
            // 
            // ColumnHeader1
            // 
            ColumnHeader1.Text = "ID";
            // 
            // ColumnHeader2
            // 
            ColumnHeader2.Text = "Nombre";
            ColumnHeader2.Width = 250;
            // 
            // ColumnHeader3
            // 
            ColumnHeader3.Text = "Descripcion";
            ColumnHeader3.Width = 600;
            // 
            // Button2
            // 
            Button2.Location = new System.Drawing.Point(149, 91);
            Button2.Name = "Button2";
            Button2.Size = new System.Drawing.Size(57, 28);
            Button2.TabIndex = 11;
            Button2.Text = "Eliminar";
            Button2.UseVisualStyleBackColor = true;
            // 
            // Button3
            // 
            Button3.Location = new System.Drawing.Point(615, 91);
            Button3.Name = "Button3";
            Button3.Size = new System.Drawing.Size(57, 28);
            Button3.TabIndex = 12;
            Button3.Text = "Asignar";
            Button3.UseVisualStyleBackColor = true;
            // 
            // Frm_rutas
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6.0f, 13.0f);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(684, 447);
            ControlBox = false;
            Controls.Add(Button3);
            Controls.Add(Button2);
            Controls.Add(ListView1);
            Controls.Add(Label2);
            Controls.Add(Label1);
            Controls.Add(TextBox2);
            Controls.Add(TextBox1);
            Controls.Add(Button1);
            Controls.Add(MenuStrip1);
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "Frm_rutas";
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            Text = "Agregar";
            MenuStrip1.ResumeLayout(false);
            MenuStrip1.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }

        private ADODB.Recordset rst_rutas;
        private lenguaje lengua;
    }
}

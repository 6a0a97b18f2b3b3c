using Microsoft.VisualBasic;
using System;
using Microsoft.VisualBasic.CompilerServices;
using System.Windows.Forms;
using Rastreador_GPS_Gmap_Tellatra.My;
using GMap.NET.WindowsForms.Markers;
using GMap.NET.WindowsForms;
using GMap.NET;

namespace Rastreador_GPS_Gmap_Tellatra
{
    public partial class Frm_rutas
    {
        /// <summary>
        /// Runs once per form load. Clears both inputs and opens the routes recordset that every
        /// later refresh requeries. If the open fails, the message box shows and the form stays up
        /// without a recordset.
        /// </summary>
        private void Frm_rutas_Load(object sender, EventArgs e)
        {
            try
            {
                lengua.lgj_frm_rutas();

                TextBox1.Text = "";
                TextBox2.Text = "";

                rst_rutas = new ADODB.RecordsetClass();
                rst_rutas.Open("select * from rutas", Module1.dbs, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1);

                acti_lv1();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;
                Interaction.MsgBox(ex2.Message, MsgBoxStyle.OkOnly, null);
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Rebuilds the list from scratch. Column 0 holds id, column 1 holds nombre and column 2
        /// holds descripcion. The other handlers read FocusedItem.Text and SubItems[1] by these
        /// positions.
        /// </summary>
        private void acti_lv1()
        {
            try
            {
                ListView1.Items.Clear();

                // Requery rereads the table, so rows added or deleted through Module1.dbs.Execute
                // show up. Without it the static cursor would keep showing the rows as they were
                // when it was opened.
                rst_rutas.Requery(-1);

                while (!(rst_rutas.EOF))
                {
                    ListViewItem lvi1 = ListView1.Items.Add(rst_rutas.Fields["id"].Value.ToString());
                    // The string passed to Add is overwritten at once by Text, so the visible
                    // value is always the database field.
                    lvi1.SubItems.Add(Conversions.ToString(1)).Text = rst_rutas.Fields["nombre"].Value.ToString();
                    lvi1.SubItems.Add(Conversions.ToString(2)).Text = rst_rutas.Fields["descripcion"].Value.ToString();

                    rst_rutas.MoveNext();
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;
                Interaction.MsgBox(ex2.Message, MsgBoxStyle.OkOnly);
                Information.Err().Clear();
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Accepts letters, digits, control keys such as backspace, separators and punctuation.
        /// Lowercase letters are turned to uppercase as they are typed. Any other character, such
        /// as a symbol, is swallowed.
        /// </summary>
        private void TextBox1_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (char.IsLetterOrDigit(e.KeyChar))
            {
                e.Handled = false;
                if (char.IsLower(e.KeyChar))
                {
                    e.KeyChar = Strings.UCase(e.KeyChar);
                    return;
                }
            }
            else
            {
                if (char.IsControl(e.KeyChar))
                {
                    e.Handled = false;
                    return;
                }
                if (char.IsSeparator(e.KeyChar))
                {
                    e.Handled = false;
                    return;
                }
                if (char.IsPunctuation(e.KeyChar))
                {
                    // e.Handled is false on entry, so this comparison is true for every
                    // punctuation character except the single quote. As written, the only
                    // punctuation that gets through is the single quote.
                    if (e.Handled == !(e.KeyChar == '\''))
                    {
                        e.Handled = true;
                        return;
                    }
                    if (e.Handled == !(e.KeyChar == '"'))
                    {
                        e.Handled = true;
                        return;
                    }
                    e.Handled = false;
                    return;
                }
                e.Handled = true;
            }
            return;
        }

        /// <summary>
        /// Same filter as TextBox1_KeyPress, applied to the description field.
        /// </summary>
        private void TextBox2_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (char.IsLetterOrDigit(e.KeyChar))
            {
                e.Handled = false;
                if (char.IsLower(e.KeyChar))
                {
                    e.KeyChar = Strings.UCase(e.KeyChar);
                    return;
                }
            }
            else
            {
                if (char.IsControl(e.KeyChar))
                {
                    e.Handled = false;
                    return;
                }
                if (char.IsSeparator(e.KeyChar))
                {
                    e.Handled = false;
                    return;
                }
                if (char.IsPunctuation(e.KeyChar))
                {
                    if (e.Handled == !(e.KeyChar == '\''))
                    {
                        e.Handled = true;
                        return;
                    }
                    if (e.Handled == !(e.KeyChar == '"'))
                    {
                        e.Handled = true;
                        return;
                    }
                    e.Handled = false;
                    return;
                }
                e.Handled = true;
            }
            return;
        }

        private void Frm_rutas_FormClosed(object sender, FormClosedEventArgs e)
        {
            try
            {
                // The recordset is null if the form never finished loading, so this check keeps
                // Close from being called on nothing. A State above zero means the recordset is
                // open.
                if (!((rst_rutas) == null))
                {
                    if (rst_rutas.State > 0)
                    {
                        rst_rutas.Close();
                    }
                    rst_rutas = null;
                }
                // Reloads a combo box on the devices form, so a route added or deleted here shows
                // there after this form closes.
                My.MyProject.Forms.Frm_dispositivos.carga_cb1();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;
                Interaction.MsgBox(ex2.Message, MsgBoxStyle.OkOnly);
                Information.Err().Clear();
                ProjectData.ClearProjectError();
            }
        }

        private void Button3_Click(object sender, EventArgs e)
        {
            try
            {
                if (ListView1.Items.Count > 0)
                {
                    if (ListView1.SelectedItems.Count > 0)
                    {
                        // Passes the focused row's id and name. MultiSelect is off, so the focused
                        // row is normally the selected one.
                        My.MyProject.Forms.frm_aplicar_horarios.cargar_evento(ListView1.FocusedItem.Text, ListView1.FocusedItem.SubItems[1].Text);

                        My.MyProject.Forms.frm_aplicar_horarios.TopLevel = true;
                        My.MyProject.Forms.frm_aplicar_horarios.ShowDialog();
                    }
                    else
                    {
                        if (Operators.CompareString(Module1.idioma, "English", false) == 0)
                        {
                            Interaction.MsgBox("Select Item", MsgBoxStyle.OkOnly, null);
                        }
                        else
                        {
                            Interaction.MsgBox("Elija Registro", MsgBoxStyle.OkOnly, null);
                        }
                    }
                }
                else
                {
                    if (Operators.CompareString(Module1.idioma, "English", false) == 0)
                    {
                        Interaction.MsgBox("No Items", MsgBoxStyle.OkOnly, null);
                    }
                    else
                    {
                        Interaction.MsgBox("Sin Registros", MsgBoxStyle.OkOnly, null);
                    }
                }
            }
            catch (Exception ex)
            {
                // Errors here are cleared without any message, unlike the other handlers, which
                // show the exception text.
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;
                Information.Err().Clear();
                ProjectData.ClearProjectError();
            }
        }

        private void Button1_Click(object sender, EventArgs e)
        {
            try
            {
                // Both fields are required. A value of only spaces still counts as filled.
                if ((Operators.CompareString(TextBox1.Text, "", false) != 0) & (Operators.CompareString(TextBox2.Text, "", false) != 0))
                {
                    // Doubling each single quote keeps the quote inside the SQL string literal.
                    // For example, O'HARA becomes O''HARA.
                    string nombre = TextBox1.Text.Replace("'", "''");
                    string descripcion = TextBox2.Text.Replace("'", "''");
                    ADODB.Recordset rec_de = new ADODB.RecordsetClass();
                    rec_de.Open("select nombre from rutas where nombre = '" + nombre + "'", Module1.dbs, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1);

                    // EOF on the lookup means no route has this name yet. The name match follows
                    // the database's own comparison rules.
                    if (rec_de.EOF == true)
                    {
                        object recordsAffected;
                        Module1.dbs.Execute("insert into rutas (nombre,descripcion) values ('" + nombre + "','" + descripcion + "')", out recordsAffected, -1);
                    }
                    else
                    {
                        if (Operators.CompareString(Module1.idioma, "English", false) == 0)
                        {
                            Interaction.MsgBox("The Entered Route Already Exists ", MsgBoxStyle.OkOnly, null);
                        }
                        else
                        {
                            Interaction.MsgBox("La Ruta Ingresada ya Existe", MsgBoxStyle.OkOnly, null);
                        }
                    }
                    // The inputs are cleared and the list is refreshed whether or not the insert
                    // happened.
                    rec_de.Close();
                    rec_de = null;
                    TextBox1.Text = "";
                    TextBox2.Text = "";
                    acti_lv1();
                }
                else
                {
                    if (Operators.CompareString(Module1.idioma, "English", false) == 0)
                    {
                        Interaction.MsgBox("You must fill out the required fields", MsgBoxStyle.OkOnly, null);
                    }
                    else
                    {
                        Interaction.MsgBox("Debe llenar los campos Obligatorios", MsgBoxStyle.OkOnly, null);
                    }
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;
                Interaction.MsgBox(ex2.Message, MsgBoxStyle.OkOnly, null);
                Information.Err().Clear();
                ProjectData.ClearProjectError();
            }
        }

        private void Button2_Click(object sender, EventArgs e)
        {
            try
            {
                // When the list is empty, nothing happens and no message is shown.
                if (ListView1.Items.Count > 0)
                {
                    if (ListView1.SelectedItems.Count > 0)
                    {
                        string a1;
                        if (Operators.CompareString(Module1.idioma, "English", false) == 0)
                        {
                            a1 = Conversions.ToString(Interaction.MsgBox("You Want to Delete Register", MsgBoxStyle.YesNo, "Delete Zone"));
                        }
                        else
                        {
                            a1 = Conversions.ToString(Interaction.MsgBox("Desea Eliminar el Registro", MsgBoxStyle.YesNo, "Borrar Zona"));
                        }
                        // MsgBox returns 6 for Yes. The result goes through a string to a double
                        // before the comparison.
                        if (Conversions.ToDouble(a1) == 6)
                        {
                            object recordsAffected;
                            // The id is sent as a quoted string literal, with any quotes doubled,
                            // and the database compares it against the id column.
                            Module1.dbs.Execute("delete from rutas where id = '" + ListView1.FocusedItem.Text.Replace("'", "''") + "'", out recordsAffected, -1);
                        }

                        // The list is refreshed after either answer, Yes or No.
                        TextBox1.Text = "";
                        TextBox2.Text = "";
                        acti_lv1();
                    }
                    else
                    {
                        if (Operators.CompareString(Module1.idioma, "English", false) == 0)
                        {
                            Interaction.MsgBox("Choose a record to delete", MsgBoxStyle.OkOnly, null);
                        }
                        else
                        {
                            Interaction.MsgBox("Elija un registro para eliminar", MsgBoxStyle.OkOnly, null);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;
                Interaction.MsgBox(ex2.Message, MsgBoxStyle.OkOnly, null);
                Information.Err().Clear();
                ProjectData.ClearProjectError();
            }
        }

        private void SalirToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Close();
        }
    }
}

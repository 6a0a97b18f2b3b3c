' Edits one maintenance record, keyed by the id in estado. It loads the record's fields, the panel
' data for its account, its operator log and its zones for a chosen partition. Edits are written
' back at once: each Leave or CheckedChanged handler calls graba_datos, and the cargar flag stops
' those writes while carga_ctr fills the controls. carga_db and cargar_estado must both run before
' the form loads, because Load reads estado and every record query uses db_mantenimiento.
' actualizar_zonas compares the record's zones with the zonas rows reached through dbs and stores
' a correction text for each added, deleted or renamed zone. Every SQL statement is built by
' crear_comando, which binds each value as a positional text parameter.
Imports ADODB

Public Class Frm_mantenimiento
    ''' <summary>
    ''' Id of the registros row being edited. The value 0 means no record, so Load skips carga_ctr.
    ''' The same id is written as id_cli on this record's zonas rows and used in their queries, and
    ''' it is the key in graba_datos.
    ''' </summary>
    Dim estado As Integer = 0
    ''' <summary>
    ''' Connection set by carga_db for the registros, log_opr and zonas statements of this record.
    ''' Technicians, operators, panel, partitions and the reference zonas rows are read through dbs
    ''' instead.
    ''' </summary>
    Dim db_mantenimiento As Connection
    ''' <summary>
    ''' While True, graba_datos returns without writing. carga_ctr sets it during a load and clears
    ''' it afterwards, and limpia_crt clears it. It is Friend, so other forms can set it too.
    ''' </summary>
    Friend cargar As Boolean = False
    ''' <summary>
    ''' Must be called before the form is shown, since Frm_mantenimiento_Load reads estado to decide
    ''' whether to load a record.
    ''' </summary>
    Friend Sub cargar_estado(ByVal estado_man As Integer)
        estado = estado_man
    End Sub
    ''' <summary>
    ''' Builds an unexecuted text command with one adVarChar input parameter per value, bound to the
    ''' ? placeholders in order. Callers either call Execute on it or pass it to Recordset.Open.
    ''' Every value passes through CStr: booleans become "True" or "False" and numbers their digits.
    ''' For example, estado 42 becomes the parameter "42" with size 2.
    ''' </summary>
    Private Function crear_comando(ByVal conexion As Connection, ByVal sql As String, ByVal ParamArray valores() As Object) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = conexion
        cmd.CommandType = CommandTypeEnum.adCmdText
        cmd.CommandText = sql
        ' Binding is positional, so the values must come in the same order as the ? marks in the
        ' SQL text.
        For Each valor As Object In valores
            Dim texto As String = CStr(valor)
            ' A value that converts to Nothing is sent as empty text.
            If texto Is Nothing Then texto = ""
            ' The declared size is the text length but never less than 1. For example, "" gets
            ' size 1 and "abc" gets size 3.
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto)), texto))
        Next
        Return cmd
    End Function
    Private Sub ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click
        ' Passes "mantenimiento" to Frm_tecnicos through carg_var and shows that form modally, so
        ' this handler resumes only after it closes.
        Frm_tecnicos.carg_var("mantenimiento")
        Frm_tecnicos.TopLevel = True
        Frm_tecnicos.ShowDialog()
    End Sub
    ''' <summary>
    ''' Blanks the header and panel labels, sets both dates to today and clears the notes and
    ''' CheckBox1–18, then re-enables saving. CheckBox19 and the combo boxes keep their values.
    ''' </summary>
    Friend Sub limpia_crt()
        Try
            Label19.Text = ""
            Label21.Text = ""
            Label18.Text = ""
            ' Now.ToUniversalTime.ToLocalTime yields the current local time. It is written to Text
            ' as dd/MM/yyyy, and the picker parses that text.
            DateTimePicker1.Text = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
            DateTimePicker2.Text = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
            TextBox2.Text = ""
            CheckBox1.Checked = False
            CheckBox2.Checked = False
            CheckBox3.Checked = False
            CheckBox4.Checked = False
            CheckBox5.Checked = False
            CheckBox6.Checked = False
            CheckBox7.Checked = False
            CheckBox8.Checked = False
            CheckBox9.Checked = False
            CheckBox10.Checked = False
            CheckBox11.Checked = False
            CheckBox12.Checked = False
            CheckBox13.Checked = False
            CheckBox14.Checked = False
            CheckBox15.Checked = False
            CheckBox16.Checked = False
            CheckBox17.Checked = False
            CheckBox18.Checked = False
            Label28.Text = ""
            Label29.Text = ""
            Label31.Text = ""
            Label32.Text = ""
            Label30.Text = ""
            Label34.Text = ""
            ' The unchecks above raise CheckedChanged for CheckBox3–18. If cargar is False at that
            ' point, each one calls graba_datos and writes the cleared state to the record estado.
            cargar = False
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Reads the registros row whose id is estado, copies its fields into the controls, then loads
    ''' the panel for the account it holds. Setting these controls raises their change handlers,
    ''' which graba_datos ignores while cargar is True.
    ''' </summary>
    Private Sub carga_ctr()
        Try
            ' Nothing is saved while the record loads.
            cargar = True
            Dim rs As New Recordset
            ' If no row matches, every control keeps its previous value and no panel is loaded.
            rs.Open(crear_comando(db_mantenimiento, "select * from registros where id = ?", estado), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If rs.EOF = False Then
                Label19.Text = rs.Fields("cuenta").Value.ToString
                Label18.Text = rs.Fields("nombre").Value.ToString
                ' The stored technician text is shown as it is. graba_datos saves ComboBox2.Text,
                ' which for a list pick has the form "nombre - id" built in actualiza_cb2.
                ComboBox2.Text = rs.Fields("tecnico").Value.ToString
                ' The date fields are assigned as text, and the picker parses them. A null field's
                ' ToString is an empty string.
                DateTimePicker1.Text = rs.Fields("fecha_ini").Value.ToString
                DateTimePicker2.Text = rs.Fields("fecha_fin").Value.ToString
                TextBox2.Text = rs.Fields("observaciones").Value.ToString
                ' A null flag shows as unchecked.
                If IsDBNull(rs.Fields("falla_ac_r").Value) = False Then CheckBox3.Checked = CBool(rs.Fields("falla_ac_r").Value) Else CheckBox3.Checked = False
                If IsDBNull(rs.Fields("falla_ac_v").Value) = False Then CheckBox4.Checked = CBool(rs.Fields("falla_ac_v").Value) Else CheckBox4.Checked = False
                If IsDBNull(rs.Fields("falla_bateria_r").Value) = False Then CheckBox5.Checked = CBool(rs.Fields("falla_bateria_r").Value) Else CheckBox5.Checked = False
                If IsDBNull(rs.Fields("falla_bateria_v").Value) = False Then CheckBox6.Checked = CBool(rs.Fields("falla_bateria_v").Value) Else CheckBox6.Checked = False
                If IsDBNull(rs.Fields("eventos_linea_r").Value) = False Then CheckBox7.Checked = CBool(rs.Fields("eventos_linea_r").Value) Else CheckBox7.Checked = False
                If IsDBNull(rs.Fields("eventos_linea_v").Value) = False Then CheckBox8.Checked = CBool(rs.Fields("eventos_linea_v").Value) Else CheckBox8.Checked = False
                If IsDBNull(rs.Fields("eventos_red_r").Value) = False Then CheckBox9.Checked = CBool(rs.Fields("eventos_red_r").Value) Else CheckBox9.Checked = False
                If IsDBNull(rs.Fields("eventos_red_v").Value) = False Then CheckBox10.Checked = CBool(rs.Fields("eventos_red_v").Value) Else CheckBox10.Checked = False
                If IsDBNull(rs.Fields("dls_linea_r").Value) = False Then CheckBox11.Checked = CBool(rs.Fields("dls_linea_r").Value) Else CheckBox11.Checked = False
                If IsDBNull(rs.Fields("dls_linea_v").Value) = False Then CheckBox12.Checked = CBool(rs.Fields("dls_linea_v").Value) Else CheckBox12.Checked = False
                If IsDBNull(rs.Fields("dls_red_r").Value) = False Then CheckBox13.Checked = CBool(rs.Fields("dls_red_r").Value) Else CheckBox13.Checked = False
                If IsDBNull(rs.Fields("dls_red_v").Value) = False Then CheckBox14.Checked = CBool(rs.Fields("dls_red_v").Value) Else CheckBox14.Checked = False
                If IsDBNull(rs.Fields("dialer_r").Value) = False Then CheckBox15.Checked = CBool(rs.Fields("dialer_r").Value) Else CheckBox15.Checked = False
                If IsDBNull(rs.Fields("dialer_v").Value) = False Then CheckBox16.Checked = CBool(rs.Fields("dialer_v").Value) Else CheckBox16.Checked = False
                If IsDBNull(rs.Fields("falla_sirena_r").Value) = False Then CheckBox17.Checked = CBool(rs.Fields("falla_sirena_r").Value) Else CheckBox17.Checked = False
                If IsDBNull(rs.Fields("falla_sirena_v").Value) = False Then CheckBox18.Checked = CBool(rs.Fields("falla_sirena_v").Value) Else CheckBox18.Checked = False
                ' Setting CheckBox19 also runs its handler, which shows DateTimePicker2 only when
                ' the record is marked culminado.
                If IsDBNull(rs.Fields("culminado").Value) = False Then CheckBox19.Checked = CBool(rs.Fields("culminado").Value) Else CheckBox19.Checked = False
                ' Panel labels come from the dbs connection, matched on the account just read into
                ' Label19.
                carga_panel(rs.Fields("cuenta").Value.ToString)
            End If
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
        ' This runs after the Catch as well, so a failed load still re-enables saving.
        cargar = False
    End Sub
    ''' <summary>
    ''' Fills the six panel labels from the first panel row whose cuenta_mst matches, showing an
    ''' empty string for each null column. Errors are swallowed without a message, and the recordset
    ''' is closed in both paths.
    ''' </summary>
    Private Sub carga_panel(ByVal cuenta As String)
        Dim rs As Recordset
        Try
            rs = New Recordset
            rs.Open(crear_comando(dbs, "select cuenta_mst,marca,modelo,version,numero,direccion_ip,fecha_inst from panel where cuenta_mst = ?", cuenta), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If rs.EOF = False Then
                If IsDBNull(rs.Fields("marca").Value) = False Then Label28.Text = rs.Fields("marca").Value.ToString Else Label28.Text = ""
                If IsDBNull(rs.Fields("modelo").Value) = False Then Label29.Text = rs.Fields("modelo").Value.ToString Else Label29.Text = ""
                If IsDBNull(rs.Fields("version").Value) = False Then Label30.Text = rs.Fields("version").Value.ToString Else Label30.Text = ""
                If IsDBNull(rs.Fields("fecha_inst").Value) = False Then Label34.Text = rs.Fields("fecha_inst").Value.ToString Else Label34.Text = ""
                If IsDBNull(rs.Fields("numero").Value) = False Then Label31.Text = rs.Fields("numero").Value.ToString Else Label31.Text = ""
                If IsDBNull(rs.Fields("direccion_ip").Value) = False Then Label32.Text = rs.Fields("direccion_ip").Value.ToString Else Label32.Text = ""
            End If
            If rs Is Nothing = False Then
                ' State > 0 means the recordset is still open, so Close is only called on an open
                ' one.
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
            ' An exception can leave the recordset open, so it is closed here as well.
            If rs Is Nothing = False Then
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The new Connection is replaced at once by the caller's object, so db_mantenimiento refers to
    ''' the caller's connection. Frm_mantenimiento_FormClosed only drops this reference and does not
    ''' close it.
    ''' </summary>
    Friend Sub carga_db(ByVal dbs_mant As Connection)
        Try
            db_mantenimiento = New Connection
            db_mantenimiento = dbs_mant
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Refills ListView1 with the log_opr rows whose id_cli equals Label21.Text, the record id as
    ''' text, in the columns date, time and operator.
    ''' </summary>
    Private Sub carga_opr_reg()
        Try
            ListView1.Items.Clear()
            Dim rs As New Recordset
            ' In "order by fecha,hora desc" the desc applies only to hora, so dates sort ascending
            ' and times within a day descending.
            rs.Open(crear_comando(db_mantenimiento, "select * from log_opr where id_cli = ? order by fecha,hora desc", Label21.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            While rs.EOF = False
                Dim lv As ListViewItem
                lv = ListView1.Items.Add(rs.Fields("fecha").Value.ToString)
                ' Add(1) creates the sub-item with the text "1", which is replaced on the same
                ' line.
                lv.SubItems.Add(1).Text = rs.Fields("hora").Value.ToString
                lv.SubItems.Add(2).Text = rs.Fields("operador").Value.ToString
                rs.MoveNext()
            End While
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The order matters. The combo lists are filled first, then carga_ctr sets Label19 (the
    ''' account) and Label21 (the record id). actualiza_cb4 filters partitions by Label19 and
    ''' carga_opr_reg filters the log by Label21. Errors that reach this handler are ignored.
    ''' </summary>
    Private Sub Frm_mantenimiento_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            actualiza_cb2()
            actualiza_cb3()
            ' In a single-line If, both statements after Then depend on the test. Label21 receives
            ' the id as text, for example 42 becomes "42".
            If estado > 0 Then Label21.Text = estado : carga_ctr()
            actualiza_cb4()
            carga_opr_reg()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Lists technicians after a blank first entry, as "nombre - id". It is Friend, so other forms
    ''' can refresh the list.
    ''' </summary>
    Friend Sub actualiza_cb2()
        Try
            Dim rs As New Recordset
            ComboBox2.Items.Clear()
            ComboBox2.Items.Add("")
            rs.Open("select * from tecnicos", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            While rs.EOF = False
                ComboBox2.Items.Add(rs.Fields("nombre").Value.ToString & " - " & rs.Fields("id").Value.ToString)
                rs.MoveNext()
            End While
            rs.Close() : rs = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Lists operator names after a blank first entry. Button1_Click refuses to log anything while
    ''' that blank entry is shown.
    ''' </summary>
    Friend Sub actualiza_cb3()
        Try
            Dim rs As New Recordset
            ComboBox3.Items.Clear()
            ComboBox3.Items.Add("")
            rs.Open("select * from operador", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            While rs.EOF = False
                ComboBox3.Items.Add(rs.Fields("nombre").Value.ToString)
                rs.MoveNext()
            End While
            rs.Close() : rs = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Lists the partitions of account Label19 as "particion - num_part", ordered by num_part.
    ''' Later code takes the last three characters of the chosen entry as the partition number, so
    ''' "Main - 001" yields "001".
    ''' </summary>
    Private Sub actualiza_cb4()
        Try
            Dim rs As New Recordset
            ComboBox4.Items.Clear()
            ComboBox4.Items.Add("")
            rs.Open(crear_comando(dbs, "select num_part,cuenta_mst,particion from particiones where cuenta_mst = ? order by num_part asc", Label19.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            While rs.EOF = False
                ComboBox4.Items.Add(rs.Fields("particion").Value.ToString & " - " & rs.Fields("num_part").Value.ToString)
                rs.MoveNext()
            End While
            rs.Close() : rs = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' After confirmation, appends a log_opr row with the chosen operator, the current local date
    ''' (yyyy-MM-dd) and time (HH:mm:ss), the account and the record id, then reloads ListView1. The
    ''' prompt text depends on idioma.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            If ComboBox3.Text <> "" Then
                Dim respuesta As String
                If idioma = "English" Then
                    respuesta = MsgBox("Want to Create the Record?", vbYesNo, "Remove")
                Else
                    If idioma = "Español" Then
                        respuesta = MsgBox("Desea Crear el Registro?", vbYesNo, "Eliminar")
                    End If
                End If
                If respuesta = vbYes Then
                    crear_comando(db_mantenimiento, "insert into log_opr(operador,fecha,hora,cuenta_mst,id_cli)" & _
                    "values(?,?,?,?,?)", ComboBox3.Text, Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Label19.Text, Label21.Text).Execute()
                    carga_opr_reg()
                End If
            Else
                If idioma = "English" Then
                    MsgBox("Choose a Operator", vbYesNo, "Error")
                Else
                    If idioma = "Español" Then
                        MsgBox("Elija un Operador", vbYesNo, "Error")
                    End If
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Re-reads zone id_z and recolors ListView2's focused item, which callers expect to be that
    ''' zone's row. When evt is "correccion", the column 2 text is also refreshed.
    ''' </summary>
    Private Sub carga_color(ByVal id_z As String, ByVal evt As String)
        Try
            Dim rs As New Recordset
            rs.Open(crear_comando(db_mantenimiento, "select id,prueba_r,prueba_v,correccion from zonas where id = ?", id_z), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If rs.EOF = False Then
                If evt = "correccion" Then ListView2.FocusedItem.SubItems(2).Text = rs.Fields("correccion").Value.ToString
                ' The flags are compared as the text "True", the form in which crear_comando
                ' stores a boolean. prueba_r "True" gives red, and blue if prueba_v is also
                ' "True". Any other prueba_r text gives black. A null or empty prueba_r leaves the
                ' colors unchanged. Example: prueba_r "False" with prueba_v "True" gives black.
                If IsDBNull(rs.Fields("prueba_r").Value) = False Then
                    If rs.Fields("prueba_r").Value.ToString <> "" Then
                        If rs.Fields("prueba_r").Value.ToString = "True" Then
                            ListView2.FocusedItem.ForeColor = Color.Red
                            ListView2.FocusedItem.SubItems(1).ForeColor = Color.Red
                            ListView2.FocusedItem.SubItems(2).ForeColor = Color.Red
                            ListView2.FocusedItem.SubItems(3).ForeColor = Color.Red
                            If IsDBNull(rs.Fields("prueba_v").Value) = False Then
                                If rs.Fields("prueba_v").Value.ToString <> "" Then
                                    If rs.Fields("prueba_v").Value.ToString = "True" Then
                                        ListView2.FocusedItem.ForeColor = Color.Blue
                                        ListView2.FocusedItem.SubItems(1).ForeColor = Color.Blue
                                        ListView2.FocusedItem.SubItems(2).ForeColor = Color.Blue
                                        ListView2.FocusedItem.SubItems(3).ForeColor = Color.Blue
                                    End If
                                End If
                            End If
                        Else
                            ListView2.FocusedItem.ForeColor = Color.Black
                            ListView2.FocusedItem.SubItems(1).ForeColor = Color.Black
                            ListView2.FocusedItem.SubItems(2).ForeColor = Color.Black
                            ListView2.FocusedItem.SubItems(3).ForeColor = Color.Black
                        End If
                    End If
                End If
            End If
            rs.Close() : rs = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Writes CheckBox1's state as "True" or "False" into prueba_r of the focused zone, then
    ''' recolors that row. Column 3 of each ListView2 row holds the zonas id, as filled by
    ''' actualiza_lv_part.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Try
            ' The handler also fires when ListView2_ItemSelectionChanged sets CheckBox1 from the
            ' database, which writes the value just read back to the focused zone.
            If ListView2.Items.Count > 0 And ListView2.SelectedItems.Count > 0 Then
                Dim id_z As String = ListView2.FocusedItem.SubItems(3).Text
                crear_comando(db_mantenimiento, "update zonas set prueba_r = ? where id = ?", CheckBox1.Checked.ToString, id_z).Execute()
                carga_color(id_z, "")
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Same as CheckBox1_CheckedChanged, but for prueba_v.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged
        Try
            If ListView2.Items.Count > 0 And ListView2.SelectedItems.Count > 0 Then
                Dim id_z As String = ListView2.FocusedItem.SubItems(3).Text
                crear_comando(db_mantenimiento, "update zonas set prueba_v = ? where id = ?", CheckBox2.Checked.ToString, id_z).Execute()
                carga_color(id_z, "")
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Writes every editable field of the record in one update keyed by estado. There is no
    ''' separate save step: each Leave or CheckedChanged handler calls this method.
    ''' </summary>
    Private Sub graba_datos()
        Try
            ' Skipped while cargar is True, so a load does not write back a half-filled form.
            If cargar = False Then
                ' Dates are read from Value rather than Text and formatted yyyy-MM-dd, so the
                ' display format does not matter.
                Dim f_ini As String = Format(DateTimePicker1.Value, "yyyy-MM-dd")
                Dim f_fin As String = Format(DateTimePicker2.Value, "yyyy-MM-dd")
                ' There are 22 placeholders and 22 values, matched by position. The
                ' checkbox-to-column pairs must stay the same as in carga_ctr; for example,
                ' CheckBox7 goes to eventos_linea_r and CheckBox3 to falla_ac_r.
                crear_comando(db_mantenimiento, "update registros set tecnico = ?, observaciones = ?, " & _
                                         "eventos_linea_r = ?, eventos_linea_v = ?, " & _
                                         "eventos_red_r =?, eventos_red_v = ?, falla_bateria_r = ?, " & _
                                         "falla_bateria_v = ?, falla_ac_r = ?, falla_ac_v = ?, " & _
                                         "dls_linea_r = ?, dls_linea_v = ?, dls_red_r = ?, dls_red_v = ?, " & _
                                         "dialer_r= ?, dialer_v = ?, falla_sirena_r = ?, " & _
                                         "falla_sirena_v = ?, culminado = ?, fecha_ini = ?, fecha_fin = ? where id = ?", _
                                         ComboBox2.Text, TextBox2.Text, CheckBox7.Checked, CheckBox8.Checked, _
                                         CheckBox9.Checked, CheckBox10.Checked, CheckBox5.Checked, _
                                         CheckBox6.Checked, CheckBox3.Checked, CheckBox4.Checked, _
                                         CheckBox11.Checked, CheckBox12.Checked, CheckBox13.Checked, CheckBox14.Checked, _
                                         CheckBox15.Checked, CheckBox16.Checked, CheckBox17.Checked, _
                                         CheckBox18.Checked, CheckBox19.Checked, f_ini, f_fin, estado).Execute()
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Text is saved when focus leaves the box, not on each keystroke.
    ''' </summary>
    Private Sub TextBox2_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Leave
        graba_datos()
    End Sub
    Private Sub ComboBox2_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox2.Leave
        graba_datos()
    End Sub
    Private Sub DateTimePicker1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles DateTimePicker1.Leave
        graba_datos()
    End Sub
    Private Sub DateTimePicker2_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles DateTimePicker2.Leave
        graba_datos()
    End Sub
    ''' <summary>
    ''' Each flag checkbox rewrites the whole record on change. During carga_ctr these events fire
    ''' but write nothing.
    ''' </summary>
    Private Sub CheckBox3_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox3.CheckedChanged
        graba_datos()
    End Sub
    Private Sub CheckBox4_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox4.CheckedChanged
        graba_datos()
    End Sub
    Private Sub CheckBox5_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox5.CheckedChanged
        graba_datos()
    End Sub
    Private Sub CheckBox6_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox6.CheckedChanged
        graba_datos()
    End Sub
    Private Sub CheckBox7_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox7.CheckedChanged
        graba_datos()
    End Sub
    Private Sub CheckBox8_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox8.CheckedChanged
        graba_datos()
    End Sub
    Private Sub CheckBox9_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox9.CheckedChanged
        graba_datos()
    End Sub
    Private Sub CheckBox10_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox10.CheckedChanged
        graba_datos()
    End Sub
    Private Sub CheckBox11_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox11.CheckedChanged
        graba_datos()
    End Sub
    Private Sub CheckBox12_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox12.CheckedChanged
        graba_datos()
    End Sub
    Private Sub CheckBox13_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox13.CheckedChanged
        graba_datos()
    End Sub
    Private Sub CheckBox14_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox14.CheckedChanged
        graba_datos()
    End Sub
    Private Sub CheckBox15_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox15.CheckedChanged
        graba_datos()
    End Sub
    Private Sub CheckBox16_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox16.CheckedChanged
        graba_datos()
    End Sub
    Private Sub CheckBox17_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox17.CheckedChanged
        graba_datos()
    End Sub
    Private Sub CheckBox18_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox18.CheckedChanged
        graba_datos()
    End Sub
    ''' <summary>
    ''' DateTimePicker2 is visible only when the record is marked complete. graba_datos still writes
    ''' fecha_fin while it is hidden.
    ''' </summary>
    Private Sub CheckBox19_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox19.CheckedChanged
        If CheckBox19.Checked = True Then DateTimePicker2.Visible = True Else DateTimePicker2.Visible = False
        graba_datos()
    End Sub
    ''' <summary>
    ''' Letters, digits, control keys and separators pass. Other punctuation passes except the
    ''' apostrophe and the double quote. Anything else, such as "+" or "$", is blocked. e.Handled is
    ''' False on entry, so each punctuation test comes out True only for its own character. Example:
    ''' "." passes and "'" is blocked.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) = True Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) = True Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) = True Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) = True Then
            If e.Handled = Not e.KeyChar = Chr(39) Then 'apostrof 
                e.Handled = True
            ElseIf e.Handled = Not e.KeyChar = Chr(34) Then 'comillas
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            e.Handled = True
        End If
    End Sub
    Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged
        ' Runs on every change to the text, including the ones made by carga_ctr and limpia_crt.
        TextBox2.Text = valida_textbox(TextBox2.Text)
    End Sub
    Private Sub ComboBox4_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox4.SelectedIndexChanged
        Try
            ' The blank first entry does not reload the zone list.
            If ComboBox4.Text <> "" Then actualiza_lv_part()
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub SalirToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        ' Closing raises Frm_mantenimiento_FormClosed, which refreshes Frm_mantenimiento_list.
        Me.Close()
    End Sub
    Private Sub ListView2_ItemSelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles ListView2.ItemSelectionChanged
        Try
            ' Loads CheckBox1 and CheckBox2 from the prueba_r and prueba_v columns of the zone in
            ' e.Item. Only the text "True" checks a box, and null or any other text unchecks it.
            If ListView2.Items.Count > 0 And ListView2.SelectedItems.Count > 0 Then
                Dim rs As New Recordset
                rs.Open(crear_comando(db_mantenimiento, "select * from zonas where id = ?", e.Item.SubItems(3).Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs.EOF = False Then
                    If IsDBNull(rs.Fields("prueba_r").Value) = False Then
                        If rs.Fields("prueba_r").Value.ToString <> "" Then
                            If rs.Fields("prueba_r").Value.ToString = "True" Then
                                ' A change of Checked raises CheckBox1_CheckedChanged, which
                                ' writes this value back to the focused zone.
                                CheckBox1.Checked = True
                            Else
                                CheckBox1.Checked = False
                            End If
                        Else
                            CheckBox1.Checked = False
                        End If
                    Else
                        CheckBox1.Checked = False
                    End If
                    If IsDBNull(rs.Fields("prueba_v").Value) = False Then
                        If rs.Fields("prueba_v").Value.ToString <> "" Then
                            If rs.Fields("prueba_v").Value.ToString = "True" Then
                                CheckBox2.Checked = True
                            Else
                                CheckBox2.Checked = False
                            End If
                        Else
                            CheckBox2.Checked = False
                        End If
                    Else
                        CheckBox2.Checked = False
                    End If
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub Frm_mantenimiento_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            ' Only this form's reference to the connection is dropped. Then Frm_mantenimiento_list
            ' reloads its list through actualiza_lv(""). Errors here are ignored.
            If db_mantenimiento Is Nothing = False Then db_mantenimiento = Nothing
            Frm_mantenimiento_list.actualiza_lv("")
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Try
            ' Needs a partition. It passes the account and the partition number (the last three
            ' characters of the entry) to frm_zonas, waits for the modal form to close, then syncs
            ' the zones.
            If ComboBox4.Text <> "" Then
                frm_zonas.cargar_zonas(Label19.Text, Strings.Right(ComboBox4.Text, 3))
                frm_zonas.ShowDialog()
                actualizar_zonas()
            Else
                If idioma = "English" Then
                    MsgBox("Select Partition")
                Else
                    MsgBox("Elija Particion")
                End If
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Looks up the zone by zona, id_cli, account and partition. If its stored description differs
    ''' from descripcion, it returns the existing correction when non-empty, or else "UPDATED ZONE -
    ''' " plus the stored description. Example: stored "Front door", given "Back door", no
    ''' correction gives "UPDATED ZONE - Front door". With no match or an equal description, the
    ''' function reaches End Function and returns Nothing.
    ''' </summary>
    Private Function verificar_cambios_act(ByVal zona As String, ByVal descripcion As String, ByVal cuenta_cli As String, ByVal id_cli As Integer, ByVal num_part As String) As String
        Try
            Dim correccion As String = ""
            Dim rs As New Recordset
            rs.Open(crear_comando(db_mantenimiento, "select * from zonas where zona = ? and id_cli = ? and cuenta_mst = ? and num_part = ?", zona, id_cli, cuenta_cli, num_part), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If rs.EOF = False Then
                If rs.Fields("descripcion").Value.ToString <> descripcion Then
                    If IsDBNull(rs.Fields("correccion").Value) = False Then
                        If rs.Fields("correccion").Value.ToString <> "" Then
                            correccion = rs.Fields("correccion").Value.ToString
                            rs.Close() : rs = Nothing
                            Return correccion
                        End If
                    End If
                    correccion = rs.Fields("descripcion").Value.ToString
                    rs.Close() : rs = Nothing
                    If idioma = "English" Then
                        Return "UPDATED ZONE - " & correccion
                    Else
                        Return "ZONA ACTUALIZADA - " & correccion
                    End If
                End If
            End If
            rs.Close() : rs = Nothing
        Catch ex As Exception
            Err.Clear()
        End Try
    End Function
    Private Sub Button2_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            ' Runs the same zone sync as Button3_Click, without opening frm_zonas.
            actualizar_zonas()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Syncs this record's zones for the chosen partition in two passes, then reloads ListView2.
    ''' The first pass copies in any missing zone. The second marks zones that no longer exist and
    ''' copies renamed descriptions. Errors on single rows in the first pass are skipped, and an
    ''' error in the second pass ends it silently.
    ''' </summary>
    Private Sub actualizar_zonas()
        Try
            Dim correccion As String = ""
            Dim num_part As String = Strings.Right(ComboBox4.Text, 3)
            Dim rs As New Recordset
            ' The reference zones for the account and partition are read through dbs.
            rs.Open(crear_comando(dbs, "select * from zonas where cuenta_mst = ? and num_part = ?", Label19.Text, num_part), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            While rs.EOF = False
                Try
                    If idioma = "English" Then
                        correccion = "ADDED ZONE"
                    Else
                        correccion = "ZONA AGREGADA"
                    End If
                    ' The insert-select with "not exists" adds a row only when no zone with the
                    ' same zona, account, partition and record id exists yet, so running the sync
                    ' twice adds nothing the second time. The last four values repeat the key for
                    ' that check.
                    crear_comando(db_mantenimiento, "insert into zonas (zona,cuenta_mst,num_part,descripcion,id_cli,correccion)select * from (select ? as c1,? as c2,? as a,? as c4,? as c5,? as c6) as tmp where not exists (select * from zonas where zona = ? and cuenta_mst = ? and num_part = ? and id_cli = ?)limit 1", _
                        rs.Fields("zona").Value.ToString, rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("descripcion").Value.ToString, estado, correccion, _
                        rs.Fields("zona").Value.ToString, rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, estado).Execute()
                    ' Cleared for each row, before the next loop pass sets it again.
                    correccion = ""
                Catch ex As Exception
                    Err.Clear()
                End Try
                rs.MoveNext()
            End While
            rs.Close() : rs = Nothing
            Try
                rs = New Recordset
                ' Second pass: every zone stored for this record is checked against the reference
                ' zones through dbs, matched on account, partition and zona.
                rs.Open(crear_comando(db_mantenimiento, "select * from zonas where cuenta_mst = ? and num_part = ? and id_cli = ?", Label19.Text, Strings.Right(ComboBox4.Text, 3), estado), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                While rs.EOF = False
                    Dim rs2 As Recordset
                    ' Val reads the row id as a number. crear_comando turns it back into text, for
                    ' example 17 becomes "17".
                    Dim r As Double = Val(rs.Fields("id").Value.ToString)
                    rs2 = New Recordset
                    rs2.Open(crear_comando(dbs, "select * from zonas where cuenta_mst = ? and num_part = ? and zona = ?", rs.Fields("cuenta_mst").Value.ToString, rs.Fields("num_part").Value.ToString, rs.Fields("zona").Value.ToString), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    ' No matching reference zone, so the row keeps its description and its
                    ' correction becomes "DELETED ZONE - " plus that description.
                    If rs2.EOF = True Then 'ELIMINO ZONA
                        If idioma = "English" Then
                            correccion = "DELETED ZONE - " & rs.Fields("descripcion").Value.ToString
                        Else
                            correccion = "ZONA ELIMINADA - " & rs.Fields("descripcion").Value.ToString
                        End If
                        crear_comando(db_mantenimiento, "update zonas set correccion = ? where id = ?", correccion, r).Execute()
                        correccion = ""
                    Else
                        ' Example: stored "Kitchen", reference "Kitchen PIR", empty correction.
                        ' The description becomes "Kitchen PIR" and the correction "UPDATED ZONE -
                        ' Kitchen". An existing non-empty correction such as "ADDED ZONE" is kept
                        ' instead.
                        If rs.Fields("descripcion").Value.ToString <> rs2.Fields("descripcion").Value.ToString Then
                            If IsDBNull(rs.Fields("correccion").Value) = False Then
                                If rs.Fields("correccion").Value.ToString <> "" Then
                                    correccion = rs.Fields("correccion").Value.ToString
                                End If
                            End If
                            If correccion = "" Then
                                If idioma = "English" Then
                                    correccion = "UPDATED ZONE - " & rs.Fields("descripcion").Value.ToString
                                Else
                                    correccion = "ZONA ACTUALIZADA - " & rs.Fields("descripcion").Value.ToString
                                End If
                            End If
                            crear_comando(db_mantenimiento, "update zonas set descripcion = ?, correccion = ? where id = ?", rs2.Fields("descripcion").Value.ToString, correccion, r).Execute()
                            ' Must be cleared here, because the test above depends on correccion
                            ' starting empty for each row.
                            correccion = ""
                        End If
                    End If
                    rs2.Close() : rs2 = Nothing
                    rs.MoveNext()
                End While
                rs.Close()
                rs = Nothing
            Catch ex As Exception
                Err.Clear()
            End Try
            correccion = ""
            ' The list is reloaded once, after both passes.
            actualiza_lv_part()
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Refills ListView2 with the zones of record estado in the chosen partition, ordered by zona.
    ''' Rows with a null zona are skipped. Columns are zone, description, correction and id, and
    ''' column 3 is the key that the other zone handlers read.
    ''' </summary>
    Private Sub actualiza_lv_part()
        Try
            ListView2.Items.Clear()
            Dim num_part As String = Strings.Right(ComboBox4.Text, 3)
            Dim rs As New Recordset
            rs.Open(crear_comando(db_mantenimiento, "select * from zonas where id_cli = ? and num_part = ? order by zona asc", estado, num_part), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            While rs.EOF = False
                If IsDBNull(rs.Fields("zona").Value) = False Then
                    Dim lv As ListViewItem
                    lv = ListView2.Items.Add(rs.Fields("zona").Value.ToString)
                    lv.SubItems.Add(1).Text = rs.Fields("descripcion").Value.ToString
                    If IsDBNull(rs.Fields("correccion").Value) = False Then
                        If rs.Fields("correccion").Value.ToString <> "" Then
                            lv.SubItems.Add(2).Text = rs.Fields("correccion").Value.ToString
                        Else
                            lv.SubItems.Add(2).Text = ""
                        End If
                    Else
                        lv.SubItems.Add(2).Text = ""
                    End If
                    lv.SubItems.Add(3).Text = rs.Fields("id").Value.ToString
                    ' The colors follow the same rules as carga_color: red for prueba_r "True",
                    ' blue when prueba_v is also "True", black for other non-empty prueba_r text,
                    ' and the default color for null or empty.
                    If IsDBNull(rs.Fields("prueba_r").Value) = False Then
                        If rs.Fields("prueba_r").Value.ToString <> "" Then
                            If rs.Fields("prueba_r").Value.ToString = "True" Then
                                lv.ForeColor = Color.Red
                                lv.SubItems(1).ForeColor = Color.Red
                                lv.SubItems(2).ForeColor = Color.Red
                                lv.SubItems(3).ForeColor = Color.Red
                                If IsDBNull(rs.Fields("prueba_v").Value) = False Then
                                    If rs.Fields("prueba_v").Value.ToString <> "" Then
                                        If rs.Fields("prueba_v").Value.ToString = "True" Then
                                            lv.ForeColor = Color.Blue
                                            lv.SubItems(1).ForeColor = Color.Blue
                                            lv.SubItems(2).ForeColor = Color.Blue
                                            lv.SubItems(3).ForeColor = Color.Blue
                                        End If
                                    End If
                                End If
                            Else
                                lv.ForeColor = Color.Black
                                lv.SubItems(1).ForeColor = Color.Black
                                lv.SubItems(2).ForeColor = Color.Black
                                lv.SubItems(3).ForeColor = Color.Black
                            End If
                        End If
                    End If
                    lv = Nothing
                End If
                rs.MoveNext()
            End While
            If rs Is Nothing = False Then
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Try
            ' After confirmation, sets the focused zone's correction to an empty string and
            ' reloads the list. Only the id is bound, and the empty string is written literally in
            ' the SQL.
            If ListView2.Items.Count > 0 And ListView2.SelectedItems.Count > 0 Then
                If MsgBox("Delete", MsgBoxStyle.YesNo, "Borrar Correccion ??") = vbYes Then
                    crear_comando(db_mantenimiento, "update zonas set correccion = '' where id = ?", ListView2.FocusedItem.SubItems(3).Text).Execute()
                    actualiza_lv_part()
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub Button4_ControlRemoved(sender As System.Object, e As System.Windows.Forms.ControlEventArgs) Handles Button4.ControlRemoved

    End Sub
End Class

' Maintains several settings tables from one tabbed form: contact groups, holidays, the backup
' folder and interval, and stations marked as disabled, and it also opens related forms for group
' messaging and administration. Load opens two recordsets that stay open until FormClosed, rst_bck
' for the backup row and rst_est for the disabled stations, and calls one rebuild routine per
' list. Group, holiday and station changes write straight to the database through dbs, most of
' them log a line through hist_aud in the language chosen by idioma, and then the affected list is
' rebuilt from its table. Selecting a group or holiday copies its values into the edit boxes, and
' the item Tag (groups) or first column (holidays, stations) carries the row id that later updates
' and deletes use as their key.
Partial Public Class frm_misc
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' rst_bck and rst_est are opened once in Load and reused by later clicks: rst_bck tells
    ''' Button22 whether the backup row exists, and rst_est is searched and refreshed through
    ''' Requery and Find. rst_fer is replaced and closed on every holiday reload.
    ''' </summary>
    Dim rst_fer, rst_bck, rst_est As ADODB.Recordset
    Friend WithEvents TextBox10 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ListView2 As System.Windows.Forms.ListView
    Friend WithEvents TextBox12 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox11 As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Its lgj_frm_misc method is the first call in Load, made before any data is read.
    ''' </summary>
    Dim lengua As New lenguaje

    ''' <summary>
    ''' Opens rst_bck (the backup settings row) and rst_est (the disabled stations) and fills every
    ''' list of the screen.
    ''' </summary>
    Private Sub frm_misc_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_misc()
        Try
            rst_bck = New ADODB.Recordset
            rst_bck.Open("select * from backup", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            ' Only the first backup row is read; with an empty table the combo and label keep
            ' their design values and Button22 later inserts instead of updating.
            If Not rst_bck.EOF Then
                ComboBox1.Text = rst_bck.Fields("intervalo").Value.ToString
                Label14.Text = rst_bck.Fields("ubicacion_back").Value.ToString
            End If
            rst_est = New ADODB.Recordset
            ' rst_est must be open before actualiza_lv5 runs on the next line, because that
            ' routine Requeries this recordset instead of opening its own; an unopened recordset
            ' there would throw and the shared Catch would skip every list filled after it.
            rst_est.Open("select * from deshabilita_est", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            actualiza_lv5()
            actualiza_lv14()
            actualiza_lv2()
            actualiza_lv6()
            lv7_upt()
            ' One recordset serves three lookups, so each query is closed before the next Open on
            ' the same object.
            Dim rst As New ADODB.Recordset
            rst.Open("select cuenta, nombre from cliente order by nombre", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While Not rst.EOF
                ' Entries read as name, a spaced dash, then account, so a client named SUR with
                ' account 1002 shows as "SUR - 1002".
                ComboBox3.Items.Add(rst.Fields("nombre").Value.ToString & " - " & rst.Fields("cuenta").Value.ToString)
                rst.MoveNext()
            End While
            rst.Close()
            rst.Open("select nombre from tipos order by nombre", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While Not rst.EOF
                ComboBox4.Items.Add(rst.Fields("nombre").Value.ToString)
                rst.MoveNext()
            End While
            rst.Close()
            rst.Open("select obligatorio from clacifi_obl", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' The field text is compared with "True", which is what a Boolean field's ToString
            ' gives; an empty table leaves CheckBox1 as designed and any other value clears it.
            If Not rst.EOF Then CheckBox1.Checked = (rst.Fields("obligatorio").Value.ToString = "True")
            rst.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub frm_misc_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' The Nothing check covers a Load that failed before creating the recordset, and a State
        ' above zero means it is still open, since Close on an already closed ADO recordset raises
        ' an error.
        If rst_bck IsNot Nothing AndAlso rst_bck.State > 0 Then rst_bck.Close()
        If rst_est IsNot Nothing AndAlso rst_est.State > 0 Then rst_est.Close()
    End Sub

    ''' <summary>
    ''' Builds a parameterized command whose ? markers are bound by position, so valores must follow
    ''' the order of the markers in sql; each value goes in as Unicode text of up to 255 characters,
    ''' and callers run it with Execute.
    ''' </summary>
    Private Function cmd_grupo(ByVal sql As String, ByVal ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As String In valores
            ' The empty parameter name leaves binding purely positional.
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, valor))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' The groups (grupos) whose contacts Button18/19/25 edit; the group name is their key.
    ''' </summary>
    Private Sub actualiza_lv2()
        ' Clearing first lets this run after every change without duplicating rows.
        ListView2.Items.Clear()
        Dim rst As New ADODB.Recordset
        rst.Open("select * from grupos order by nombre", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
        While Not rst.EOF
            ' The visible text is the group name, which Button7 checks for duplicates; the second
            ' column is the description, and the Tag holds the id that Button8 and Button9 use as
            ' the SQL key.
            With ListView2.Items.Add(rst.Fields("nombre").Value.ToString)
                .SubItems.Add(rst.Fields("descripcion").Value.ToString)
                .Tag = rst.Fields("id").Value.ToString
            End With
            rst.MoveNext()
        End While
        rst.Close()
    End Sub

    Private Sub ListView2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView2.SelectedIndexChanged
        ' The focused item's name and description fill TextBox11 and TextBox12, which the edit and
        ' messaging buttons read afterwards; with nothing selected the boxes keep their text.
        If ListView2.SelectedItems.Count > 0 Then
            TextBox11.Text = ListView2.FocusedItem.Text
            TextBox12.Text = ListView2.FocusedItem.SubItems(1).Text
        End If
    End Sub

    ''' <summary>
    ''' Shared by Button6 and Button10; clearing the selection fires SelectedIndexChanged with no
    ''' selected item, so the boxes are not refilled before being emptied.
    ''' </summary>
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click, Button10.Click
        ListView2.SelectedItems.Clear()
        TextBox11.Text = ""
        TextBox12.Text = ""
    End Sub

    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        Try
            ' An empty name is rejected before any database access.
            If TextBox11.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter the Group Name", MsgBoxStyle.Critical, "Error")
                Else
                    MsgBox("Ingrese el Nombre del Grupo", MsgBoxStyle.Critical, "Error")
                End If
                Exit Sub
            End If
            ' Duplicates are checked against the list as last loaded, not against the table, by
            ' exact match on the group name.
            For Each item As ListViewItem In ListView2.Items
                If item.Text = TextBox11.Text Then
                    If idioma = "English" Then
                        MsgBox("The Group Already Exists", MsgBoxStyle.Critical, "Error")
                    Else
                        MsgBox("El Grupo ya Existe", MsgBoxStyle.Critical, "Error")
                    End If
                    Exit Sub
                End If
            Next
            ' Values bind in order, the name to the first ? and the description to the second.
            cmd_grupo("insert into grupos (nombre, descripcion) values (?, ?)", TextBox11.Text, TextBox12.Text).Execute()
            If idioma = "English" Then
                hist_aud("0000", "001", "CONFIGURATION CHANGE", "ADD GROUP " & TextBox11.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            Else
                hist_aud("0000", "001", "CAMBIO CONFIGURACION", "CREACION GRUPO " & TextBox11.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            End If
            ' Reloading gives the new row its id in the Tag, which the edit and delete buttons
            ' need.
            actualiza_lv2()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Changes the description of the selected group; its name is the key of its contacts.
    ''' </summary>
    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        Try
            ' Without a selection there is no id to update, so the click does nothing.
            If ListView2.SelectedItems.Count = 0 Then Exit Sub
            ' The name is left alone; parameters bind as description first, then the Tag id that
            ' picks the row.
            cmd_grupo("update grupos set descripcion = ? where id = ?", TextBox12.Text, ListView2.FocusedItem.Tag).Execute()
            actualiza_lv2()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click
        Try
            If ListView2.SelectedItems.Count = 0 Then Exit Sub
            If MsgBox(If(idioma = "English", "Want to Delete the Record...?", "Desea Eliminar el Registro...?"), MsgBoxStyle.YesNo, MsgBoxStyle.Question) = vbYes Then
                ' Rows in grupos1 that point to the group through id_grupo are removed before the
                ' group row, both keyed by the same Tag id.
                cmd_grupo("delete from grupos1 where id_grupo = ?", ListView2.FocusedItem.Tag).Execute()
                cmd_grupo("delete from grupos where id = ?", ListView2.FocusedItem.Tag).Execute()
                If idioma = "English" Then
                    ' The audit text takes the name from the focused list item, so it has to be
                    ' written before actualiza_lv2 rebuilds the list.
                    hist_aud("0000", "001", "CONFIGURATION CHANGE", "REMOVE GROUP " & ListView2.FocusedItem.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                Else
                    hist_aud("0000", "001", "CAMBIO CONFIGURACION", "ELIMINACION GRUPO " & ListView2.FocusedItem.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                End If
                TextBox11.Text = ""
                TextBox12.Text = ""
                actualiza_lv2()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Accepts digits, control keys such as backspace, separators such as space, and punctuation
    ''' other than the apostrophe and double quote; letters and symbols are dropped by setting
    ''' Handled.
    ''' </summary>
    Private Sub TextBox9_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox9.KeyPress

        If Char.IsDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            ' With Handled still False on entry, this comparison holds only when the key is an
            ' apostrophe: for an apostrophe False = Not True is true and the key is blocked, while
            ' for a comma False = Not False is false and the check moves on.
            If e.Handled = Not (e.KeyChar = "'"c) Then
                e.Handled = True
                Return
            End If

            ' The same comparison blocks the double quote; any other punctuation falls through and
            ' is accepted.
            If e.Handled = Not (e.KeyChar = """"c) Then
                e.Handled = True
                Return
            End If
            e.Handled = False
        Else
            e.Handled = True
        End If
        
    End Sub

    ''' <summary>
    ''' Same filter as TextBox9: digits, control keys, separators and punctuation except the
    ''' apostrophe and double quote.
    ''' </summary>
    Private Sub TextBox10_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox10.KeyPress

        If Char.IsDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            If e.Handled = Not (e.KeyChar = "'"c) Then
                e.Handled = True
                Return
            End If

            If e.Handled = Not (e.KeyChar = """"c) Then
                e.Handled = True
                Return
            End If
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Letters and digits pass and lowercase letters become capitals as typed; the rest follows the
    ''' TextBox9 filter, so typed apostrophes and double quotes are refused in the group name.
    ''' </summary>
    Private Sub TextBox11_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox11.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
            ' Force uppercase if lowercase was pressed.
            If Char.IsLower(e.KeyChar) Then
                ' Replacing KeyChar changes the character the box receives, so typing a enters A.
                e.KeyChar = UCase(e.KeyChar)
            End If
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            If e.Handled = Not (e.KeyChar = "'"c) Then
                e.Handled = True
                Return
            End If

            If e.Handled = Not (e.KeyChar = """"c) Then
                e.Handled = True
                Return
            End If
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Same uppercase filter as TextBox11.
    ''' </summary>
    Private Sub TextBox13_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox13.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
            ' Force uppercase if lowercase was pressed.
            If Char.IsLower(e.KeyChar) Then
                e.KeyChar = UCase(e.KeyChar)
            End If
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            If e.Handled = Not (e.KeyChar = "'"c) Then
                e.Handled = True
                Return
            End If

            If e.Handled = Not (e.KeyChar = """"c) Then
                e.Handled = True
                Return
            End If
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Closing raises FormClosed, which closes the two recordsets held open since Load.
    ''' </summary>
    Private Sub SalirToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Same uppercase filter as TextBox11, here for the group description.
    ''' </summary>
    Private Sub TextBox12_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox12.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
            ' Force uppercase if lowercase was pressed.
            If Char.IsLower(e.KeyChar) Then
                e.KeyChar = UCase(e.KeyChar)
            End If
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            If e.Handled = Not (e.KeyChar = "'"c) Then
                e.Handled = True
                Return
            End If

            If e.Handled = Not (e.KeyChar = """"c) Then
                e.Handled = True
                Return
            End If
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Opens the default instance of frm_comentarios as a modal dialog; the menu handlers further
    ''' down do the same for their forms.
    ''' </summary>
    Private Sub ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click
        frm_comentarios.TopLevel = True
        frm_comentarios.ShowDialog()
    End Sub

    ''' <summary>
    ''' Adds a holiday for the date in DateTimePicker1 with the reason in TextBox14, refusing an
    ''' empty reason or a date already listed.
    ''' </summary>
    Private Sub Button16_Click(sender As Object, e As EventArgs) Handles Button16.Click
        Try

            If TextBox14.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter Reason", MsgBoxStyle.Critical, "Error")
                Else
                    MsgBox("Debe Ingresar un Motivo", MsgBoxStyle.Critical, "Error")
                End If

            Else
                ' The duplicate test compares the picker's displayed text with the stored
                ' fecha_fer text in column 1, so it matches only when the picker shows the date in
                ' the same dd/MM/yyyy form the insert writes.
                For I = 0 To ListView4.Items.Count - 1
                    If DateTimePicker1.Text = ListView4.Items(I).SubItems(1).Text Then

                        If idioma = "English" Then
                            MsgBox("The Date Already Exists", MsgBoxStyle.Critical, "Error")
                        Else
                            MsgBox("La Fecha Elegida ya está Ingresada", MsgBoxStyle.Critical, "Error")
                        End If
                        Exit Sub
                    End If
                Next


                ' fecha is the day of the change and fecha_fer the holiday, both as dd/MM/yyyy
                ' text, as the edit below writes them. Doubling apostrophes keeps a pasted
                ' apostrophe from ending the SQL string literal.
                dbs.Execute("insert into feriado (fecha,fecha_fer,motivo) values ('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Me.DateTimePicker1.Value, "dd/MM/yyyy") & "','" & Replace(TextBox14.Text, "'", "''") & "')")

                If idioma = "English" Then
                    hist_aud("0000", "001", "CONFIGURATION CHANGE", "ADD / EDIT HOLIDAY" & TextBox14.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                Else
                    hist_aud("0000", "001", "CAMBIO CONFIGURACION", "CREACION / MODIFICACION FERIADO" & TextBox14.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                End If
                ' The picker returns to today and the reason box is cleared so the next entry
                ' starts empty; the reload then lists the new row with its id.
                Me.DateTimePicker1.Value = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                TextBox14.Text = ""
                actualiza_lv14()


            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub


    ''' <summary>
    ''' Rewrites the selected holiday with the picker date and the reason box, also stamping fecha
    ''' with today; an empty reason is refused.
    ''' </summary>
    Private Sub Button15_Click(sender As Object, e As EventArgs) Handles Button15.Click
        Try
            If Me.ListView4.Items.Count > 0 Then
                If Me.ListView4.SelectedItems.Count > 0 Then
                    If TextBox14.Text = "" Then
                        If idioma = "English" Then
                            MsgBox("Enter Reason", MsgBoxStyle.Critical, "Error")
                        Else
                            MsgBox("Debe Ingresar un Motivo", MsgBoxStyle.Critical, "Error")
                        End If

                    Else
                        ' The row is found by the id shown as the focused item's text, which
                        ' actualiza_lv14 fills from the id column, so it is used without quotes.
                        dbs.Execute("update feriado set fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "', fecha_fer = '" & Format(DateTimePicker1.Value, "dd/MM/yyyy") & "',motivo = '" & Replace(TextBox14.Text, "'", "''") & "' where id = " & ListView4.FocusedItem.Text)

                        If idioma = "English" Then
                            hist_aud("0000", "001", "CONFIGURATION CHANGE", "ADD / EDIT HOLIDAY " & TextBox14.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                        Else
                            hist_aud("0000", "001", "CAMBIO CONFIGURACION", "CREACION / MODIFICACION FERIADO " & TextBox14.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                        End If

                        Me.DateTimePicker1.Value = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                        TextBox14.Text = ""
                        actualiza_lv14()
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected holiday after a Yes to the confirmation.
    ''' </summary>
    Private Sub Button14_Click(sender As Object, e As EventArgs) Handles Button14.Click
        Try
            If Me.ListView4.Items.Count > 0 Then
                If Me.ListView4.SelectedItems.Count > 0 Then
                    Dim Answer As String
                    If idioma = "English" Then

                        Answer = MsgBox("Want to Delete the Record...?", MsgBoxStyle.YesNo, MsgBoxStyle.Question)
                    Else

                        Answer = MsgBox("Desea Eliminar el Registro...?", MsgBoxStyle.YesNo, MsgBoxStyle.Question)
                    End If

                    If Answer = vbYes Then
                        dbs.Execute("delete from feriado  where id = " & ListView4.FocusedItem.Text)

                        If idioma = "English" Then
                            ' The audit line carries TextBox14, which holds the selected holiday's
                            ' reason when the row was picked by selection.
                            hist_aud("0000", "001", "CONFIGURATION CHANGE", "REMOVE HOLIDAY" & TextBox14.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                        Else
                            hist_aud("0000", "001", "CAMBIO CONFIGURACION", "ELIMINACION FERIADO " & TextBox14.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                        End If

                        Me.DateTimePicker1.Value = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                        TextBox14.Text = ""
                        actualiza_lv14()
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds ListView4 with the id as item text, fecha_fer in column 1 and motivo in column 2;
    ''' the edit and delete buttons read the id from the text and the selection handler reads the
    ''' other two columns.
    ''' </summary>
    Private Sub actualiza_lv14()
        Try
            ListView4.Items.Clear()
            rst_fer = New ADODB.Recordset
            ' The query has no ORDER BY, so rows appear in whatever order the database returns
            ' them.
            rst_fer.Open("select * from feriado", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While Not rst_fer.EOF
                With ListView4.Items.Add(rst_fer.Fields("id").Value.ToString)
                    ' SubItems.Add appends a subitem and the Text assignment then replaces its
                    ' initial value, so the columns follow the order of these calls.
                    .SubItems.Add(1).Text = rst_fer.Fields("fecha_fer").Value.ToString
                    .SubItems.Add(2).Text = rst_fer.Fields("motivo").Value.ToString
                End With
                rst_fer.MoveNext()
            End While
            rst_fer.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub TextBox14_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox14.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
            ' Force uppercase if lowercase was pressed.
            If Char.IsLower(e.KeyChar) Then
                e.KeyChar = UCase(e.KeyChar)
            End If
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            If e.Handled = Not (e.KeyChar = "'"c) Then
                e.Handled = True
                Return
            End If

            If e.Handled = Not (e.KeyChar = """"c) Then
                e.Handled = True
                Return
            End If
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Loads the selected holiday back into the picker and reason box so Button15 can edit it.
    ''' </summary>
    Private Sub ListView4_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView4.SelectedIndexChanged
      
            If Me.ListView4.Items.Count > 0 Then
                If Me.ListView4.SelectedItems.Count > 0 Then
                    ' CDate reads the stored dd/MM/yyyy text with the current culture's date
                    ' order, and the short-date string from FormatDateTime is converted back into
                    ' the picker's Date value.
                    DateTimePicker1.Value = FormatDateTime(CDate(ListView4.FocusedItem.SubItems(1).Text), DateFormat.ShortDate)
                    TextBox14.Text = ListView4.FocusedItem.SubItems(2).Text
                End If
            End If
      
    End Sub

    Private Sub AdministraciónToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdministraciónToolStripMenuItem.Click
        frm_admin.TopLevel = True
        frm_admin.ShowDialog()
    End Sub

    Private Sub RegistroToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RegistroToolStripMenuItem.Click
        frm_reg.TopLevel = True
        frm_reg.ShowDialog()
    End Sub

    ''' <summary>
    ''' Opens the SMS contacts of the selected group; cargar_sms receives the name and description
    ''' before ShowDialog so the form has its data when it appears.
    ''' </summary>
    Private Sub Button19_Click(sender As Object, e As EventArgs) Handles Button19.Click
        If Me.ListView2.Items.Count > 0 Then
            If Me.ListView2.SelectedItems.Count > 0 Then
                ' The name comes from TextBox11, not from the list item, so whatever is in the box
                ' at the moment of the click is passed.
                frm_sms_group.cargar_sms(TextBox11.Text, TextBox12.Text)
                frm_sms_group.TopLevel = True
                frm_sms_group.ShowDialog()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as Button19 for the mail contacts, loaded through cargar_correo.
    ''' </summary>
    Private Sub Button18_Click(sender As Object, e As EventArgs) Handles Button18.Click
        If Me.ListView2.Items.Count > 0 Then
            If Me.ListView2.SelectedItems.Count > 0 Then
                frm_correos_group.cargar_correo(TextBox11.Text, TextBox12.Text)
                frm_correos_group.TopLevel = True
                frm_correos_group.ShowDialog()
            End If
        End If
    End Sub

    Private Sub TabPage5_Click(sender As Object, e As EventArgs) Handles TabPage5.Click

    End Sub

    Private Sub Button20_Click(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Lets the user pick the backup folder; the choice only shows in Label14 until Button22 saves
    ''' it.
    ''' </summary>
    Private Sub Button21_Click(sender As Object, e As EventArgs) Handles Button21.Click

        If Not Label14.Text = "" Then
            If idioma = "English" Then
                FolderBrowserDialog1.Description = "Search for Host Backups folder Tellatra"
            Else
                FolderBrowserDialog1.Description = "Buscar Carpeta para Alojar Backups Tellatra"
            End If
            ' With a folder already set, the dialog opens at the value valida_path1 returns for
            ' it; with none, it starts from the computer root.
            FolderBrowserDialog1.SelectedPath = valida_path1(Label14.Text)
            FolderBrowserDialog1.ShowDialog()
            ' Label14 is rewritten after the dialog closes, whichever button was pressed, from
            ' SelectedPath passed through valida_path.
            Label14.Text = valida_path(FolderBrowserDialog1.SelectedPath.ToString)
        Else
            If idioma = "English" Then
                FolderBrowserDialog1.Description = "Search for Host Backups folder Tellatra"
            Else
                FolderBrowserDialog1.Description = "Buscar Carpeta para Alojar Backups Tellatra"
            End If
            FolderBrowserDialog1.RootFolder = Environment.SpecialFolder.MyComputer
            FolderBrowserDialog1.ShowDialog()
            Label14.Text = valida_path(FolderBrowserDialog1.SelectedPath.ToString)
        End If

    End Sub

    ''' <summary>
    ''' Saves the interval and the backup folder into the backup table.
    ''' </summary>
    Private Sub Button22_Click(sender As Object, e As EventArgs) Handles Button22.Click
        ' EOF on rst_bck means the table had no row when last queried, so a row is inserted;
        ' otherwise the update, which has no WHERE clause, rewrites every row, so the table acts
        ' as one settings row.
        If rst_bck.EOF = True Then
            ' The insert takes its date from fecha_mon, while the update formats today as
            ' dd/MM/yyyy.
            dbs.Execute("insert into backup(intervalo,ubicacion_back,fecha)values('" & Replace(ComboBox1.Text, "'", "''") & "','" & Replace(Label14.Text, "'", "''") & "','" & fecha_mon & "')")
        Else
            dbs.Execute("update backup set intervalo = '" & Replace(ComboBox1.Text, "'", "''") & "',  ubicacion_back = '" & Replace(Label14.Text, "'", "''") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "'")
        End If
        ' Requery makes EOF false after the first insert, so a second click updates the saved row
        ' instead of adding another.
        rst_bck.Requery()
    End Sub

    ''' <summary>
    ''' Disables the station chosen in ComboBox2 unless it already has a row in deshabilita_est.
    ''' </summary>
    Private Sub Button23_Click(sender As Object, e As EventArgs) Handles Button23.Click
        If ComboBox2.Text = "" Then
            If idioma = "English" Then
                MsgBox("Choose Station Number", MsgBoxStyle.Critical, "Error")
            Else
                MsgBox("Debe Elegir el Número de Estación", MsgBoxStyle.Critical, "Error")
            End If
            Exit Sub
        End If
        ' Requery brings rst_est up to date and back to its first row, which Find needs because it
        ' searches forward from the current row and leaves EOF true when nothing matches.
        rst_est.Requery()
        rst_est.Find("numero = '" & ComboBox2.Text & "'")
        If rst_est.EOF = False Then
            If idioma = "English" Then
                MsgBox("The Station Already is Disabled", MsgBoxStyle.Critical, "Error")
            Else
                MsgBox("La Estación ya se Encuentra Deshabilitada", MsgBoxStyle.Critical, "Error")
            End If
        Else

            ' The row records today's date and time, the station number, and the text of
            ' Frmmon.Label3 in opr.
            dbs.Execute("insert into deshabilita_est(fecha,hora,numero,opr)values('" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "','" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','" & Replace(ComboBox2.Text, "'", "''") & "','" & Replace(Frmmon.Label3.Text, "'", "''") & "')")

            If idioma = "English" Then
                hist_aud("0000", "001", "CONFIGURATION CHANGE", "DISABLE STATION " & ComboBox2.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            Else
                hist_aud("0000", "001", "CAMBIO CONFIGURACION", "DESHABILITA ESTACION " & ComboBox2.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            End If

            ComboBox2.Text = ""
        End If
        ' The list is rebuilt whether or not a row was added.
        actualiza_lv5()
    End Sub

    ''' <summary>
    ''' Rebuilds ListView5 from the long-lived rst_est without closing it, since Button23 searches
    ''' that same recordset later.
    ''' </summary>
    Private Sub actualiza_lv5()
 
        ListView5.Items.Clear()
        ' Requery refreshes the rows and moves to the first one, so the loop starts at the top
        ' even after an earlier Find or loop left the cursor at EOF.
        rst_est.Requery()
        While Not rst_est.EOF
            ' Columns follow the order of the Add calls: id as item text, then numero, fecha, hora
            ' and opr; Button24 reads the id from the text and the station from column 1.
            With ListView5.Items.Add(rst_est.Fields("id").Value.ToString)
                .SubItems.Add(1).Text = rst_est.Fields("numero").Value.ToString
                .SubItems.Add(2).Text = rst_est.Fields("fecha").Value.ToString
                .SubItems.Add(1).Text = rst_est.Fields("hora").Value.ToString
                .SubItems.Add(1).Text = rst_est.Fields("opr").Value.ToString
            End With
            rst_est.MoveNext()
        End While

    End Sub

    ''' <summary>
    ''' Re-enables a station by deleting its row from deshabilita_est after a Yes to the
    ''' confirmation.
    ''' </summary>
    Private Sub Button24_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button24.Click
        If Me.ListView5.Items.Count > 0 Then
            If Me.ListView5.SelectedItems.Count > 0 Then
                Dim Answer As String
                If idioma = "English" Then

                    Answer = MsgBox("Want to Delete the Record...?", MsgBoxStyle.YesNo, MsgBoxStyle.Question)
                Else

                    Answer = MsgBox("Desea Eliminar el Registro...?", MsgBoxStyle.YesNo, MsgBoxStyle.Question)
                End If

                If Answer = vbYes Then
                    dbs.Execute("delete from deshabilita_est where id = " & ListView5.FocusedItem.Text)

                    If idioma = "English" Then
                        ' The station number is read from the focused item before actualiza_lv5
                        ' clears the list.
                        hist_aud("0000", "001", "CONFIGURATION CHANGE", "ENABLE STATION " & ListView5.FocusedItem.SubItems(1).Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    Else
                        hist_aud("0000", "001", "CAMBIO CONFIGURACION", "HABILITA ESTACION " & ListView5.FocusedItem.SubItems(1).Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    End If
                    actualiza_lv5()
                    ComboBox2.Text = ""


                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as Button19 for frm_whats_group, which is also loaded through a method named
    ''' cargar_sms.
    ''' </summary>
    Private Sub Button25_Click(sender As Object, e As EventArgs) Handles Button25.Click
        If Me.ListView2.Items.Count > 0 Then
            If Me.ListView2.SelectedItems.Count > 0 Then
                frm_whats_group.cargar_sms(TextBox11.Text, TextBox12.Text)
                frm_whats_group.TopLevel = True
                frm_whats_group.ShowDialog()
            End If
        End If
    End Sub

    ''' <summary>
    ''' TextChanged also runs on pasted text, which the KeyPress filters never see; assigning a
    ''' different Text raises the event again, and the recursion ends once valida_textbox returns
    ''' the text it was given.
    ''' </summary>
    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        TextBox1.Text = valida_textbox(TextBox1.Text)
    End Sub

    ''' <summary>
    ''' Same rewrite through valida_textbox as TextBox1, on top of the KeyPress filter.
    ''' </summary>
    Private Sub TextBox10_TextChanged(sender As Object, e As EventArgs) Handles TextBox10.TextChanged
        TextBox10.Text = valida_textbox(TextBox10.Text)

    End Sub

    ''' <summary>
    ''' Same rewrite through valida_textbox as TextBox1, on top of the uppercase KeyPress filter.
    ''' </summary>
    Private Sub TextBox11_TextChanged(sender As Object, e As EventArgs) Handles TextBox11.TextChanged
        TextBox11.Text = valida_textbox(TextBox11.Text)
    End Sub
End Class

''' <summary>
''' Maintains the SMS recipients set up for one GPRS tag and the types each recipient is linked to.
''' cargar_sms must be called first: it puts the tag in Label1, and every later query and insert
''' reads the tag from there. ListView1 lists rows of sms_msj_tag_gprs_conf. Picking a row shows its
''' port in the radio buttons and fills ListView2 with every type, checked where a row exists in
''' sms_msj_tag_gprs_tipo. Checking or unchecking a type writes the change to that table. All SQL
''' goes through crear_comando, which binds values by position to the ? placeholders.
''' </summary>
Public Class frm_sms_tag_gprs
    Dim lengua As New lenguaje
    ''' <summary>
    ''' Set to 1 by actualiza_lv2 just before it checks an item in code, so ListView2_ItemCheck
    ''' skips its database write for that change; the handler then puts it back to 0.
    ''' </summary>
    Dim val_check As Integer = 0
    ''' <summary>
    ''' Recordsets held as fields so FormClosed can drop them; each loader gives them a new instance
    ''' before opening.
    ''' </summary>
    Dim rst_sms As New ADODB.Recordset
    Dim rst_tipos As New ADODB.Recordset
    Dim rst_tipos_sms As New ADODB.Recordset
    ''' <summary>
    ''' Label1 becomes the tag that every later query and insert reads, so this must run before any
    ''' button is used. ListView2 is cleared because no recipient is selected yet.
    ''' </summary>
    Friend Sub cargar_sms(ByVal tag_gprs As String, ByVal nom_tag_gprs As String)
        Label1.Text() = tag_gprs
        Label2.Text() = nom_tag_gprs
        ListView1.Items.Clear()
        ListView2.Items.Clear()
        actualiza_lv1(tag_gprs)
    End Sub
    Private Sub actualiza_lv1(ByVal tag_gprs As String)
        ' A fresh Recordset is created on each refresh, since the one from the previous call was
        ' closed at its end.
        rst_sms = New ADODB.Recordset
        ListView1.Items.Clear()
        abrir_sql(rst_sms, "select * from sms_msj_tag_gprs_conf where tag = ?", tag_gprs)
        While rst_sms.EOF <> True
            ' Column 0 holds the row id, which the delete and type queries later read back through
            ' FocusedItem.Text.
            Dim lst As ListViewItem = Me.ListView1.Items.Add(rst_sms.Fields("id").Value.ToString())
            ' SubItems.Add returns the new subitem, and its placeholder text is replaced at once
            ' with num_sms; Button1_Click's duplicate check compares against this column.
            lst.SubItems.Add(CStr(1)).Text = rst_sms.Fields("num_sms").Value.ToString()
            ' The reference subitem is added only when the column is neither NULL nor empty, so
            ' rows without one show just two columns.
            If IsDBNull(rst_sms.Fields("referencia").Value) = False Then
                If rst_sms.Fields("referencia").Value.ToString() <> "" Then
                    lst.SubItems.Add(CStr(2)).Text = rst_sms.Fields("referencia").Value.ToString()
                End If
            End If
            lst = Nothing
            rst_sms.MoveNext()
        End While
        rst_sms.Close()

    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            If TextBox1.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter the Phone Number for Messaging", MsgBoxStyle.Critical, "Error")
                Else
                    MsgBox("Ingrese el Número de Teléfono para Envío de Mensajes", MsgBoxStyle.Critical, "Error")
                End If
                Exit Sub
            End If
            ' One port must be chosen, because the radio number becomes the puerto value stored
            ' below.
            If RadioButton1.Checked = False And RadioButton2.Checked = False And RadioButton3.Checked = False And RadioButton4.Checked = False And RadioButton5.Checked = False And RadioButton6.Checked = False And RadioButton7.Checked = False Then
                If idioma = "English" Then
                    MsgBox("Choose Telephony Provider to be Used", MsgBoxStyle.Exclamation, "Error")
                Else
                    MsgBox("Elija el Proveedor de Telefonía que va a usar", MsgBoxStyle.Exclamation, "Error")
                End If
                Exit Sub
            End If

            Dim i As Integer
            If ListView1.Items.Count > 0 Then
                For i = 0 To ListView1.Items.Count - 1
                    ' A number already listed is refused unless port 5 or 6 is chosen. Example:
                    ' with 5551234 listed, a new 5551234 on RadioButton2 is refused, but on
                    ' RadioButton5 it is inserted as a second row.
                    If TextBox1.Text = ListView1.Items.Item(i).SubItems(1).Text And RadioButton6.Checked = False And RadioButton5.Checked = False Then
                        If idioma = "English" Then
                            MsgBox("Number already is Entered", MsgBoxStyle.Critical, "Error")
                        Else
                            MsgBox("El Número Ya esta Ingresado", MsgBoxStyle.Critical, "Error")
                        End If
                        Exit Sub
                    End If
                Next
            End If
            If RadioButton1.Checked = True Then
                ' The tag is passed twice because placeholders bind by position: once for the tag
                ' column and once for the subquery that copies cuenta_mst from tag_gprs.
                ejecutar_sql("Insert into sms_msj_tag_gprs_conf(tag,cuenta,num_sms,puerto,referencia)values(?,(select cuenta_mst from tag_gprs where tag = ?),?,'1',?)", Label1.Text, Label1.Text, TextBox1.Text, TextBox2.Text)
            ElseIf RadioButton2.Checked = True Then
                ejecutar_sql("Insert into sms_msj_tag_gprs_conf(tag,cuenta,num_sms,puerto,referencia)values(?,(select cuenta_mst from tag_gprs where tag = ?),?,'2',?)", Label1.Text, Label1.Text, TextBox1.Text, TextBox2.Text)

            ElseIf RadioButton3.Checked = True Then
                ejecutar_sql("Insert into sms_msj_tag_gprs_conf(tag,cuenta,num_sms,puerto,referencia)values(?,(select cuenta_mst from tag_gprs where tag = ?),?,'3',?)", Label1.Text, Label1.Text, TextBox1.Text, TextBox2.Text)

            ElseIf RadioButton4.Checked = True Then

                ejecutar_sql("Insert into sms_msj_tag_gprs_conf(tag,cuenta,num_sms,puerto,referencia)values(?,(select cuenta_mst from tag_gprs where tag = ?),?,'4',?)", Label1.Text, Label1.Text, TextBox1.Text, TextBox2.Text)
            ElseIf RadioButton5.Checked = True Then
                ejecutar_sql("Insert into sms_msj_tag_gprs_conf(tag,cuenta,num_sms,puerto,referencia)values(?,(select cuenta_mst from tag_gprs where tag = ?),?,'5',?)", Label1.Text, Label1.Text, TextBox1.Text, TextBox2.Text)
            ElseIf RadioButton6.Checked = True Then
                ejecutar_sql("Insert into sms_msj_tag_gprs_conf(tag,cuenta,num_sms,puerto,referencia)values(?,(select cuenta_mst from tag_gprs where tag = ?),?,'6',?)", Label1.Text, Label1.Text, TextBox1.Text, TextBox2.Text)
            ElseIf RadioButton7.Checked = True Then
                ejecutar_sql("Insert into sms_msj_tag_gprs_conf(tag,cuenta,num_sms,puerto,referencia)values(?,(select cuenta_mst from tag_gprs where tag = ?),?,'7',?)", Label1.Text, Label1.Text, TextBox1.Text, TextBox2.Text)

            End If
            ' Inputs and the port choice are reset so the next entry starts blank, then the list
            ' is reloaded to show the new row with its id.
            TextBox1.Text = ""
            TextBox2.Text = ""

            RadioButton1.Checked = False
            RadioButton2.Checked = False
            RadioButton3.Checked = False
            RadioButton4.Checked = False
            RadioButton5.Checked = False
            RadioButton6.Checked = False
            RadioButton7.Checked = False

            actualiza_lv1(Label1.Text)
        Catch ex As Exception
            ' Any error from the inserts is shown to the user and the form stays open.
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If ListView1.Items.Count > 0 Then
            ' Both deletes read FocusedItem, which is the focused row and need not match the
            ' selection. They run before the list is reloaded, while that item still exists.
            If ListView1.SelectedItems.Count > 0 Then
                ejecutar_sql("delete from sms_msj_tag_gprs_conf where  id = ? and tag = ? and num_sms = ?", ListView1.FocusedItem.Text, Label1.Text, ListView1.FocusedItem.SubItems(1).Text)
                ' The type links of the removed recipient are deleted too, keyed by tag and row
                ' id, so no links stay behind in sms_msj_tag_gprs_tipo.
                ejecutar_sql("delete from sms_msj_tag_gprs_tipo where tag = ? and id_sms = ?", Label1.Text, ListView1.FocusedItem.Text)
                actualiza_lv1(Label1.Text)
                ' ListView2 was showing the deleted recipient's types, so it is emptied.
                ListView2.Items.Clear()
            Else
                If idioma = "English" Then
                    MsgBox("You Must Choose a Number for Delete", MsgBoxStyle.Critical, "Error")
                Else
                    MsgBox("Debe Elejir un Número para Eliminar", MsgBoxStyle.Critical, "Error")
                End If
            End If
        Else
            If idioma = "English" Then
                MsgBox("There are no Numbers to Eliminate", MsgBoxStyle.Critical, "Error")
            Else
                MsgBox("No Existen Números para Eliminar", MsgBoxStyle.Critical, "Error")
            End If
        End If
    End Sub
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        ' Setting e.Handled to True drops the keystroke. Digits, control keys such as Backspace
        ' and separators such as space pass; letters and symbols such as + are dropped.
        If Char.IsDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            ' Select Case compares e.Handled, which starts False, with each Boolean case value.
            ' For an apostrophe the first case is False and matches, so the key is dropped. For a
            ' double quote the second case matches. For other punctuation such as - or ( both
            ' cases are True, and Case Else lets the key through.
            Select Case e.Handled
                Case Not e.KeyChar = Chr(39) 'apostrofe
                    e.Handled = True
                Case Not e.KeyChar = Chr(34) 'comillas
                    e.Handled = True
                Case Else
                    e.Handled = False
            End Select
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        ' Same rules as TextBox1, except letters also pass so the reference can hold words.
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            ' As in TextBox1_KeyPress, only the apostrophe and the double quote are dropped among
            ' punctuation marks.
            Select Case e.Handled
                Case Not e.KeyChar = Chr(39) 'apostrofe
                    e.Handled = True
                Case Not e.KeyChar = Chr(34) 'comillas
                    e.Handled = True
                Case Else
                    e.Handled = False
            End Select
        Else
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' ItemCheck fires before the state changes, so Checked still holds the old state. False means
    ''' the type is being checked and a link row is added; True means it is being unchecked and the
    ''' link is deleted.
    ''' </summary>
    Private Sub ListView2_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles ListView2.ItemCheck

        Try
            ' Checks made by actualiza_lv2 arrive with val_check = 1 and are not written back.
            If val_check = 0 Then
                If ListView1.Items.Count > 0 Then
                    If ListView1.SelectedItems.Count > 0 Then
                        If ListView2.Items.Count > 0 Then
                            If ListView2.Items.Item(e.Index).Checked = False Then
                                rst_tipos_sms = New ADODB.Recordset
                                abrir_sql(rst_tipos_sms, "select * from sms_msj_tag_gprs_tipo where id_sms = ? and tag = ? and tipo = ?", ListView1.FocusedItem.Text, Label1.Text, ListView2.Items.Item(e.Index).Text)
                                ' The insert happens only when no link exists yet, so the same
                                ' type is never linked twice to one recipient.
                                If rst_tipos_sms.EOF = True Then
                                    ejecutar_sql("insert into sms_msj_tag_gprs_tipo(tag,id_sms,tipo) values (?,?,?)", Label1.Text, ListView1.FocusedItem.Text, ListView2.Items.Item(e.Index).Text)
                                End If
                                rst_tipos_sms.Close()
                            ElseIf ListView2.Items.Item(e.Index).Checked = True Then
                                ejecutar_sql("delete from sms_msj_tag_gprs_tipo where id_sms = ? and tag = ? and tipo = ?", ListView1.FocusedItem.Text, Label1.Text, ListView2.Items.Item(e.Index).Text)
                            End If
                        End If

                    End If
                End If
            End If
            ' Reset after every event, so only the one programmatic check that raised the flag is
            ' skipped.
            val_check = 0
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub ListView2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView2.SelectedIndexChanged
    End Sub

    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged
        If ListView1.Items.Count > 0 Then
            If ListView1.SelectedItems.Count > 0 Then
                Dim rst As New ADODB.Recordset
                abrir_sql(rst, "select * from sms_msj_tag_gprs_conf where  id = ?", ListView1.FocusedItem.Text)
                While rst.EOF <> True
                    ' puerto was stored as text from '1' to '7', and comparing it with a number
                    ' converts it. A value outside that range leaves the radios as they were.
                    If rst.Fields("puerto").Value = 1 Then
                        RadioButton1.Checked = True
                    ElseIf rst.Fields("puerto").Value = 2 Then
                        RadioButton2.Checked = True
                    ElseIf rst.Fields("puerto").Value = 3 Then
                        RadioButton3.Checked = True
                    ElseIf rst.Fields("puerto").Value = 4 Then
                        RadioButton4.Checked = True
                    ElseIf rst.Fields("puerto").Value = 5 Then
                        RadioButton5.Checked = True
                    ElseIf rst.Fields("puerto").Value = 6 Then
                        RadioButton6.Checked = True
                    ElseIf rst.Fields("puerto").Value = 7 Then
                        RadioButton7.Checked = True
                    End If
                    ' Only the first row is read, since the lookup is by id.
                    Exit While
                End While
                rst.Close()
                rst = Nothing
                ' Reloads ListView2 for the focused recipient.
                actualiza_lv2(Label1.Text, ListView1.FocusedItem.Text)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Lists every row of tipos by name and checks the ones linked to the focused recipient under
    ''' the tag in Label1.
    ''' </summary>
    Private Sub actualiza_lv2(ByVal cuenta As String, ByVal id_sms As Long)
        Try
            rst_tipos_sms = New ADODB.Recordset
            ' The links are opened once and rescanned for each type below.
            abrir_sql(rst_tipos_sms, "select * from sms_msj_tag_gprs_tipo where id_sms = ? and tag = ?", ListView1.FocusedItem.Text, Label1.Text)
            ListView2.Items.Clear()
            rst_tipos = New ADODB.Recordset
            rst_tipos.Open("select * from tipos order by nombre asc", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While rst_tipos.EOF <> True
                ListView2.Items.Add(rst_tipos.Fields("nombre").Value.ToString())
                ' Requery reruns the link query so each scan starts from its first row. Example:
                ' types A, B and C with one link to B run the link query three times and check
                ' only B.
                rst_tipos_sms.Requery()
                While rst_tipos_sms.EOF <> True
                    If rst_tipos_sms.Fields("tipo").Value.ToString() = rst_tipos.Fields("nombre").Value.ToString() Then
                        ' The flag is raised before Checked is set, because that assignment raises
                        ' ListView2_ItemCheck at once; the handler skips the write and clears the
                        ' flag.
                        val_check = 1
                        ListView2.Items(ListView2.Items.Count - 1).Checked = True
                    End If
                    rst_tipos_sms.MoveNext()
                End While
                rst_tipos.MoveNext()
            End While
            rst_tipos.Close()
            rst_tipos_sms.Close()
            ' Cleared again so later user clicks are written to the database, even when nothing
            ' was checked here.
            val_check = 0
        Catch ex As Exception
            ' Errors, such as ListView1 having no focused item, are shown in a message box.
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub frm_sms_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Releases the field recordsets when the form closes.
        rst_sms = Nothing
        rst_tipos = Nothing
        rst_tipos_sms = Nothing
    End Sub

    Private Sub frm_sms_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    End Sub

    Private Sub frm_sms_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Applies the labels for the current language, then clears the port choice so no port is
        ' preselected.
        lengua.lgj_frm_sms_tag_gprs()
        RadioButton1.Checked = False
        RadioButton2.Checked = False
        RadioButton3.Checked = False
        RadioButton4.Checked = False
        RadioButton5.Checked = False
        RadioButton6.Checked = False
        RadioButton7.Checked = False
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        ' The text is replaced by what valida_textbox returns, which also reaches pasted text that
        ' KeyPress never sees.
        TextBox1.Text = valida_textbox(TextBox1.Text)
    End Sub

    Private Sub TextBox2_TextChanged(sender As Object, e As EventArgs) Handles TextBox2.TextChanged
        TextBox2.Text = valida_textbox(TextBox2.Text)
    End Sub

    Private Sub ListView2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ListView2.KeyPress

    End Sub

    ''' <summary>
    ''' Builds a command on the shared connection dbs with one input parameter per value, in order,
    ''' matching the ? placeholders from left to right.
    ''' </summary>
    Private Function crear_comando(ByVal sql As String, ByVal valores() As Object) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As Object In valores
            Dim texto As String = CStr(valor)
            ' Every value is sent as wide text. Its size is the text length but at least 1, so an
            ' empty reference does not get size 0. Example: 5551234 gives size 7.
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto)), texto))
        Next
        Return cmd
    End Function

    Private Sub ejecutar_sql(ByVal sql As String, ByVal ParamArray valores() As Object)
        ' Used for statements that return no rows.
        crear_comando(sql, valores).Execute()
    End Sub

    Private Sub abrir_sql(ByVal rst As ADODB.Recordset, ByVal sql As String, ByVal ParamArray valores() As Object)
        ' The caller creates the Recordset and closes it. It opens with a dynamic, read-only
        ' cursor, and actualiza_lv2 reruns it with Requery.
        rst.Open(crear_comando(sql, valores), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub
End Class

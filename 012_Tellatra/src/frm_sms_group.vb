''' <summary>
''' Maintains the phone numbers of a message group and the types linked to each number. It stores
''' them in the sms_msj_group_conf and sms_msj_group_tipo tables through ADO commands with
''' positional parameters. cargar_sms must be called first: it puts the group key in Label1, and
''' every later query reads that label. Choosing a number in ListView1 selects its provider radio
''' button and fills ListView2 with all types, checking those already linked. Checking or unchecking
''' a type writes straight to the database. The val_check flag keeps the checks set while ListView2
''' is being filled from writing anything.
''' </summary>
Public Class frm_sms_group
    Dim lengua As New lenguaje
    Dim val_check As Integer = 0
    Dim rst_sms As New ADODB.Recordset
    Dim rst_tipos As New ADODB.Recordset
    Dim rst_tipos_sms As New ADODB.Recordset
    ''' <summary>
    ''' Builds a command on the shared connection dbs and binds each value, in order, to the next ?
    ''' marker, because the parameters have no names. Integer values go in as 4-byte adInteger.
    ''' Anything else goes through CStr as adVarWChar, sized to its length but never below 1, so an
    ''' empty string still gets a positive size.
    ''' </summary>
    Private Function comando(ByVal sql As String, ByVal ParamArray valores() As Object) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As Object In valores
            If TypeOf valor Is Integer Then
                cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 4, valor))
            Else
                Dim texto As String = CStr(valor)
                cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(Len(texto), 1), texto))
            End If
        Next
        Return cmd
    End Function
    ''' <summary>
    ''' Entry point for the form. It stores the group key and display name in the labels, then
    ''' clears both lists so that no type list from an earlier group stays visible.
    ''' </summary>
    Friend Sub cargar_sms(ByVal grupo As String, ByVal nom_grupo As String)
        Label1.Text = grupo
        Label2.Text = nom_grupo
        ListView1.Items.Clear()
        ListView2.Items.Clear()
        actualiza_lv1(grupo)
    End Sub
    ''' <summary>
    ''' Reloads ListView1 from every configuration row of the group. The item text is the row id,
    ''' subitem 1 is the number and subitem 2 is the reference. Other handlers read the id back with
    ''' CInt/CLng, so the id must stay the item text.
    ''' </summary>
    Private Sub actualiza_lv1(ByVal grupo As String)
        rst_sms = New ADODB.Recordset
        Dim it_sms As ListViewItem
        ListView1.Items.Clear()
        ' Cursor type 2 is adOpenDynamic.
        rst_sms.Open(comando("select * from sms_msj_group_conf where grupo = ?", grupo), , 2)
        Do While Not rst_sms.EOF
            it_sms = ListView1.Items.Add(rst_sms.Fields("id").Value.ToString)
            it_sms.SubItems.Add(1).Text = rst_sms.Fields("num_sms").Value.ToString
            ' The reference subitem is added only when the field is neither Null nor empty, so
            ' some items have no subitem 2.
            If Not IsDBNull(rst_sms.Fields("referencia").Value) Then
                If Not rst_sms.Fields("referencia").Value.ToString = "" Then
                    it_sms.SubItems.Add(2).Text = rst_sms.Fields("referencia").Value.ToString
                End If
            End If

            it_sms = Nothing
            rst_sms.MoveNext()
        Loop
        rst_sms.Close()
    End Sub
    ''' <summary>
    ''' Validates the input, inserts one configuration row for the group and resets the inputs. The
    ''' number must be non-empty and a provider must be chosen. Any exception is only shown in a
    ''' message box.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            If TextBox1.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter the Phone Number for Messaging", vbCritical, "Error")
                Else
                    MsgBox("Ingrese el Número de Teléfono para Envío de Mensajes", vbCritical, "Error")
                End If
            ElseIf RadioButton1.Checked = False And RadioButton2.Checked = False And RadioButton3.Checked = False And RadioButton4.Checked = False And RadioButton5.Checked = False And RadioButton6.Checked = False And RadioButton7.Checked = False Then
                If idioma = "English" Then
                    MsgBox("Choose Telephony Provider to be Used", vbExclamation, "Error")
                Else
                    MsgBox("Elija el Proveedor de Telefonía que va a usar", vbExclamation, "Error")
                End If
            Else
                Dim i As Integer
                ' Rejects a number already in the list, except when provider 5 or 6 is chosen.
                ' With one of those two, the same number can be stored again under another row.
                If ListView1.Items.Count > 0 Then
                    For i = 0 To ListView1.Items.Count - 1
                        If TextBox1.Text = ListView1.Items(i).SubItems(1).Text Then
                            If RadioButton6.Checked = False And RadioButton5.Checked = False Then
                                If idioma = "English" Then
                                    MsgBox("Number already is Entered", vbCritical, "Error")
                                Else
                                    MsgBox("El Número Ya esta Ingresado", vbCritical, "Error")
                                End If
                                Exit Sub
                            End If
                        End If
                    Next
                End If
                ' The checked radio button picks the literal puerto value, 1 to 7. Only that value
                ' differs between the seven inserts. The group comes from Label1, not from user
                ' input.
                If RadioButton1.Checked Then
                    comando("Insert into sms_msj_group_conf(grupo,num_sms,puerto,referencia)values(?,?,'1',?)", Label1.Text, TextBox1.Text, TextBox2.Text).Execute()
                ElseIf RadioButton2.Checked Then
                    comando("Insert into sms_msj_group_conf(grupo,num_sms,puerto,referencia)values(?,?,'2',?)", Label1.Text, TextBox1.Text, TextBox2.Text).Execute()
                ElseIf RadioButton3.Checked Then
                    comando("Insert into sms_msj_group_conf(grupo,num_sms,puerto,referencia)values(?,?,'3',?)", Label1.Text, TextBox1.Text, TextBox2.Text).Execute()
                ElseIf RadioButton4.Checked Then
                    comando("Insert into sms_msj_group_conf(grupo,num_sms,puerto,referencia)values(?,?,'4',?)", Label1.Text, TextBox1.Text, TextBox2.Text).Execute()
                ElseIf RadioButton5.Checked Then
                    comando("Insert into sms_msj_group_conf(grupo,num_sms,puerto,referencia)values(?,?,'5',?)", Label1.Text, TextBox1.Text, TextBox2.Text).Execute()
                ElseIf RadioButton6.Checked Then
                    comando("Insert into sms_msj_group_conf(grupo,num_sms,puerto,referencia)values(?,?,'6',?)", Label1.Text, TextBox1.Text, TextBox2.Text).Execute()
                ElseIf RadioButton7.Checked Then
                    comando("Insert into sms_msj_group_conf(grupo,num_sms,puerto,referencia)values(?,?,'7',?)", Label1.Text, TextBox1.Text, TextBox2.Text).Execute()
                End If
                ' Clears the entry fields and all radio buttons before reloading, so the next
                ' entry starts with no provider chosen.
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
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the focused number's configuration row, then its type links for the group, and
    ''' refreshes both lists. The focused item is used even though the check is on SelectedItems.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If ListView1.Items.Count > 0 Then
            If ListView1.SelectedItems.Count > 0 Then
                comando("delete from sms_msj_group_conf where id = ? and grupo = ? and num_sms = ?", CInt(ListView1.FocusedItem.Text), Label1.Text, ListView1.FocusedItem.SubItems(1).Text).Execute()
                ' The type links are matched by id_sms alone within the group, so every type
                ' linked to that configuration row is removed.
                comando("delete from sms_msj_group_tipo where grupo = ? and id_sms = ?", Label1.Text, ListView1.FocusedItem.Text).Execute()
                actualiza_lv1(Label1.Text)
                ListView2.Items.Clear()
            Else
                If idioma = "English" Then
                    MsgBox("You Must Choose a Number for Delete", vbCritical, "Error")
                Else
                    MsgBox("Debe Elejir un Número para Eliminar", vbCritical, "Error")
                End If
            End If
        Else
            If idioma = "English" Then
                MsgBox("There are no Numbers to Eliminate", vbCritical, "Error")
            Else
                MsgBox("No Existen Números para Eliminar", vbCritical, "Error")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Accepts digits, control keys such as backspace, and separators such as space. It also
    ''' accepts punctuation other than quote characters and rejects everything else.
    ''' </summary>
    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        If Char.IsDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            ' e.Handled starts as False, so each comparison is true only when the key is that
            ' quote. Single and double quotes are rejected; other punctuation falls through to be
            ' accepted.
            If e.Handled = (e.KeyChar <> "'") Then
                e.Handled = True
            ElseIf e.Handled = (e.KeyChar <> Chr(34)) Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Same filter as the number box, but it also accepts letters.
    ''' </summary>
    Private Sub TextBox2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox2.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            If e.Handled = (e.KeyChar <> "'") Then
                e.Handled = True
            ElseIf e.Handled = (e.KeyChar <> Chr(34)) Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' ItemCheck fires before the checked state changes. When an item still reads unchecked, the
    ''' user is checking it, so a link row is inserted. When it reads checked, the user is
    ''' unchecking it, so the link row is deleted.
    ''' </summary>
    Private Sub ListView2_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles ListView2.ItemCheck
        Try
            ' Checks set by actualiza_lv2 come in with val_check = 1 and are skipped, so filling
            ' the list writes nothing.
            If val_check = 0 Then
                If ListView1.Items.Count > 0 Then
                    If ListView1.SelectedItems.Count > 0 Then
                        If ListView2.Items.Count > 0 Then
                            If ListView2.Items(e.Index).Checked = False Then
                                rst_tipos_sms = New ADODB.Recordset
                                rst_tipos_sms.Open(comando("select * from sms_msj_group_tipo where id_sms = ? and grupo = ? and tipo = ?", ListView1.FocusedItem.Text, Label1.Text, ListView2.Items(e.Index).Text), , 2)
                                ' Inserts only when no link row exists yet, so no duplicate tipo
                                ' rows are made for the same number.
                                If rst_tipos_sms.EOF Then
                                    comando("insert into sms_msj_group_tipo(grupo,id_sms,tipo) values (?,?,?)", Label1.Text, ListView1.FocusedItem.Text, ListView2.Items(e.Index).Text).Execute()
                                End If
                                rst_tipos_sms.Close()
                            ElseIf ListView2.Items(e.Index).Checked = True Then
                                comando("delete from sms_msj_group_tipo where id_sms = ? and grupo = ? and tipo = ?", ListView1.FocusedItem.Text, Label1.Text, ListView2.Items(e.Index).Text).Execute()
                            End If
                        End If
                    End If
                End If
            End If
            ' Reset after every event, so only the one programmatic check that follows a set to 1
            ' is suppressed.
            val_check = 0
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub
    Private Sub ListView2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView2.SelectedIndexChanged
    End Sub
    ''' <summary>
    ''' Loads the focused configuration row and checks the radio button matching its puerto. Values
    ''' outside 1 to 7 leave the radio buttons as they were. Then it rebuilds the type list for that
    ''' number.
    ''' </summary>
    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged
        If ListView1.Items.Count > 0 Then
            If ListView1.SelectedItems.Count > 0 Then
                Dim rst_puerto As New ADODB.Recordset
                rst_puerto.Open(comando("select * from sms_msj_group_conf where id = ?", CInt(ListView1.FocusedItem.Text)), , 2)
                If Not rst_puerto.EOF Then
                    If rst_puerto.Fields("puerto").Value = 1 Then
                        RadioButton1.Checked = True
                    ElseIf rst_puerto.Fields("puerto").Value = 2 Then
                        RadioButton2.Checked = True
                    ElseIf rst_puerto.Fields("puerto").Value = 3 Then
                        RadioButton3.Checked = True
                    ElseIf rst_puerto.Fields("puerto").Value = 4 Then
                        RadioButton4.Checked = True
                    ElseIf rst_puerto.Fields("puerto").Value = 5 Then
                        RadioButton5.Checked = True
                    ElseIf rst_puerto.Fields("puerto").Value = 6 Then
                        RadioButton6.Checked = True
                    ElseIf rst_puerto.Fields("puerto").Value = 7 Then
                        RadioButton7.Checked = True
                    End If
                End If
                rst_puerto.Close()
                rst_puerto = Nothing
                actualiza_lv2(Label1.Text, CLng(ListView1.FocusedItem.Text))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Lists every row of tipos by name and checks those that have a link row for the focused
    ''' number and the group in Label1. The parameters are not used in the queries. Example: with
    ''' types A, B and C, and only B linked, all three are listed and only B is checked.
    ''' </summary>
    Private Sub actualiza_lv2(ByVal cuenta As String, ByVal id_sms As Long)
        Try
            rst_tipos_sms = New ADODB.Recordset
            rst_tipos_sms.Open(comando("select * from sms_msj_group_tipo where id_sms = ? and grupo = ?", ListView1.FocusedItem.Text, Label1.Text), , 2)
            ListView2.Items.Clear()
            rst_tipos = New ADODB.Recordset
            rst_tipos.Open("select * from tipos order by nombre asc", dbs, 2)
            Do While Not rst_tipos.EOF
                ListView2.Items.Add(rst_tipos.Fields("nombre").Value.ToString)
                ' Requery re-reads the link rows, bringing the cursor back to the start, so they
                ' are scanned again for each type.
                rst_tipos_sms.Requery()
                Do While Not rst_tipos_sms.EOF
                    If rst_tipos_sms.Fields("tipo").Value.ToString = rst_tipos.Fields("nombre").Value.ToString Then
                        ' Set right before each programmatic check so that ListView2_ItemCheck
                        ' skips the database write.
                        val_check = 1
                        ListView2.Items(ListView2.Items.Count - 1).Checked = True
                    End If
                    rst_tipos_sms.MoveNext()
                Loop
                rst_tipos.MoveNext()
            Loop
            rst_tipos.Close()
            rst_tipos_sms.Close()
            ' Also reset here in case the last programmatic check did not fire ItemCheck.
            val_check = 0
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub
    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Drops the references to the form-level recordsets when the form closes.
    ''' </summary>
    Private Sub frm_sms_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        rst_sms = Nothing
        rst_tipos = Nothing
        rst_tipos_sms = Nothing
    End Sub
    Private Sub frm_sms_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    End Sub
    ''' <summary>
    ''' Applies the interface language through lengua, then leaves no provider chosen, so the user
    ''' has to pick one before adding a number.
    ''' </summary>
    Private Sub frm_sms_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_sms_group()
        RadioButton1.Checked = False
        RadioButton2.Checked = False
        RadioButton3.Checked = False
        RadioButton4.Checked = False
        RadioButton5.Checked = False
        RadioButton6.Checked = False
        RadioButton7.Checked = False
    End Sub

    ''' <summary>
    ''' Replaces the typed text with what valida_textbox returns.
    ''' </summary>
    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        TextBox1.Text = valida_textbox(TextBox1.Text)
    End Sub

    Private Sub TextBox2_TextChanged(sender As Object, e As EventArgs) Handles TextBox2.TextChanged
        TextBox2.Text = valida_textbox(TextBox2.Text)
    End Sub
End Class

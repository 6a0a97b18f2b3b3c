''' <summary>
''' Fills ListView1 with account rows read through the shared connection dbs, exports that list to a
''' spreadsheet file, and opens a detail dialog when a row is double-clicked. Load fills ComboBox1
''' with group names from grupos, with a blank first entry meaning no group filter, and leaves all
''' four radio buttons unchecked. RadioButton1 and RadioButton2 list rows flagged '1' in apertura or
''' cierre, either all of them or only the accounts linked to the chosen group through grupos1.
''' RadioButton3 and RadioButton4 walk particiones and list each account and partition pair that has
''' no such flagged row. The group filter is read only at the moment a radio button becomes checked,
''' and export and double-click both rely on the fixed column order the listing handlers build.
''' </summary>
Public Class Frm_ctr_aper_cie
    ''' <summary>
    ''' Shared by the RadioButton3 and RadioButton4 handlers, which each assign a new recordset here
    ''' before walking particiones; FormClosed drops the reference.
    ''' </summary>
    Dim rst_part As ADODB.Recordset
    Dim lengua As New lenguaje

    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a quoted SQL literal, e.g. ab'c
    ''' becomes ab''c; every query in this form that uses form or row text passes it through here.
    ''' </summary>
    Private Function sql_texto(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    Private Sub Frm_ctr_aper_cie_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        rst_part = Nothing
    End Sub

    Private Sub Frm_ctr_aper_cie_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Escape closes the form. This matters because the form has no control box.
        If e.KeyValue = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub Frm_ctr_aper_cie_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dim rst As New ADODB.Recordset
        Try
            ' Runs before the controls are reset and filled, and inside the Try, so a failure here
            ' skips the combo fill.
            lengua.lgj_frm_ctr_aper_cie()

            ListView1.Items.Clear()

            ' Unchecking all four buttons means no list is built at start; a handler that fires on
            ' this does nothing because each one acts only when its own button is checked.
            RadioButton1.Checked = False
            RadioButton2.Checked = False
            RadioButton3.Checked = False
            RadioButton4.Checked = False

            ComboBox1.Items.Clear()
            ' The blank entry lets the user choose no group; the first two handlers test
            ' ComboBox1.Text = "" to decide between listing all rows and filtering by group.
            ComboBox1.Items.Add("")
            ' The same cursor and lock types are used for every query in this form.
            rst.Open("Select * from grupos", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' One combo entry per grupos row, in recordset order; duplicate names appear as
            ' duplicate entries.
            Do While Not rst.EOF
                ComboBox1.Items.Add(rst.Fields("nombre").Value.ToString)
                rst.MoveNext()
            Loop
            rst.Close()
            rst = Nothing

        Catch ex As Exception
            rst = Nothing
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' CheckedChanged fires both when this button gains and when it loses the check; only the
    ''' checked case rebuilds the list.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton1.CheckedChanged
        Dim rst As ADODB.Recordset
        Dim rst1 As ADODB.Recordset
        Try
            If RadioButton1.Checked = True Then
                ' With no group chosen, every apertura row whose apertura column is '1' is listed,
                ' one list line per row.
                If ComboBox1.Text = "" Then
                    ListView1.Items.Clear()
                    rst = New ADODB.Recordset
                    rst.Open("select * from apertura where apertura = '1'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While Not rst.EOF
                        ' The numeric argument to SubItems.Add only becomes the initial text and
                        ' is overwritten at once; column order comes from the order of the Add
                        ' calls: cuenta_mst, nom_cuenta, num_part, particion. Export and
                        ' double-click read subitems 1, 2 and 3 by that order.
                        With ListView1.Items.Add(rst.Fields("cuenta_mst").Value.ToString)
                            .SubItems.Add(1).Text = rst.Fields("nom_cuenta").Value.ToString
                            .SubItems.Add(2).Text = rst.Fields("num_part").Value.ToString
                            .SubItems.Add(3).Text = rst.Fields("particion").Value.ToString
                        End With

                        rst.MoveNext()
                    End While
                    rst.Close()
                    rst = Nothing
                Else
                    ListView1.Items.Clear()
                    rst1 = New ADODB.Recordset
                    ' Joins grupos to grupos1 on grupos.id = grupos1.id_grupo to get every
                    ' cuenta_mst assigned to the group whose name is the combo text.
                    rst1.Open("select grupos1.cuenta_mst,grupos1.id_grupo,grupos.id, grupos.nombre  from grupos1, grupos  where grupos.nombre = '" & sql_texto(ComboBox1.Text) & "' and grupos.id = grupos1.id_grupo", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    Do While Not rst1.EOF
                        rst = New ADODB.Recordset
                        ' One query per account in the group; only the first matching row is
                        ' listed, so an account with three flagged apertura rows gives one line
                        ' here but three lines when no group is chosen.
                        rst.Open("select * from apertura where apertura = '1' and cuenta_mst = '" & sql_texto(rst1.Fields("cuenta_mst").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not rst.EOF Then
                            With ListView1.Items.Add(rst.Fields("cuenta_mst").Value.ToString)
                                .SubItems.Add(1).Text = rst.Fields("nom_cuenta").Value.ToString
                                .SubItems.Add(2).Text = rst.Fields("num_part").Value.ToString
                                .SubItems.Add(3).Text = rst.Fields("particion").Value.ToString
                            End With
                        End If
                        rst.Close()
                        rst = Nothing
                        rst1.MoveNext()
                    Loop

                    rst1.Close()
                    rst1 = Nothing
                End If
            End If

        Catch ex As Exception
            ' The error text is shown and any rows already added stay in the list.
            If Not rst Is Nothing Then rst = Nothing
            If Not rst1 Is Nothing Then rst1 = Nothing
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as RadioButton1, but against the cierre table and its cierre column.
    ''' </summary>
    Private Sub RadioButton2_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton2.CheckedChanged
        Dim rst As ADODB.Recordset
        Try
            If RadioButton2.Checked = True Then
                If ComboBox1.Text = "" Then
                    ListView1.Items.Clear()
                    rst = New ADODB.Recordset
                    rst.Open("select * from cierre where cierre = '1'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While Not rst.EOF
                        With ListView1.Items.Add(rst.Fields("cuenta_mst").Value.ToString)
                            .SubItems.Add(1).Text = rst.Fields("nom_cuenta").Value.ToString
                            .SubItems.Add(2).Text = rst.Fields("num_part").Value.ToString
                            .SubItems.Add(3).Text = rst.Fields("particion").Value.ToString
                        End With

                        rst.MoveNext()
                    End While
                    rst.Close()
                    rst = Nothing
                Else
                    ListView1.Items.Clear()
                    ' In this branch rst1 is a local of the Else block, so the Catch below only
                    ' handles rst.
                    Dim rst1 As New ADODB.Recordset
                    rst1.Open("select grupos1.cuenta_mst,grupos1.id_grupo,grupos.id, grupos.nombre  from grupos1, grupos  where grupos.nombre = '" & sql_texto(ComboBox1.Text) & "' and grupos.id = grupos1.id_grupo", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    Do While Not rst1.EOF
                        rst = New ADODB.Recordset
                        rst.Open("select * from cierre where cierre = '1' and cuenta_mst = '" & sql_texto(rst1.Fields("cuenta_mst").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not rst.EOF Then
                            With ListView1.Items.Add(rst.Fields("cuenta_mst").Value.ToString)
                                .SubItems.Add(1).Text = rst.Fields("nom_cuenta").Value.ToString
                                .SubItems.Add(2).Text = rst.Fields("num_part").Value.ToString
                                .SubItems.Add(3).Text = rst.Fields("particion").Value.ToString
                            End With
                        End If
                        rst.Close()
                        rst = Nothing
                        rst1.MoveNext()
                    Loop

                    rst1.Close()
                    rst1 = Nothing
                End If


            End If

        Catch ex As Exception
            If Not rst Is Nothing Then
                If rst.State > 0 Then
                    rst.Close()
                    rst = Nothing
                End If
            End If
            MsgBox(ex.Message)
            Err.Clear()
        End Try

    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Lists the inverse of RadioButton1: particiones rows with no apertura row flagged '1' for the
    ''' same pair; ComboBox1 is not consulted here.
    ''' </summary>
    Private Sub RadioButton3_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton3.CheckedChanged
        Dim rst_ap As ADODB.Recordset
        Try
            If RadioButton3.Checked = True Then
                ListView1.Items.Clear()
                rst_part = New ADODB.Recordset
                rst_part.Open("select * from particiones", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                While Not rst_part.EOF
                    ' Rows whose cuenta_mst is null or an empty string are skipped; they are
                    ' neither checked nor listed.
                    If Not IsDBNull(rst_part.Fields("cuenta_mst").Value) Then
                        If Not rst_part.Fields("cuenta_mst").Value.ToString = "" Then
                            rst_ap = New ADODB.Recordset
                            ' The match needs both cuenta_mst and num_part, e.g. a particiones row
                            ' with account A1 and num_part 2 is listed unless apertura holds A1, 2
                            ' with apertura = '1'.
                            rst_ap.Open("select * from apertura where cuenta_mst = '" & sql_texto(rst_part.Fields("cuenta_mst").Value.ToString) & "' and num_part = '" & sql_texto(rst_part.Fields("num_part").Value.ToString) & "' and apertura = '1'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            ' EOF means no flagged row exists, and that is the case that gets
                            ' listed; the list line is built from the particiones row itself.
                            If rst_ap.EOF Then
                                With ListView1.Items.Add(rst_part.Fields("cuenta_mst").Value.ToString)
                                    .SubItems.Add(1).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                    .SubItems.Add(2).Text = rst_part.Fields("num_part").Value.ToString
                                    .SubItems.Add(3).Text = rst_part.Fields("particion").Value.ToString
                                End With
                            End If
                            ' Closed on every pass; the next pass opens a fresh recordset object.
                            rst_ap.Close()
                        End If
                    End If

                    rst_part.MoveNext()

                End While

                rst_part.Close()
                rst_ap = Nothing
            End If
        Catch ex As Exception
            If Not rst_ap Is Nothing Then
                If rst_ap.State > 0 Then
                    rst_ap.Close()
                    rst_ap = Nothing
                End If
            End If
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as RadioButton3, checking the cierre table and its cierre column instead of
    ''' apertura.
    ''' </summary>
    Private Sub RadioButton4_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton4.CheckedChanged
        Dim rst_ci As ADODB.Recordset
        Try
            If RadioButton4.Checked = True Then
                ListView1.Items.Clear()
                rst_part = New ADODB.Recordset
                rst_part.Open("select * from particiones", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                While Not rst_part.EOF
                    If Not IsDBNull(rst_part.Fields("cuenta_mst").Value) Then
                        If Not rst_part.Fields("cuenta_mst").Value.ToString = "" Then
                            rst_ci = New ADODB.Recordset
                            rst_ci.Open("select * from cierre where cuenta_mst = '" & sql_texto(rst_part.Fields("cuenta_mst").Value.ToString) & "' and num_part = '" & sql_texto(rst_part.Fields("num_part").Value.ToString) & "' and cierre = '1'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rst_ci.EOF Then
                                With ListView1.Items.Add(rst_part.Fields("cuenta_mst").Value.ToString)
                                    .SubItems.Add(1).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                    .SubItems.Add(2).Text = rst_part.Fields("num_part").Value.ToString
                                    .SubItems.Add(3).Text = rst_part.Fields("particion").Value.ToString
                                End With
                            End If
                            rst_ci.Close()
                        End If
                    End If
                    rst_part.MoveNext()
                End While

                rst_part.Close()
                rst_ci = Nothing
            End If
        Catch ex As Exception
            If Not rst_ci Is Nothing Then
                If rst_ci.State > 0 Then
                    rst_ci.Close()
                    rst_ci = Nothing
                End If
            End If
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub ExportarAExcelToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExportarAExcelToolStripMenuItem.Click

        Dim rst As New ADODB.Recordset

        Try

            ' Export only runs for the RadioButton1 or RadioButton2 listings; with RadioButton3 or
            ' RadioButton4 checked, or none, the click does nothing and shows no message.
            If RadioButton1.Checked = True Or RadioButton2.Checked = True Then
                ' Builds a disconnected recordset with five text fields; fields must be appended
                ' before Open, since Open without a source creates the empty in-memory set from
                ' them.
                With rst.Fields
                    .Append("cuenta_mst", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("particion", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("nom_cuenta", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("num_part", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("estado", ADODB.DataTypeEnum.adVarWChar, 100, ADODB.FieldAttributeEnum.adFldIsNullable)
                End With
                rst.Open()
                If ListView1.Items.Count > 0 Then
                    For i As Integer = 0 To ListView1.Items.Count - 1
                        With rst
                            .AddNew()
                            ' Empty cells are written as "" rather than left as null, even though
                            ' the fields allow nulls.
                            If Not ListView1.Items(i).Text = "" Then
                                .Fields("cuenta_mst").Value = ListView1.Items(i).Text
                            Else
                                .Fields("cuenta_mst").Value = ""
                            End If
                            If Not ListView1.Items(i).SubItems.Item(1).Text = "" Then
                                .Fields("nom_cuenta").Value = ListView1.Items(i).SubItems.Item(1).Text
                            Else
                                .Fields("nom_cuenta").Value = ""
                            End If
                            ' Subitem 3 holds particion and subitem 2 holds num_part, matching the
                            ' order the listing handlers add them.
                            If Not ListView1.Items(i).SubItems.Item(3).Text = "" Then
                                .Fields("particion").Value = ListView1.Items(i).SubItems.Item(3).Text
                            Else
                                .Fields("particion").Value = ""
                            End If
                            If Not ListView1.Items(i).SubItems.Item(2).Text = "" Then
                                .Fields("num_part").Value = ListView1.Items(i).SubItems.Item(2).Text
                            Else
                                .Fields("num_part").Value = ""
                            End If
                            ' The estado text comes from whichever of the two buttons is checked
                            ' at export time: "Abierto" for RadioButton1, "Cerrado" for
                            ' RadioButton2.
                            If RadioButton1.Checked = True Then

                                .Fields("estado").Value = "Abierto"

                            ElseIf RadioButton2.Checked = True Then
                                .Fields("estado").Value = "Cerrado"
                            End If
                        End With

                    Next

                End If
                ' After AddNew the cursor rests on the last added record, so EOF is False when the
                ' list had at least one row; with an empty list EOF stays True and the no-records
                ' message is shown instead.
                If rst.EOF = False Then
                    SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                    SaveFileDialog1.Title = "Guardar Como"
                    ' Cancelling clears FileName so the next test treats a cancelled dialog the
                    ' same as an empty name and shows the no-file message.
                    If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""
                    If Not SaveFileDialog1.FileName = "" Then
                        ' reporte_excel gets the in-memory recordset and the chosen path; the
                        ' global idioma only selects the language of the messages around it.
                        Call reporte_excel(rst, SaveFileDialog1.FileName)
                    Else
                        If idioma = "English" Then
                            MsgBox("No file Selected", MsgBoxStyle.Exclamation)
                        Else
                            MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                        End If
                    End If

                Else
                    If idioma = "English" Then
                        MsgBox("There are no Records")
                    Else
                        MsgBox("No Existen Registros")
                    End If
                End If
                rst.Close()
                rst = Nothing
            End If

        Catch ex As Exception
            ' The recordset is closed here as well, before the error is cleared.
            MsgBox(ex.Message)
            rst.Close()
            rst = Nothing
            Err.Clear()
        End Try
    End Sub

    Private Sub ListView1_DoubleClick(sender As Object, e As EventArgs) Handles ListView1.DoubleClick
        If ListView1.Items.Count > 0 Then
            ' Requires a selection, but the row used below is FocusedItem, the one with keyboard
            ' focus.
            If ListView1.SelectedItems.Count > 0 Then
                Dim rst_detalle As New ADODB.Recordset
                ' Looks up the focused row in particiones by its cuenta_mst (item text) and
                ' num_part (subitem 2), the same pair the listing handlers match on.
                rst_detalle.Open("select cuenta_mst,num_part,nom_cuenta,particion from particiones where cuenta_mst = '" & sql_texto(ListView1.FocusedItem.Text) & "' and num_part = '" & sql_texto(ListView1.FocusedItem.SubItems(2).Text) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' When no particiones row matches, placeholder text in the idioma language is
                ' passed for name and partition, so the dialog still opens.
                If rst_detalle.EOF Then
                    If idioma = "English" Then
                        frm_dat_ev.historia(ListView1.FocusedItem.Text, ListView1.FocusedItem.SubItems(2).Text, "NO FOUND", "NO FOUND")
                    Else
                        frm_dat_ev.historia(ListView1.FocusedItem.Text, ListView1.FocusedItem.SubItems(2).Text, "NO ENCONTRADO", "NO ENCONTRADO")
                    End If

                    frm_dat_ev.ShowDialog()
                Else
                    ' Otherwise nom_cuenta and particion come from the first matching particiones
                    ' row; historia always receives the four strings before ShowDialog is called.
                    frm_dat_ev.historia(ListView1.FocusedItem.Text, ListView1.FocusedItem.SubItems(2).Text, rst_detalle.Fields("nom_cuenta").Value.ToString, rst_detalle.Fields("particion").Value.ToString)
                    frm_dat_ev.ShowDialog()
                End If
                rst_detalle.Close()
                rst_detalle = Nothing
            End If

        End If
    End Sub
End Class

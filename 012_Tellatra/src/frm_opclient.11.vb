' Builds a client label listing and either shows it through the report form or writes it to a
' spreadsheet file, fills ListView1 with the client list, and keeps the form's filter controls
' consistent. Every path reads the shared recordset rst_clientes: each pass first calls Requery,
' and any pass that filters it clears the filter afterwards so the next user sees every client.
' ComboBox1 holds a group name and ComboBox2 a second filter; their Leave handlers clear each
' other so only one keeps text. cuenta_tmp carries an account code from one step to the next, so
' the matching row can be selected once the list is rebuilt.
Imports ADODB

Imports System.IO

Partial Public Class frm_opclient
    Inherits System.Windows.Forms.Form

    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton

    ''' <summary>
    ''' Account code to select in ListView1. When it is non-empty, act_lv1 selects the first
    ''' matching row and then clears it, while Button1_Click selects the row but leaves it set. If
    ''' no row matches, the value stays set, so a later rebuild can still select it.
    ''' </summary>
    Dim cuenta_tmp As String
    ''' <summary>
    ''' CheckBox5 chooses the output. When it is unchecked, rows go into the report table and are
    ''' shown; when it is checked, rows go into a recordset held only in memory and are exported to
    ''' a file. If ComboBox2 has text, neither Select Case branch matches and no rows are added.
    ''' </summary>
    Private Sub etiq_cliente()
        Try


            If CheckBox5.Checked = False Then
                Dim rpt As New reportviewer
                carga_logo(rpt)
                Dim dt As DataTable = rpt.Tables("rpt_etiq_cliente")
                Dim dctm As DataRow
                ' Select Case True runs only the first Case whose expression evaluates to True.
                ' The two cases here exclude each other, because ComboBox1 is either empty or not.
                Select Case True
                    Case ComboBox2.Text = "" And Not ComboBox1.Text = ""
                        Dim rst As New Recordset
                        Try
                        ' Joins group membership to the group named in ComboBox1. Doubling single
                        ' quotes keeps a name such as O'Neil literal: it is sent as 'O''Neil'.
                        rst.Open("select grupos1.cuenta_mst,grupos1.id_grupo,grupos.id, grupos.nombre " & _
                                 " from grupos1, grupos " & _
                                 " where grupos.nombre = '" & Replace(ComboBox1.Text, "'", "''") & "' and grupos.id = grupos1.id_grupo", _
                                 dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        Do Until rst.EOF
                            ' Requery resets rst_clientes before each member's filter is applied,
                            ' so the inner loop starts from the first record that matches that
                            ' account.
                            rst_clientes.Requery()
                            rst_clientes.Filter = "cuenta = '" & rst.Fields.Item("cuenta_mst").Value.ToString & "'"
                            Do Until rst_clientes.EOF
                                dctm = dt.NewRow
                                dctm.Item("cuenta_mst") = rst_clientes.Fields.Item("cuenta").Value.ToString
                                If Not IsDBNull(rst_clientes.Fields.Item("nombre").Value) Then
                                    dctm.Item("nom_cuenta") = valida_text_rep(rst_clientes.Fields.Item("nombre").Value.ToString)
                                End If
                                If Not IsDBNull(rst_clientes.Fields.Item("Ciudad").Value) Then
                                    dctm.Item("ciudad") = rst_clientes.Fields.Item("Ciudad").Value.ToString
                                End If
                                If Not IsDBNull(rst_clientes.Fields.Item("direccion").Value) Then
                                    dctm.Item("direccion") = valida_text_rep(rst_clientes.Fields.Item("direccion").Value.ToString)
                                End If
                                dt.Rows.Add(dctm)
                                rst_clientes.MoveNext()
                            Loop
                            ' The filter is cleared so that the next Requery and any other method
                            ' reading rst_clientes see all clients.
                            rst_clientes.Filter = ""
                            rst.MoveNext()
                        Loop
                        rst.Close()
                        Finally
                            ' The Finally block runs even when the query or the loop throws, so
                            ' the shared rst_clientes is never left filtered and the group
                            ' recordset is closed if it is still open.
                            rst_clientes.Filter = ""
                            If rst.State > 0 Then rst.Close()
                        End Try
                    Case ComboBox2.Text = "" And ComboBox1.Text = ""
                        ComboBox1.Text = ""
                        ' Requery rewinds rst_clientes, which an earlier pass may have left at
                        ' EOF, so every client is copied into the table.
                        rst_clientes.Requery()
                        Do Until rst_clientes.EOF
                            dctm = dt.NewRow
                            dctm.Item("cuenta_mst") = rst_clientes.Fields.Item("cuenta").Value.ToString
                            If Not IsDBNull(rst_clientes.Fields.Item("nombre").Value) Then
                                dctm.Item("nom_cuenta") = valida_text_rep(rst_clientes.Fields.Item("nombre").Value.ToString)
                            End If
                            If Not IsDBNull(rst_clientes.Fields.Item("Ciudad").Value) Then
                                dctm.Item("ciudad") = rst_clientes.Fields.Item("Ciudad").Value.ToString
                            End If
                            If Not IsDBNull(rst_clientes.Fields.Item("direccion").Value) Then
                                dctm.Item("direccion") = valida_text_rep(rst_clientes.Fields.Item("direccion").Value.ToString)
                            End If
                            dt.Rows.Add(dctm)
                            rst_clientes.MoveNext()
                        Loop
                        rst_clientes.Filter = ""
                End Select


                ' The report opens only if at least one row was added. An empty selection, such as
                ' a group with no members, shows nothing and gives no message.
                If Not dt Is Nothing Then

                    If dt.Rows.Count > 0 Then
                        Frm_reportes.cargar_etiqueta_cliente(rpt)
                        Frm_reportes.TopLevel = True
                        Frm_reportes.ShowDialog()

                    End If


                End If

            ElseIf CheckBox5.Checked = True Then
                ' A recordset with no connection: its fields are appended first, and Open with no
                ' source then creates it in memory. num_id, num_part and particion are never
                ' filled in this method, so those columns stay null.
                Dim rst_reporte_Cliente As New Recordset
                With rst_reporte_Cliente.Fields
                    .Append("cuenta_mst", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Append("nom_cuenta", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("direccion", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("ciudad", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)

                    .Append("num_id", DataTypeEnum.adVarWChar, 13, FieldAttributeEnum.adFldIsNullable)


                    .Append("num_part", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("particion", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                End With
                rst_reporte_Cliente.Open()


                Select Case True
                    Case ComboBox2.Text = "" And Not ComboBox1.Text = ""
                        Dim rst As New Recordset
                        Try
                        rst.Open("select grupos1.cuenta_mst,grupos1.id_grupo,grupos.id, grupos.nombre " & _
                                 " from grupos1, grupos " & _
                                 " where grupos.nombre = '" & Replace(ComboBox1.Text, "'", "''") & "' and grupos.id = grupos1.id_grupo", _
                                 dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        Do Until rst.EOF
                            rst_clientes.Requery()
                            rst_clientes.Filter = "cuenta = '" & rst.Fields.Item("cuenta_mst").Value.ToString & "'"
                            Do Until rst_clientes.EOF
                                With rst_reporte_Cliente
                                    ' Each AddNew is committed by the matching Update before the
                                    ' next client is read, so every client produces one row.
                                    .AddNew()
                                    .Fields("cuenta_mst").Value = rst_clientes.Fields.Item("cuenta").Value.ToString
                                    If Not IsDBNull(rst_clientes.Fields.Item("nombre").Value) Then
                                        .Fields("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields.Item("nombre").Value.ToString)
                                    End If
                                    If Not IsDBNull(rst_clientes.Fields.Item("Ciudad").Value) Then
                                        .Fields("ciudad").Value = rst_clientes.Fields.Item("Ciudad").Value.ToString
                                    End If
                                    If Not IsDBNull(rst_clientes.Fields.Item("direccion").Value) Then
                                        .Fields("direccion").Value = valida_text_rep(rst_clientes.Fields.Item("direccion").Value.ToString)
                                    End If
                                    .Update()
                                End With
                                rst_clientes.MoveNext()
                            Loop
                            rst_clientes.Filter = ""
                            rst.MoveNext()
                        Loop
                        rst.Close()
                        Finally
                            rst_clientes.Filter = ""
                            If rst.State > 0 Then rst.Close()
                        End Try

                    Case ComboBox2.Text = "" And ComboBox1.Text = ""
                        ComboBox1.Text = ""
                        rst_clientes.Requery()
                        Do Until rst_clientes.EOF
                            With rst_reporte_Cliente
                                .AddNew()
                                .Fields("cuenta_mst").Value = rst_clientes.Fields.Item("cuenta").Value.ToString
                                If Not IsDBNull(rst_clientes.Fields.Item("nombre").Value) Then
                                    .Fields("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields.Item("nombre").Value.ToString)
                                End If
                                If Not IsDBNull(rst_clientes.Fields.Item("Ciudad").Value) Then
                                    .Fields("ciudad").Value = rst_clientes.Fields.Item("Ciudad").Value.ToString
                                End If
                                If Not IsDBNull(rst_clientes.Fields.Item("direccion").Value) Then
                                    .Fields("direccion").Value = valida_text_rep(rst_clientes.Fields.Item("direccion").Value.ToString)
                                End If
                                .Update()
                            End With
                            rst_clientes.MoveNext()
                        Loop
                        rst_clientes.Filter = ""
                End Select

                ' The global idioma decides the language of the dialog text and of the warning
                ' messages below.
                If idioma = "English" Then
                    SaveFileDialog1.Filter = "Exel File xls|*.xls"

                    SaveFileDialog1.Title = "Save as"
                Else
                    SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"

                    SaveFileDialog1.Title = "Guardar Como"
                End If


                ' Cancel is turned into an empty file name. Cancelling therefore ends in the same
                ' warning branch as choosing no file, and nothing is written.
                If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""

                If Not SaveFileDialog1.FileName = "" Then
                    reporte_excel(rst_reporte_Cliente, SaveFileDialog1.FileName)
                Else
                    If idioma = "English" Then
                        MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                    Else
                        MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                    End If

                End If
                ' The in-memory recordset is closed once the export or the warning is done. An
                ' exception raised earlier jumps straight to the Catch block, which skips this
                ' step.
                If Not rst_reporte_Cliente Is Nothing Then
                    If rst_reporte_Cliente.State > 0 Then
                        rst_reporte_Cliente.Close()
                    End If
                    rst_reporte_Cliente = Nothing
                End If
            End If
        Catch ex As Exception
            ' Any failure in either mode is reported in a critical message box, and Err.Clear
            ' resets the legacy Err object.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds ListView1 from the full client list. Name and address text is shown only when
    ''' non-null and non-empty.
    ''' </summary>
    Public Sub act_lv1()
        Try
            ListView1.Items.Clear()
            ' Requery rewinds rst_clientes so the list always starts from the first client,
            ' whatever position an earlier pass left it in.
            rst_clientes.Requery()
            Do Until rst_clientes.EOF
                ' SubItems.Add(1) and Add(2) pass the initial text, not a column index. A missing
                ' name therefore gets an empty subitem so the address stays in its own column.
                With ListView1.Items.Add(rst_clientes.Fields.Item("cuenta").Value.ToString)
                    If Not IsDBNull(rst_clientes.Fields.Item("nombre").Value) Then
                        If Not rst_clientes.Fields.Item("nombre").Value.ToString = "" Then
                            .SubItems.Add(1).Text = rst_clientes.Fields.Item("nombre").Value.ToString
                        End If

                    End If
                    If .SubItems.Count < 2 Then .SubItems.Add("")
                    If Not IsDBNull(rst_clientes.Fields.Item("direccion").Value) Then
                        If Not rst_clientes.Fields.Item("direccion").Value.ToString = "" Then
                            ' The address becomes the third column only when it is non-null and
                            ' non-empty. Otherwise the item keeps just its account code and name
                            ' columns.
                            .SubItems.Add(2).Text = rst_clientes.Fields.Item("direccion").Value.ToString
                        End If

                    End If

                End With
                rst_clientes.MoveNext()
            Loop
            ' Restores the selection after the rebuild. Exit Sub stops at the first row whose text
            ' equals cuenta_tmp, so duplicate account codes select only the first one.
            If Not cuenta_tmp = "" Then
                If ListView1.Items.Count > 0 Then
                    For i As Integer = 0 To ListView1.Items.Count - 1
                        If ListView1.Items(i).Text = cuenta_tmp Then
                            ListView1.Items(i).Selected = True
                            cuenta_tmp = ""
                            Exit Sub
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Clicking any one of CheckBox1 to CheckBox4 turns RadioButton1 on if it is off, so choosing
    ''' one of these options always switches to that mode.
    ''' </summary>
    Private Sub CheckBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.Click
            If RadioButton1.Checked = False Then
                RadioButton1.Checked = True
            End If
    End Sub

    Private Sub CheckBox3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox3.Click
            If RadioButton1.Checked = False Then
                RadioButton1.Checked = True
            End If
    End Sub

    Private Sub CheckBox2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox2.Click
            If RadioButton1.Checked = False Then
                RadioButton1.Checked = True
            End If
    End Sub

    Private Sub CheckBox4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox4.Click
            If RadioButton1.Checked = False Then
                RadioButton1.Checked = True
            End If
    End Sub

    Private Sub ComboBox2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox2.Click


    End Sub

    ''' <summary>
    ''' Leaving ComboBox2 clears ComboBox1, and ComboBox1_Leave does the reverse. At most one of the
    ''' two keeps text, which is the state that etiq_cliente's group case expects.
    ''' </summary>
    Private Sub ComboBox2_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox2.Leave

        If Not ComboBox1.Text = "" Then
            ComboBox1.Text = ""
        End If
    End Sub

    Private Sub ComboBox1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.Leave
        If Not ComboBox2.Text = "" Then
            ComboBox2.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Passes TextBox1's text to crear_cli, then selects the ListView1 row whose text equals
    ''' cuenta_tmp. Unlike act_lv1, this handler does not clear cuenta_tmp after a match, and it
    ''' does nothing when the list is empty.
    ''' </summary>
    Friend Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            crear_cli(TextBox1.Text)
            If ListView1.Items.Count > 0 Then
                If Not cuenta_tmp = "" Then
                    For i As Integer = 0 To ListView1.Items.Count - 1
                        If ListView1.Items(i).Text = cuenta_tmp Then
                            ListView1.Items(i).Selected = True
                            Exit Sub
                        End If
                    Next

                End If
            End If

        Catch ex As Exception
            ' Errors from crear_cli or from the selection loop are shown in a plain message box,
            ' and the legacy Err object is cleared.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly)
            Err.Clear()
        End Try


    End Sub
End Class

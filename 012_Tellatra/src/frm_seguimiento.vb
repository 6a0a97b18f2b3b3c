' Shows and edits the follow-up notes stored for one account in the seguimiento table. Callers
' first pass the account code and name through carga_seguimiento; Load then opens an ADO recordset
' on that account and fills ListView1 through actualiza_lv1. Button1 either updates the selected
' note or inserts a new one, and each save refreshes the list. Selecting a row copies its text
' into TextBox1 for editing. F7 sends the text through Word's spell checker, and the menu exports
' the listed rows to an .xls file.
Imports ADODB

Public Class frm_seguimiento
    Dim rst_seguimiento As Recordset
    Dim lengua As New lenguaje
    Dim cuenta_mst As String
    Dim nom_cuenta As String

    ''' <summary>
    ''' Doubles each single quote so a value stays inside its SQL string literal, e.g. O'Brien
    ''' becomes O''Brien.
    ''' </summary>
    Private Function texto_sql(valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            If TextBox1.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter the Message", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("Ingrese el Mensaje", MsgBoxStyle.Exclamation)
                End If

            Else
                ' A selected row means edit mode: that note's id is used in the WHERE clause. With
                ' no selection a new row is inserted. Only the insert path writes an audit entry
                ' through hist_aud.
                If ListView1.Items.Count > 0 AndAlso ListView1.SelectedItems.Count > 0 Then
                    dbs.Execute("update seguimiento set detalle = '" & texto_sql(TextBox1.Text) & "', operador = '" & texto_sql(operador_trn) & "', fecha = '" & texto_sql(fecha_mon) & "', hora = '" & texto_sql(hora_mon) & "' where cuenta_mst = '" & texto_sql(Label10.Text) & "' and id = '" & texto_sql(ListView1.FocusedItem.Text) & "'")
                    ' actualiza_lv1 clears the selection, so the next save inserts a new note
                    ' unless the user picks a row again.
                    actualiza_lv1()
                    TextBox1.Text = ""
                Else
                    dbs.Execute("insert into seguimiento (cuenta_mst,fecha,hora,detalle,operador ) VALUES ('" & texto_sql(Label10.Text) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & texto_sql(TextBox1.Text) & "','" & texto_sql(operador_trn) & "')")
                    actualiza_lv1()
                    If idioma = "English" Then
                        hist_aud(Label10.Text, "001", "CONFIGURATION CHANGED", "TRACING ADD / EDIT ", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    Else
                        hist_aud(Label10.Text, "001", "CAMBIA CONFIGURACION", "AGREGA / MODIFICA SEGUIMIENTO", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    End If

                    TextBox1.Text = ""
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Must be called before the form is shown, because Load copies these fields into Label10 and
    ''' Label9 and opens the recordset on cuenta_mst.
    ''' </summary>
    Public Sub carga_seguimiento(cuenta As String, nombre As String)
        cuenta_mst = cuenta
        nom_cuenta = nombre

    End Sub

    Private Sub frm_seguimiento_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            lengua.lgj_frm_seguimiento()
            ListView1.Items.Clear()
            rst_seguimiento = New Recordset
            Label10.Text = cuenta_mst
            Label9.Text = nom_cuenta
            TextBox1.Text = ""
            ' The dynamic, optimistic recordset stays open for the life of the form and is reused
            ' by every refresh. Any error during Load is dropped without a message.
            rst_seguimiento.Open("select * from seguimiento where cuenta_mst = '" & texto_sql(cuenta_mst) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            actualiza_lv1()

        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub


    Private Sub actualiza_lv1()
        Try
            Dim liitm1 As ListViewItem


            ListView1.Items.Clear()
            ' Requery re-reads the table, so rows just inserted or updated through dbs.Execute
            ' show up in the list.
            rst_seguimiento.Requery()
            rst_seguimiento.Filter = "cuenta_mst = '" & cuenta_mst & "'"
            While rst_seguimiento.EOF = False
                ' Column order is id, fecha, hora, operador, detalle. The integer given to Add
                ' only becomes placeholder text that is overwritten at once, so subitems are
                ' placed in the order they are added. Other handlers read detalle as SubItems(4).
                liitm1 = ListView1.Items.Add(rst_seguimiento.Fields.Item("id").Value.ToString)
                liitm1.SubItems().Add(1).Text = rst_seguimiento.Fields.Item("fecha").Value.ToString
                liitm1.SubItems().Add(2).Text = rst_seguimiento.Fields.Item("hora").Value.ToString
                liitm1.SubItems().Add(3).Text = rst_seguimiento.Fields.Item("operador").Value.ToString
                liitm1.SubItems().Add(4).Text = rst_seguimiento.Fields.Item("detalle").Value.ToString
                rst_seguimiento.MoveNext()
            End While
            ' The filter is cleared after the loop, so the recordset is left unfiltered until the
            ' next refresh sets it again.
            rst_seguimiento.Filter = ""
            If ListView1.Items.Count > 0 AndAlso ListView1.SelectedItems.Count > 0 Then
                ListView1.SelectedItems.Clear()
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub ListView1_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs) Handles ListView1.ItemSelectionChanged
        Try
            If ListView1.Items.Count > 0 AndAlso ListView1.SelectedItems.Count > 0 Then
                ' Loads the focused row's detalle into the editor, which puts Button1 into update
                ' mode for that row.
                TextBox1.Text = ListView1.FocusedItem.SubItems(4).Text
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub


    Private Sub TextBox1_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyDown
        Dim objWord As New System.Object
        Dim strArray1 As String
        Dim MyRes As String
        Try
            If e.KeyCode = Keys.F7 Then
                ' Word is late-bound. Its WordBasic object puts the text into a new document, runs
                ' the spelling dialog, and stores the corrected selection in a document variable
                ' so the text can be read back.
                objWord = CreateObject("Word.Application")
                objWord.WordBasic.FileNew()
                objWord.WordBasic.Insert(
            TextBox1.Text)
                objWord.WordBasic.ToolsSpelling()
                objWord.WordBasic.EditSelectAll()
                objWord.WordBasic.SetDocumentVar("MyVar", objWord.WordBasic.Selection)
                objWord.Visible = False
                MyRes = objWord.WordBasic.GetDocumentVar("MyVar")
                ' The whole-document selection ends with Word's final paragraph mark, so one
                ' character is removed. For example, "hola" comes back as five characters and is
                ' cut to four.
                TextBox1.Text = Strings.Left(MyRes, Len(MyRes) - 1)
                ' Close(0) closes the document without saving it, before Word itself quits.
                objWord.Documents.Close(0)
                objWord.Quit()
                objWord = Nothing
                TextBox1.Focus()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        ' Letters, digits, control keys and separators are allowed through. Other characters, such
        ' as $ or +, are blocked in the last branch.
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            ' e.Handled starts as False, so this test is true only when the key is an apostrophe,
            ' which is then blocked. The next test blocks the double quote the same way. Any other
            ' punctuation is accepted.
            If e.Handled = (Not e.KeyChar = "'"c) Then
                e.Handled = True
            ElseIf e.Handled = (Not e.KeyChar = Chr(34)) Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        ' Every change, including pasted text, passes through valida_textbox before it stays in
        ' the box.
        TextBox1.Text = valida_textbox(TextBox1.Text)
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub Frm_Recordatorios_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Clearing the account fields keeps a reused form instance from opening on the previous
        ' account. The recordset is closed only when State is nonzero.
        cuenta_mst = ""
        nom_cuenta = ""
        If rst_seguimiento.State > 0 Then rst_seguimiento.Close()
        rst_seguimiento = Nothing
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            ' Depending on CheckForm, either a new frm_dat_ev instance is created or the default
            ' instance is reused. Both get the current account code, name and 4 before opening
            ' modally.
            If CheckForm(frm_dat_ev) = True Then
                Dim ventana As New frm_dat_ev
                ventana.emergentes(Label10.Text, Label9.Text, 4)
                ventana.ShowDialog()
            Else
                frm_dat_ev.emergentes(Label10.Text, Label9.Text, 4)
                frm_dat_ev.ShowDialog()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub ExportarAExcelToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExportarAExcelToolStripMenuItem.Click
        ' The export is built from a disconnected in-memory recordset with its own fields. It is
        ' filled from what ListView1 shows, not from the database, so the id column is not
        ' exported.
        Dim rst_auxiliar As New Recordset
        Try
            With rst_auxiliar.Fields
                .Append("cuenta_mst", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                .Append("fecha", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                .Append("hora", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                .Append("nom_cuenta", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                .Append("operador", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                .Append("detalle", ADODB.DataTypeEnum.adLongVarWChar, 1000, ADODB.FieldAttributeEnum.adFldIsNullable)
            End With

            rst_auxiliar.Open()
            If ListView1.Items.Count > 0 Then
                For I As Integer = 0 To ListView1.Items.Count - 1
                    rst_auxiliar.AddNew()
                    With rst_auxiliar
                        .Fields("cuenta_mst").Value = Label10.Text
                        .Fields("nom_cuenta").Value = Label9.Text
                        .Fields("fecha").Value = ListView1.Items(I).SubItems(1).Text
                        .Fields("hora").Value = ListView1.Items(I).SubItems(2).Text
                        .Fields("operador").Value = ListView1.Items(I).SubItems(3).Text
                        .Fields("detalle").Value = ListView1.Items(I).SubItems(4).Text
                    End With
                Next
            End If

            ' After AddNew the last added row is current, so EOF is False whenever at least one
            ' row was copied. An empty list leaves EOF True and shows the no-records message.
            If rst_auxiliar.EOF = False Then
                SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                SaveFileDialog1.Title = "Guardar Como"
                ' Cancelling the dialog blanks FileName, which sends the code to the no-file
                ' message instead of reporte_excel.
                If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""
                If SaveFileDialog1.FileName <> "" Then
                    reporte_excel(rst_auxiliar, SaveFileDialog1.FileName)
                Else
                    If idioma = "English" Then
                        MsgBox("No file Selected", MsgBoxStyle.Exclamation)
                    Else
                        MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                    End If
                End If
            Else
                If idioma = "English" Then
                    MsgBox("There are no Records", MsgBoxStyle.OkOnly)
                Else
                    MsgBox("No Existen Registros", MsgBoxStyle.OkOnly)
                End If

            End If
            rst_auxiliar.Close()
            rst_auxiliar = Nothing
        Catch ex As Exception
            ' The recordset is closed in both the normal and the error path. Errors are then
            ' dropped without a message.
            rst_auxiliar.Close()
            rst_auxiliar = Nothing
            Err.Clear()
        End Try
    End Sub
End Class

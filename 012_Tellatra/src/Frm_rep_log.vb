''' <summary>
''' Lets a user list entries of the audit table historia for a date range, optionally narrowed to
''' one account and one operator, and either preview them in a report window or save them to an
''' Excel file. The button handler checks the range and that the audit schema exists. Then
''' db_reports opens the shared connection dbs_ado, picks one of four parameterized queries and
''' opens the shared recordset rst_ado through abrir_historia. The rows go either to reporte_excel
''' or to report, which copies them into the report's rpt_operador table and shows
''' Tellatra.Frm_reportes. db_reports closes rst_ado and dbs_ado on each path so the next click can
''' reopen them, and Load fills the operator list and resets the filters.
''' </summary>
Public Class Frm_rep_log
#Region "Declaraciones"

    Private lengua As New lenguaje
    ''' <summary>
    ''' Connection opened by db_reports through Tellatra.carga_db on the audit schema. It is closed
    ''' again before db_reports returns, whether the report succeeds, finds no rows or fails.
    ''' </summary>
    Private dbs_ado As New ADODB.Connection
    ''' <summary>
    ''' Recordset shared by abrir_historia, which opens it, and db_reports, which closes it. An ADO
    ''' recordset cannot be opened while it is already open, so every path must close it before the
    ''' next report.
    ''' </summary>
    Private rst_ado As New ADODB.Recordset
    Dim nm_empresa As String
    Dim i_l2 As Integer
    Dim i As Integer
    Dim db_name As String
    Dim db_ch, db_ch1 As Integer
    ''' <summary>
    ''' db_file is set by Button1_Click to the audit schema name, and db_reports receives it as a
    ''' parameter of the same name.
    ''' </summary>
    Dim db_file, db_file1, db_file2 As String

#End Region

    '//////////////////////////////Botones//////////////////////////////

#Region "Botones"

    ''' <summary>
    ''' Runs a report only when the start date is not after the end date and the audit schema exists
    ''' on the server reached through Tellatra.base_ver. If the schema is missing, nothing is shown.
    ''' The wait cursor is reset in both the normal path and the error path.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click

        Try
            If DateTimePicker1.Value > DateTimePicker2.Value Then
                If Tellatra.idioma = "English" Then
                    MsgBox("Correct the Date Range")
                Else
                    MsgBox("Corrija el Intervalo de Fechas")
                End If
            Else
                Cursor = Cursors.WaitCursor
                db_file = "aud_tellatra"
                Dim rst_data As New ADODB.Recordset
                ' Looks the schema name up in the schemata table; a non-empty result means the
                ' audit database can be loaded.
                rst_data.Open("select schema_name from schemata WHERE schema_name = '" & db_file & "'", Tellatra.base_ver)
                If rst_data.EOF = False Then
                    db_reports(TextBox1.Text, ComboBox1.Text, db_file)
                End If
                rst_data.Close()
                Cursor = Cursors.Default
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
            Cursor = Cursors.Default
        End Try
    End Sub

#End Region

    '//////////////////////////////Funciones//////////////////////////////

#Region "Funciones"

    ''' <summary>
    ''' Builds a command on dbs_ado whose ? placeholders are filled by position from valores, so the
    ''' values must be passed in the order the placeholders appear in sql. Each value becomes a
    ''' varchar input parameter sized to its length, with a floor of 1 so an empty string still gets
    ''' a nonzero size; for example, account "A12" gives size 3. dbs_ado must already be open and
    ''' rst_ado closed.
    ''' </summary>
    Private Sub abrir_historia(ByVal sql As String, ByVal ParamArray valores() As String)
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs_ado
        cmd.CommandText = sql
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter(, ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(valor.Length, 1), valor))
        Next
        rst_ado.Open(cmd, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
    End Sub

    ''' <summary>
    ''' Chooses the query from which filters are filled: neither filter gives dates only, account
    ''' only adds cuenta_mst, both add cuenta_mst and opr, and operator only adds opr. The operator
    ''' value is the whole combo text as built in Load: name, " - ", index. Dates are formatted
    ''' yyyy-MM-dd and compared with between, so both ends are included.
    ''' </summary>
    Private Sub db_reports(ByVal cuenta As String, ByVal operador As String, ByVal db_file As String)
        Try
            Tellatra.carga_db(dbs_ado, db_file)
            Dim inicio As String
            Dim final As String
            inicio = Format(DateTimePicker1.Value, "yyyy-MM-dd")
            final = Format(DateTimePicker2.Value, "yyyy-MM-dd")
            ' Each of the four branches repeats the same steps: stop with a message if the query
            ' returns no rows, otherwise export to Excel when CheckBox1 is checked or preview with
            ' report.
            If ComboBox1.Text = "" And TextBox1.Text = "" Then
                abrir_historia("select * from historia where fecha between ? and ?", inicio, final)
                If rst_ado.EOF Then
                    If Tellatra.idioma = "English" Then
                        MsgBox("No Records Found")
                    Else
                        MsgBox("No Existen Registros")
                    End If
                    ' Closing both objects here and leaving with Exit Sub skips the closing code
                    ' at the end, which would otherwise close them a second time.
                    rst_ado.Close()
                    dbs_ado.Close()
                    Exit Sub
                Else
                    If CheckBox1.Checked Then
                        If Tellatra.idioma = "English" Then
                            SaveFileDialog1.Filter = "Exel File xls|*.xls"
                            SaveFileDialog1.Title = "Save as"
                        Else
                            SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                            SaveFileDialog1.Title = "Guardar Como"
                        End If
                        ' A cancelled dialog clears FileName, so the empty-name branch shows the
                        ' no-file message instead of writing to a previously chosen path.
                        If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""
                        If SaveFileDialog1.FileName <> "" Then
                            reporte_excel(rst_ado, SaveFileDialog1.FileName)
                        Else
                            If Tellatra.idioma = "English" Then
                                MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                            Else
                                MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                            End If
                        End If
                    Else
                        report(rst_ado, TextBox1.Text)
                    End If
                End If
            ElseIf ComboBox1.Text = "" And TextBox1.Text <> "" Then
                abrir_historia("select * from historia where fecha between ? and ? and cuenta_mst = ?", inicio, final, TextBox1.Text)
                If rst_ado.EOF Then
                    If Tellatra.idioma = "English" Then
                        MsgBox("No Records Found")
                    Else
                        MsgBox("No Existen Registros")
                    End If
                    rst_ado.Close()
                    dbs_ado.Close()
                    Exit Sub
                Else
                    If CheckBox1.Checked Then
                        If Tellatra.idioma = "English" Then
                            SaveFileDialog1.Filter = "Exel File xls|*.xls"
                            SaveFileDialog1.Title = "Save as"
                        Else
                            SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                            SaveFileDialog1.Title = "Guardar Como"
                        End If
                        If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""
                        If SaveFileDialog1.FileName <> "" Then
                            reporte_excel(rst_ado, SaveFileDialog1.FileName)
                        Else
                            If Tellatra.idioma = "English" Then
                                MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                            Else
                                MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                            End If
                        End If
                    Else
                        report(rst_ado, TextBox1.Text)
                    End If
                End If
            ElseIf ComboBox1.Text <> "" And TextBox1.Text <> "" Then
                abrir_historia("select * from historia where fecha between ? and ? and cuenta_mst = ? and opr = ?", inicio, final, TextBox1.Text, operador)
                If rst_ado.EOF Then
                    If Tellatra.idioma = "English" Then
                        MsgBox("No Records Found")
                    Else
                        MsgBox("No Existen Registros")
                    End If
                    rst_ado.Close()
                    dbs_ado.Close()
                    Exit Sub
                Else
                    If CheckBox1.Checked Then
                        If Tellatra.idioma = "English" Then
                            SaveFileDialog1.Filter = "Exel File xls|*.xls"
                            SaveFileDialog1.Title = "Save as"
                        Else
                            SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                            SaveFileDialog1.Title = "Guardar Como"
                        End If
                        If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""
                        If SaveFileDialog1.FileName <> "" Then
                            reporte_excel(rst_ado, SaveFileDialog1.FileName)
                        Else
                            If Tellatra.idioma = "English" Then
                                MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                            Else
                                MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                            End If
                        End If
                    Else
                        report(rst_ado, TextBox1.Text)
                    End If
                End If
            ElseIf ComboBox1.Text <> "" And TextBox1.Text = "" Then
                abrir_historia("select * from historia where fecha between ? and ? and  opr = ?", inicio, final, operador)
                If rst_ado.EOF Then
                    If Tellatra.idioma = "English" Then
                        MsgBox("No Records Found")
                    Else
                        MsgBox("No Existen Registros")
                    End If
                    rst_ado.Close()
                    dbs_ado.Close()
                    Exit Sub
                Else
                    If CheckBox1.Checked Then
                        If Tellatra.idioma = "English" Then
                            SaveFileDialog1.Filter = "Exel File xls|*.xls"
                            SaveFileDialog1.Title = "Save as"
                        Else
                            SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                            SaveFileDialog1.Title = "Guardar Como"
                        End If
                        If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""
                        If SaveFileDialog1.FileName <> "" Then
                            reporte_excel(rst_ado, SaveFileDialog1.FileName)
                        Else
                            If Tellatra.idioma = "English" Then
                                MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                            Else
                                MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                            End If
                        End If
                    Else
                        report(rst_ado, TextBox1.Text)
                    End If
                End If
            End If
            ' Clearing the filter before closing leaves the shared recordset without a filter for
            ' the next report.
            rst_ado.Filter = ""
            rst_ado.Close()
            dbs_ado.Close()
        Catch ex As Exception
            ' The state checks avoid closing an object that was never opened or was already closed
            ' before the error.
            If rst_ado.State <> ADODB.ObjectStateEnum.adStateClosed Then rst_ado.Close()
            If dbs_ado.State <> ADODB.ObjectStateEnum.adStateClosed Then dbs_ado.Close()
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Copies every remaining row of the open recordset into the rpt_operador table of a new
    ''' reportviewer, converting each field to text. It then shows Tellatra.Frm_reportes modally
    ''' only if at least one row was added. The recordset is left at EOF, and the caller closes it.
    ''' Errors are cleared without any message.
    ''' </summary>
    Private Sub report(ByVal rst_ado As ADODB.Recordset, ByVal cuenta6 As String)
        Try
            Dim rpt_log = New reportviewer()
            Tellatra.carga_logo(rpt_log)
            Dim table_data As DataTable = rpt_log.Tables("rpt_operador")
            Dim n_row As DataRow
            While rst_ado.EOF = False
                n_row = table_data.NewRow()
                ' ToString turns a DBNull field into an empty string, so null columns become blank
                ' cells rather than raising an error.
                n_row("fecha") = rst_ado.Fields("fecha").Value.ToString
                n_row("hora") = rst_ado.Fields("hora").Value.ToString
                n_row("cuenta_mst") = rst_ado.Fields("cuenta_mst").Value.ToString
                n_row("num_part") = rst_ado.Fields("num_part").Value.ToString
                n_row("opr") = rst_ado.Fields("opr").Value.ToString
                n_row("tipo") = rst_ado.Fields("tipo").Value.ToString
                n_row("descripcion") = rst_ado.Fields("descripcion").Value.ToString
                n_row("comentario") = rst_ado.Fields("comentario").Value.ToString
                table_data.Rows.Add(n_row)
                rst_ado.MoveNext()
            End While
            If Not table_data Is Nothing Then
                If table_data.Rows.Count > 0 Then
                    Tellatra.Frm_reportes.cargar_reporte_log(rpt_log)
                    Tellatra.Frm_reportes.TopLevel = True
                    Tellatra.Frm_reportes.ShowDialog()
                End If
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

#End Region

    '//////////////////////////////Formularios//////////////////////////////

#Region "Formularios"

    ''' <summary>
    ''' Drops the ADO objects; Load creates new ones, so the form can be shown again.
    ''' </summary>
    Private Sub Frm_rep_log_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        dbs_ado = Nothing
        rst_ado = Nothing
    End Sub

    Private Sub Frm_rep_log_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Resets the filters and sets both dates to today, recreates the ADO objects released by
    ''' FormClosed, and fills the operator list from the operador table on Tellatra.dbs.
    ''' </summary>
    Private Sub Frm_rep_log_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        lengua.lgj_frm_rep_log()
        Try
            ComboBox1.Text = False
            TextBox1.Text = ""
            CheckBox1.Checked = False
            dbs_ado = New ADODB.Connection
            rst_ado = New ADODB.Recordset
            DateTimePicker1.Value = Now.ToUniversalTime.ToLocalTime.Date
            DateTimePicker2.Value = Now.ToUniversalTime.ToLocalTime.Date
            TextBox1.Text = ""
            ComboBox1.Items.Clear()
            ' The blank first item lets the user clear the operator filter, which makes db_reports
            ' use a query without opr.
            ComboBox1.Items.Add("")
            Dim rst_data = New ADODB.Recordset
            rst_data.Open("select indice, nombre from operador", Tellatra.dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While rst_data.EOF = False
                ' Operators with a null name are skipped. Each item reads name, " - ", index, and
                ' this whole text is what db_reports passes as the opr value.
                If IsDBNull(rst_data.Fields("nombre").Value) = False Then
                    ComboBox1.Items.Add(rst_data.Fields("nombre").Value.ToString & " - " & rst_data.Fields("indice").Value.ToString)
                End If
                rst_data.MoveNext()
            End While
            rst_data.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Accepts only letters, digits and control keys such as Backspace in the account box. Any
    ''' other character, such as a space or a hyphen, is discarded by setting Handled.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) <> 0 Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) <> 0 Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub SalirToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

#End Region

End Class

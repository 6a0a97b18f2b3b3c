' Builds maintenance reports for a date range, optionally narrowed to one account picked from a
' list of clients. Button1_Click opens a connection to the "mantenimiento" database and reads the
' matching registros rows into the form-level recordset. It then either streams those rows into an
' XML spreadsheet file, or hands the same recordset and connection to report, which copies them
' into DataTables of a reportviewer object and shows Frm_reportes. CheckBox2 adds each record's
' zones and operator log, and CheckBox3 adds priority 1 to 3 events from a per-account history
' table in "hst_Tellatra". Every query binds its values through comando, and the account used to
' build a history table name passes through cuenta_tabla first.
Imports ADODB
Imports System.IO

Public Class frm_rep_mant

    Dim lengua As New lenguaje
    ''' <summary>
    ''' Maintenance database connection. Button1_Click creates it fresh on each click, shares it
    ''' with report and with every zone and log query, and closes it before the click ends, except
    ''' when the outer Catch is reached.
    ''' </summary>
    Private dbs_ado As ADODB.Connection
    ''' <summary>
    ''' Cursor over the selected registros rows. The spreadsheet path reads it to EOF and rewinds it
    ''' for the per-record sheets, while report consumes it to EOF; Button1_Click closes it
    ''' afterwards in both cases.
    ''' </summary>
    Dim rst_ado As ADODB.Recordset
    Dim nm_empresa As String
    Dim i_l2 As Integer
    Dim i As Integer
    Dim db_name As String
    Dim db_ch, db_ch1 As Integer
    Dim db_file, db_file1, db_file2 As String
    ''' <summary>
    ''' Runs one report: checks the range, opens the maintenance connection, chooses the
    ''' all-accounts or single-account query from ComboBox1, then writes a spreadsheet when
    ''' CheckBox1 is checked or shows the viewer otherwise. An exception reaching the outer Catch
    ''' shows its text and restores the cursor, but leaves dbs_ado and rst_ado as they were.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            ' Only a start later than the end is rejected, because the comparison is strict;
            ' picking the same date in both pickers is accepted as a one-day range.
            If (DateTimePicker1.Value > DateTimePicker2.Value) Then
                If idioma = "English" Then
                    MsgBox("Correct the Date Range")
                Else
                    MsgBox("Corrija el Intervalo de Fechas")
                End If
            Else

                ' The wait cursor is put back on each way out below: the empty-result return, the
                ' normal end and the outer Catch.
                Me.Cursor = Cursors.WaitCursor

                Dim t_fi_1, t_ff_1 As String

                ' Both dates go to the database as yyyy-MM-dd text parameters. BETWEEN includes
                ' both ends, so a record whose fecha_ini falls on either chosen day is selected.
                t_fi_1 = Format(DateTimePicker1.Value, "yyyy-MM-dd")
                t_ff_1 = Format(DateTimePicker2.Value, "yyyy-MM-dd")

                ' A new connection object per click, so no state is carried over from an earlier
                ' report.
                dbs_ado = New ADODB.Connection

                ' When carga_db returns False nothing is queried, and control drops straight to
                ' the cursor reset without any message from this form.
                If carga_db(dbs_ado, "mantenimiento") = True Then

                    ' An empty selection, which includes the blank first item added by the load
                    ' handler, means every account in the range.
                    If ComboBox1.Text = "" Then


                        rst_ado = New ADODB.Recordset
                        ' A static cursor is required here: the spreadsheet path walks the set to
                        ' EOF and then calls MoveFirst to walk it again for the per-record sheets.
                        ' The recordset is left on its first row, which is where report starts
                        ' reading.
                        rst_ado.Open(comando(dbs_ado, "select * from registros where fecha_ini between ? and ?", t_fi_1, t_ff_1), System.Reflection.Missing.Value, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockBatchOptimistic)
                        ' With no rows, the recordset and connection are closed here and the sub
                        ' returns, so the shared cleanup after both branches is never reached on
                        ' this path.
                        If rst_ado.EOF Then
                            If idioma = "English" Then
                                MsgBox("No Records Found")
                            Else
                                MsgBox("No Existen Registros")
                            End If
                            rst_ado.Close()
                            dbs_ado.Close()
                            Me.Cursor = Cursors.Default
                            Exit Sub
                        End If
                        ' CheckBox1 picks the output: checked writes a spreadsheet file, unchecked
                        ' fills the viewer through report.
                        If CheckBox1.Checked = True Then
                            If idioma = "English" Then
                                ' Filter and title follow idioma; any value other than "English"
                                ' gets the Spanish texts.
                                SaveFileDialog1.Filter = "Exel File xls|*.xls"
                                SaveFileDialog1.Title = "Save as"
                            Else
                                SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                                SaveFileDialog1.Title = "Guardar Como"
                            End If

                            ' A cancelled dialog blanks FileName, so the next test falls to the No
                            ' File Selected message instead of reusing a name left from an earlier
                            ' save.
                            If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""
                            If SaveFileDialog1.FileName <> "" Then

                                ' Opened with append set to False, so an existing file at the
                                ' chosen path is replaced. The content is SpreadsheetML text,
                                ' which Excel opens even though the extension is .xls.
                                Dim sw = New StreamWriter(SaveFileDialog1.FileName, False)
                                Try

                                    'cabezera del documento excel
                                    sw.WriteLine("<?xml version=""1.0""?>")
                                    ' The mso-application line tells Windows to open the file in
                                    ' Excel. Style 1 is the bold, centred, grey header cell and
                                    ' style 2 the wrapped body cell; every cell written below
                                    ' refers to one of these two IDs.
                                    sw.WriteLine("<?mso-application progid=""Excel.Sheet""?>")
                                    sw.WriteLine("<ss:Workbook xmlns:ss=""urn:schemas-microsoft-com:office:spreadsheet"">")
                                    sw.WriteLine("  <ss:Styles>")
                                    sw.WriteLine("    <ss:Style ss:ID=""1"">")
                                    sw.WriteLine("      <ss:Font ss:Bold=""1""/>")
                                    sw.WriteLine("      <ss:Alignment ss:Horizontal=""Center"" ss:Vertical=""Center"" ss:WrapText=""1""/>")
                                    sw.WriteLine("      <ss:Interior ss:Color=""#C0C0C0"" ss:Pattern=""Solid""/>")
                                    sw.WriteLine("    </ss:Style>")
                                    sw.WriteLine("    <ss:Style ss:ID=""2"">")
                                    sw.WriteLine("      <ss:Alignment ss:Vertical=""Center"" ss:WrapText=""1""/>")
                                    sw.WriteLine("    </ss:Style>")
                                    sw.WriteLine("  </ss:Styles>")

                                    'hoja agregada a una hoja de excel
                                    If idioma = "English" Then
                                        ' The first worksheet holds every selected registros row;
                                        ' its name depends on idioma.
                                        sw.WriteLine("<ss:Worksheet ss:Name=""Maintenance Report"">")
                                    Else
                                        sw.WriteLine("<ss:Worksheet ss:Name=""Reporte de Mantenimimento"">")
                                    End If


                                    sw.WriteLine("  <ss:Table>")

                                    Dim i_tmn As Integer

                                    'se agrega la primera fila (la cabezera)
                                    i_tmn = rst_ado.Fields.Count
                                    ' Header row with one bold cell per recordset field, named as
                                    ' select * returned it, so the column order follows the table
                                    ' definition.
                                    sw.WriteLine("    <ss:Row>")
                                    ' z runs from 1 to Count and the code reads index z - 1
                                    ' because the ADO Fields collection is zero-based; with 5
                                    ' fields this writes the names at indices 0 to 4.
                                    For z = 1 To rst_ado.Fields.Count
                                        sw.WriteLine(String.Format("      <ss:Cell ss:StyleID=""1""><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", rst_ado.Fields.Item(z - 1).Name))
                                    Next
                                    sw.WriteLine("    </ss:Row>")

                                    Dim m_t As Integer
                                    'se agregan los datos
                                    m_t = rst_ado.Fields.Count - 1

                                    ' The EOF test near the top already proved there are rows, so
                                    ' this rewind always runs here and starts the walk at the
                                    ' first record.
                                    If rst_ado.EOF = False Or rst_ado.BOF = False Then
                                        rst_ado.MoveFirst()
                                    End If

                                    ' One spreadsheet row per record and one cell per field from
                                    ' index 0 to m_t, so body cells line up under the header
                                    ' cells.
                                    While rst_ado.EOF = False
                                        sw.WriteLine("    <ss:Row>")
                                        For p = 0 To m_t
                                            Dim sp As String = ""
                                            ' A null column becomes an empty cell. Any other value
                                            ' is turned to text and passed through
                                            ' valida_textbox_excel before it is written.
                                            If IsDBNull(rst_ado.Fields.Item(p).Value) = False Then
                                                sp = Format(valida_textbox_excel(rst_ado.Fields.Item(p).Value.ToString), "")
                                            Else
                                                sp = ""
                                            End If

                                            ' In Visual Basic, comparing a string to Nothing with
                                            ' = is also true for empty text, so this only matters
                                            ' if the helper gave back Nothing.
                                            If sp = Nothing Then
                                                sp = ""
                                            End If

                                            ' Every data cell is typed String, so numbers and
                                            ' dates land in Excel as text, exactly as ToString
                                            ' produced them.
                                            sw.WriteLine(String.Format("      <ss:Cell ss:StyleID=""2""><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", sp.ToString))

                                        Next
                                        sw.WriteLine("    </ss:Row>")
                                        rst_ado.MoveNext()
                                    End While

                                    ' Closes the main sheet before any per-record sheets are
                                    ' opened; worksheets cannot nest.
                                    sw.WriteLine("  </ss:Table>")
                                    sw.WriteLine("</ss:Worksheet>")

                                    'hojas de las zonas
                                    If CheckBox2.Checked = True Then
                                        ' CheckBox2 adds one worksheet per record. The main loop
                                        ' left the cursor at EOF, so it is rewound first, which
                                        ' the static cursor allows.
                                        rst_ado.MoveFirst()
                                        While rst_ado.EOF = False
                                            Dim i_t As Integer = 0

                                            ' The sheet is named after the record's account value
                                            ' followed by three spaces; the value is placed into
                                            ' the attribute exactly as read.
                                            sw.WriteLine("<ss:Worksheet ss:Name=""" & rst_ado.Fields.Item("cuenta").Value.ToString & "   "">")
                                            sw.WriteLine("  <ss:Table>")
                                            'aqui escribo la hoja de la cuenta con las zonas.
                                            'en caso de requerirse
                                            Dim rst_refcli_dif_z As New ADODB.Recordset
                                            ' Zones are matched on id_cli against this record's
                                            ' id. Each detail query opens its own recordset on the
                                            ' shared maintenance connection.
                                            rst_refcli_dif_z.Open(comando(dbs_ado, "select * from zonas where id_cli = ? order by zona asc", rst_ado.Fields.Item("id").Value.ToString), System.Reflection.Missing.Value, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
                                            ' When the record has no zones, nothing is written,
                                            ' not even a header, so the sheet may begin directly
                                            ' with the log block.
                                            If rst_refcli_dif_z.EOF = False Then

                                                i_t = rst_refcli_dif_z.Fields.Count
                                                sw.WriteLine("    <ss:Row>")
                                                ' Zone header row, built the same way as the main
                                                ' header: one bold cell per field name.
                                                For z = 1 To rst_refcli_dif_z.Fields.Count
                                                    sw.WriteLine(String.Format("      <ss:Cell ss:StyleID=""1""><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", rst_refcli_dif_z.Fields.Item(z - 1).Name))
                                                Next
                                                sw.WriteLine("    </ss:Row>")
                                                Dim m_t_z As Integer
                                                'se agregan los datoscuenta_st
                                                m_t_z = rst_refcli_dif_z.Fields.Count - 1

                                                ' EOF was just tested as False, so this rewind
                                                ' always runs.
                                                If rst_refcli_dif_z.EOF = False Or rst_refcli_dif_z.BOF = False Then
                                                    rst_refcli_dif_z.MoveFirst()
                                                End If

                                                ' Zone rows use the same null and text handling as
                                                ' the main sheet.
                                                While rst_refcli_dif_z.EOF = False
                                                    sw.WriteLine("    <ss:Row>")
                                                    For p = 0 To m_t_z
                                                        Dim sp As String = ""
                                                        If IsDBNull(rst_refcli_dif_z.Fields.Item(p).Value) = False Then
                                                            sp = Format(valida_textbox_excel(rst_refcli_dif_z.Fields.Item(p).Value.ToString), "")
                                                        Else
                                                            sp = ""
                                                        End If

                                                        If sp = Nothing Then
                                                            sp = ""
                                                        End If

                                                        sw.WriteLine(String.Format("      <ss:Cell ss:StyleID=""2""><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", sp.ToString))

                                                    Next
                                                    sw.WriteLine("    </ss:Row>")
                                                    rst_refcli_dif_z.MoveNext()
                                                End While

                                            End If
                                            ' Closed before the next query, so at most one detail
                                            ' recordset is open on the connection at a time.
                                            rst_refcli_dif_z.Close()
                                            rst_refcli_dif_z = Nothing

                                            'aqui escribo la hoja de la cuenta con el log de operadores.
                                            'en caso de requerirse
                                            Dim rst_log As New ADODB.Recordset
                                            ' The operator log for the same record, ordered by
                                            ' fecha then hora. Its header and rows are written
                                            ' into the same table right after the zones, so the
                                            ' two blocks are told apart only by the second bold
                                            ' header row.
                                            rst_log.Open(comando(dbs_ado, "select * from log_opr where id_cli = ? order by fecha,hora asc", rst_ado.Fields.Item("id").Value.ToString), System.Reflection.Missing.Value, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
                                            If rst_log.EOF = False Then

                                                i_t = rst_log.Fields.Count
                                                sw.WriteLine("    <ss:Row>")
                                                For z = 1 To rst_log.Fields.Count
                                                    sw.WriteLine(String.Format("      <ss:Cell ss:StyleID=""1""><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", rst_log.Fields.Item(z - 1).Name))
                                                Next
                                                sw.WriteLine("    </ss:Row>")
                                                Dim m_t_z As Integer
                                                'se agregan los datoscuenta_st
                                                m_t_z = rst_log.Fields.Count - 1

                                                If rst_log.EOF = False Or rst_log.BOF = False Then
                                                    rst_log.MoveFirst()
                                                End If

                                                ' Log rows are written cell by cell with the same
                                                ' null handling as above.
                                                While rst_log.EOF = False
                                                    sw.WriteLine("    <ss:Row>")
                                                    For p = 0 To m_t_z
                                                        Dim sp As String = ""
                                                        If IsDBNull(rst_log.Fields.Item(p).Value) = False Then
                                                            sp = Format(valida_textbox_excel(rst_log.Fields.Item(p).Value.ToString), "")
                                                        Else
                                                            sp = ""
                                                        End If

                                                        If sp = Nothing Then
                                                            sp = ""
                                                        End If

                                                        sw.WriteLine(String.Format("      <ss:Cell ss:StyleID=""2""><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", sp.ToString))

                                                    Next
                                                    sw.WriteLine("    </ss:Row>")
                                                    rst_log.MoveNext()
                                                End While

                                            End If
                                            rst_log.Close()
                                            rst_log = Nothing

                                            ' CheckBox3 adds the account's history events from a
                                            ' second database. This block has its own connection
                                            ' and its own Try, so a failure here costs only this
                                            ' record's history; the rest of the file is still
                                            ' written.
                                            If CheckBox3.Checked = True Then
                                                Dim dbs_ado_t As New ADODB.Connection
                                                Dim rst_ado_t As New ADODB.Recordset
                                                Try
                                                    ' If carga_db returns False, the new recordset and
                                                    ' connection stay unopened and the sheet simply gets
                                                    ' no history block.
                                                    If carga_db(dbs_ado_t, "hst_Tellatra") = True Then

                                                        Dim t_fi, t_ff, t_hi, t_hf As String

                                                        ' The window is this record's own fecha_ini and
                                                        ' fecha_fin, not the picker range. DateTime.Parse
                                                        ' reads the text with the current culture, and a
                                                        ' null column gives text that cannot be parsed; that
                                                        ' throws and is caught below.
                                                        t_fi = Format(DateTime.Parse(rst_ado.Fields.Item("fecha_ini").Value.ToString), "yyyy-MM-dd")
                                                        t_ff = Format(DateTime.Parse(rst_ado.Fields.Item("fecha_fin").Value.ToString), "yyyy-MM-dd")
                                                        ' Fixed day bounds: the window opens at 00:00:00 on
                                                        ' the start date and closes at 23:59:00 on the end
                                                        ' date. They are rendered as HH:mm:ss so that,
                                                        ' joined to the date, they read yyyy-MM-dd HH:mm:ss,
                                                        ' the same shape as concat(fecha,' ',hora).
                                                        t_hi = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")
                                                        t_hf = Format(DateTime.Parse("23:59:00"), "HH:mm:ss")

                                                        ' The table name is t_ plus the account plus
                                                        ' historia; for account 1234 that is t_1234historia.
                                                        ' A table name cannot be a parameter, so
                                                        ' cuenta_tabla checks the account first, and an
                                                        ' account containing anything other than letters or
                                                        ' digits throws into the Catch below. The remaining
                                                        ' values are bound in ? order: account, start date,
                                                        ' start time, end date, end time.
                                                        rst_ado_t.Open(comando(dbs_ado_t, "select fecha,hora,cuenta_mst,num_part,tipo,nombre,particion,codigo,descripcion,comentario,opr,linea,receptor,prioridad from  t_" & cuenta_tabla(rst_ado.Fields.Item("cuenta").Value.ToString) & "historia where cuenta_mst = ? and concat(fecha,' ',hora) between concat(?,' ',?) and concat(?,' ',?) order by fecha, hora, cuenta_mst, num_part asc", rst_ado.Fields.Item("cuenta").Value.ToString, t_fi, t_hi, t_ff, t_hf), System.Reflection.Missing.Value, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
                                                        ' The history header is written only when the query
                                                        ' returned rows.
                                                        If rst_ado_t.EOF = False Then

                                                            i_t = rst_ado_t.Fields.Count
                                                            sw.WriteLine("    <ss:Row>")
                                                            For z = 1 To rst_ado_t.Fields.Count
                                                                sw.WriteLine(String.Format("      <ss:Cell ss:StyleID=""1""><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", rst_ado_t.Fields.Item(z - 1).Name))
                                                            Next
                                                            sw.WriteLine("    </ss:Row>")
                                                            Dim m_t_t As Integer
                                                            'se agregan los datos
                                                            m_t_t = rst_ado_t.Fields.Count - 1

                                                            If rst_ado_t.EOF = False Or rst_ado_t.BOF = False Then
                                                                rst_ado_t.MoveFirst()
                                                            End If

                                                            While rst_ado_t.EOF = False

                                                                ' Only priorities 1, 2 and 3 are written. Val turns
                                                                ' the text into a number and gives 0 for empty or
                                                                ' non-numeric text, so 0, blank and values of 4 or
                                                                ' more are skipped, while a value such as 2.5
                                                                ' passes. The header above is written even if every
                                                                ' row is filtered out.
                                                                If Val(rst_ado_t.Fields.Item("prioridad").Value.ToString) > 0 And Val(rst_ado_t.Fields.Item("prioridad").Value.ToString) < 4 Then
                                                                    sw.WriteLine("    <ss:Row>")
                                                                    For p = 0 To m_t_t
                                                                        Dim sp As String = ""
                                                                        If IsDBNull(rst_ado_t.Fields.Item(p).Value) = False Then
                                                                            sp = Format(valida_textbox_excel(rst_ado_t.Fields.Item(p).Value.ToString), "")
                                                                        Else
                                                                            sp = ""
                                                                        End If

                                                                        If sp = Nothing Then
                                                                            sp = ""
                                                                        End If

                                                                        sw.WriteLine(String.Format("      <ss:Cell ss:StyleID=""2""><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", sp.ToString))
                                                                    Next
                                                                    sw.WriteLine("    </ss:Row>")
                                                                End If

                                                                ' MoveNext sits outside the priority test, so
                                                                ' skipped rows still advance the cursor and the loop
                                                                ' ends.
                                                                rst_ado_t.MoveNext()
                                                            End While

                                                        End If
                                                        ' Normal-path cleanup of the history recordset and
                                                        ' its connection.
                                                        rst_ado_t.Close()
                                                        rst_ado_t = Nothing
                                                        dbs_ado_t.Close()
                                                        dbs_ado_t = Nothing

                                                    End If

                                                Catch ex As Exception
                                                    ' History errors are dropped without a message.
                                                    ' Cleanup closes only objects whose State is above
                                                    ' 0, ADO's closed state, so Close is never called on
                                                    ' a recordset or connection that is not open.
                                                    Err.Clear()
                                                    If IsNothing(rst_ado_t) = False Then
                                                        If rst_ado_t.State > 0 Then
                                                            rst_ado_t.Close()
                                                        End If
                                                        rst_ado_t = Nothing
                                                    End If
                                                    If IsNothing(dbs_ado_t) = False Then
                                                        If dbs_ado_t.State > 0 Then
                                                            dbs_ado_t.Close()
                                                        End If
                                                        dbs_ado_t = Nothing
                                                    End If
                                                End Try

                                            End If

                                            ' Ends this record's sheet; the zone, log and history
                                            ' blocks all sit in this one table.
                                            sw.WriteLine("  </ss:Table>")
                                            sw.WriteLine("</ss:Worksheet>")

                                            ' Moves to the next record, which starts the next
                                            ' worksheet.
                                            rst_ado.MoveNext()
                                        End While
                                    End If

                                    ' The closing tag and Close run only when everything above
                                    ' succeeded; Close flushes the buffered text to the file.
                                    sw.WriteLine("</ss:Workbook>")
                                    sw.Close()

                                Catch ex As Exception
                                    ' Errors while writing show as a critical message box. Control
                                    ' then continues to the shared cleanup after the branches,
                                    ' which closes the recordset and connection.
                                    MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
                                    Err.Clear()
                                Finally
                                    sw = Nothing

                                End Try
                            Else
                                If idioma = "English" Then
                                    MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                                Else
                                    MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                                End If

                            End If

                        Else

                            ' Without CheckBox1, the same open recordset, still on its first row,
                            ' and the connection go to report, which reads the recordset to EOF.
                            report(rst_ado, dbs_ado)

                        End If

                    ElseIf ComboBox1.Text <> "" Then


                        ' The account is the last four characters of the combo text, which the
                        ' load handler builds as nombre - cuenta; an item such as Shop - 1234
                        ' gives 1234. Text typed into the box is cut the same way.
                        Dim l_nc As String = Strings.Right(ComboBox1.Text, 4)


                        rst_ado = New ADODB.Recordset
                        ' The same query as the all-accounts branch, with the account bound as a
                        ' third parameter.
                        rst_ado.Open(comando(dbs_ado, "select * from registros where fecha_ini between ? and ? and cuenta = ?", t_fi_1, t_ff_1, l_nc), System.Reflection.Missing.Value, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockBatchOptimistic)
                        ' An empty result closes both objects and returns here too, skipping the
                        ' shared cleanup below.
                        If rst_ado.EOF Then
                            If idioma = "English" Then
                                MsgBox("No Records Found")
                            Else
                                MsgBox("No Existen Registros")
                            End If
                            rst_ado.Close()
                            dbs_ado.Close()
                            Me.Cursor = Cursors.Default
                            Exit Sub
                        End If
                        ' From here the export and viewer paths repeat the all-accounts branch
                        ' step by step, only over the filtered recordset. A change to one branch
                        ' needs the same edit in the other.
                        If CheckBox1.Checked = True Then
                            If idioma = "English" Then
                                SaveFileDialog1.Filter = "Exel File xls|*.xls"
                                SaveFileDialog1.Title = "Save as"
                            Else
                                SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                                SaveFileDialog1.Title = "Guardar Como"
                            End If

                            If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""
                            If SaveFileDialog1.FileName <> "" Then

                                ' The file at the chosen path is replaced, not appended to, as in
                                ' the all-accounts branch.
                                Dim sw = New StreamWriter(SaveFileDialog1.FileName, False)
                                Try

                                    'cabezera del documento excel
                                    sw.WriteLine("<?xml version=""1.0""?>")
                                    sw.WriteLine("<?mso-application progid=""Excel.Sheet""?>")
                                    sw.WriteLine("<ss:Workbook xmlns:ss=""urn:schemas-microsoft-com:office:spreadsheet"">")
                                    sw.WriteLine("  <ss:Styles>")
                                    sw.WriteLine("    <ss:Style ss:ID=""1"">")
                                    sw.WriteLine("      <ss:Font ss:Bold=""1""/>")
                                    sw.WriteLine("      <ss:Alignment ss:Horizontal=""Center"" ss:Vertical=""Center"" ss:WrapText=""1""/>")
                                    sw.WriteLine("      <ss:Interior ss:Color=""#C0C0C0"" ss:Pattern=""Solid""/>")
                                    sw.WriteLine("    </ss:Style>")
                                    sw.WriteLine("    <ss:Style ss:ID=""2"">")
                                    sw.WriteLine("      <ss:Alignment ss:Vertical=""Center"" ss:WrapText=""1""/>")
                                    sw.WriteLine("    </ss:Style>")
                                    sw.WriteLine("  </ss:Styles>")

                                    'hoja agregada a una hoja de excel
                                    If idioma = "English" Then
                                        sw.WriteLine("<ss:Worksheet ss:Name=""Maintenance Report"">")
                                    Else
                                        sw.WriteLine("<ss:Worksheet ss:Name=""Reporte de Mantenimimento"">")
                                    End If


                                    sw.WriteLine("  <ss:Table>")

                                    Dim i_tmn As Integer

                                    'se agrega la primera fila (la cabezera)
                                    i_tmn = rst_ado.Fields.Count
                                    sw.WriteLine("    <ss:Row>")
                                    For z = 1 To rst_ado.Fields.Count
                                        sw.WriteLine(String.Format("      <ss:Cell ss:StyleID=""1""><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", rst_ado.Fields.Item(z - 1).Name))
                                    Next
                                    sw.WriteLine("    </ss:Row>")

                                    Dim m_t As Integer
                                    'se agregan los datos
                                    m_t = rst_ado.Fields.Count - 1
                                    ' The rewind always runs, because the EOF test above the
                                    ' dialog has already passed.
                                    If rst_ado.EOF = False Or rst_ado.BOF = False Then
                                        rst_ado.MoveFirst()
                                    End If

                                    While rst_ado.EOF = False
                                        sw.WriteLine("    <ss:Row>")
                                        For p = 0 To m_t
                                            Dim sp As String = ""
                                            If IsDBNull(rst_ado.Fields.Item(p).Value) = False Then
                                                sp = Format(valida_textbox_excel(rst_ado.Fields.Item(p).Value.ToString), "")
                                            Else
                                                sp = ""
                                            End If

                                            If sp = Nothing Then
                                                sp = ""
                                            End If

                                            sw.WriteLine(String.Format("      <ss:Cell ss:StyleID=""2""><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", sp.ToString))

                                        Next
                                        sw.WriteLine("    </ss:Row>")
                                        rst_ado.MoveNext()
                                    End While

                                    sw.WriteLine("  </ss:Table>")
                                    sw.WriteLine("</ss:Worksheet>")

                                    'hojas de las zonas
                                    If CheckBox2.Checked = True Then
                                        ' The main sheet loop left the cursor at EOF; it is
                                        ' rewound before one sheet per record is written.
                                        rst_ado.MoveFirst()
                                        While rst_ado.EOF = False
                                            Dim i_t As Integer = 0

                                            sw.WriteLine("<ss:Worksheet ss:Name=""" & rst_ado.Fields.Item("cuenta").Value.ToString & "   "">")
                                            sw.WriteLine("  <ss:Table>")
                                            'aqui escribo la hoja de la cuenta con las zonas.
                                            'en caso de requerirse
                                            Dim rst_refcli_dif_z As New ADODB.Recordset
                                            ' Zones for this record, matched on id_cli against the
                                            ' record id.
                                            rst_refcli_dif_z.Open(comando(dbs_ado, "select * from zonas where id_cli = ? order by zona asc", rst_ado.Fields.Item("id").Value.ToString), System.Reflection.Missing.Value, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
                                            If rst_refcli_dif_z.EOF = False Then

                                                i_t = rst_refcli_dif_z.Fields.Count
                                                sw.WriteLine("    <ss:Row>")
                                                For z = 1 To rst_refcli_dif_z.Fields.Count
                                                    sw.WriteLine(String.Format("      <ss:Cell ss:StyleID=""1""><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", rst_refcli_dif_z.Fields.Item(z - 1).Name))
                                                Next
                                                sw.WriteLine("    </ss:Row>")
                                                Dim m_t_z As Integer
                                                'se agregan los datoscuenta_st
                                                m_t_z = rst_refcli_dif_z.Fields.Count - 1

                                                If rst_refcli_dif_z.EOF = False Or rst_refcli_dif_z.BOF = False Then
                                                    rst_refcli_dif_z.MoveFirst()
                                                End If

                                                While rst_refcli_dif_z.EOF = False
                                                    sw.WriteLine("    <ss:Row>")
                                                    For p = 0 To m_t_z
                                                        Dim sp As String = ""
                                                        If IsDBNull(rst_refcli_dif_z.Fields.Item(p).Value) = False Then
                                                            sp = Format(valida_textbox_excel(rst_refcli_dif_z.Fields.Item(p).Value.ToString), "")
                                                        Else
                                                            sp = ""
                                                        End If

                                                        If sp = Nothing Then
                                                            sp = ""
                                                        End If

                                                        sw.WriteLine(String.Format("      <ss:Cell ss:StyleID=""2""><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", sp.ToString))

                                                    Next
                                                    sw.WriteLine("    </ss:Row>")
                                                    rst_refcli_dif_z.MoveNext()
                                                End While

                                            End If
                                            rst_refcli_dif_z.Close()
                                            rst_refcli_dif_z = Nothing

                                            'aqui escribo la hoja de la cuenta con el log de operadores.
                                            'en caso de requerirse
                                            Dim rst_log As New ADODB.Recordset
                                            ' Operator log rows for the same record follow the
                                            ' zone rows in the same table.
                                            rst_log.Open(comando(dbs_ado, "select * from log_opr where id_cli = ? order by fecha,hora asc", rst_ado.Fields.Item("id").Value.ToString), System.Reflection.Missing.Value, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
                                            If rst_log.EOF = False Then

                                                i_t = rst_log.Fields.Count
                                                sw.WriteLine("    <ss:Row>")
                                                For z = 1 To rst_log.Fields.Count
                                                    sw.WriteLine(String.Format("      <ss:Cell ss:StyleID=""1""><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", rst_log.Fields.Item(z - 1).Name))
                                                Next
                                                sw.WriteLine("    </ss:Row>")
                                                Dim m_t_z As Integer
                                                'se agregan los datoscuenta_st
                                                m_t_z = rst_log.Fields.Count - 1

                                                If rst_log.EOF = False Or rst_log.BOF = False Then
                                                    rst_log.MoveFirst()
                                                End If

                                                While rst_log.EOF = False
                                                    sw.WriteLine("    <ss:Row>")
                                                    For p = 0 To m_t_z
                                                        Dim sp As String = ""
                                                        If IsDBNull(rst_log.Fields.Item(p).Value) = False Then
                                                            sp = Format(valida_textbox_excel(rst_log.Fields.Item(p).Value.ToString), "")
                                                        Else
                                                            sp = ""
                                                        End If

                                                        If sp = Nothing Then
                                                            sp = ""
                                                        End If

                                                        sw.WriteLine(String.Format("      <ss:Cell ss:StyleID=""2""><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", sp.ToString))

                                                    Next
                                                    sw.WriteLine("    </ss:Row>")
                                                    rst_log.MoveNext()
                                                End While

                                            End If
                                            rst_log.Close()
                                            rst_log = Nothing

                                            If CheckBox3.Checked = True Then
                                                Dim dbs_ado_t As New ADODB.Connection
                                                Dim rst_ado_t As New ADODB.Recordset
                                                ' The inner Try keeps a history failure for one
                                                ' account from aborting the whole file.
                                                Try
                                                    If carga_db(dbs_ado_t, "hst_Tellatra") = True Then

                                                        Dim t_fi, t_ff, t_hi, t_hf As String

                                                        t_fi = Format(DateTime.Parse(rst_ado.Fields.Item("fecha_ini").Value.ToString), "yyyy-MM-dd")
                                                        t_ff = Format(DateTime.Parse(rst_ado.Fields.Item("fecha_fin").Value.ToString), "yyyy-MM-dd")
                                                        t_hi = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")
                                                        t_hf = Format(DateTime.Parse("23:59:00"), "HH:mm:ss")

                                                        ' Same per-account table name and parameter order as
                                                        ' the all-accounts branch; an account rejected by
                                                        ' cuenta_tabla lands in the Catch below.
                                                        rst_ado_t.Open(comando(dbs_ado_t, "select fecha,hora,cuenta_mst,num_part,tipo,nombre,particion,codigo,descripcion,comentario,opr,linea,receptor,prioridad from  t_" & cuenta_tabla(rst_ado.Fields.Item("cuenta").Value.ToString) & "historia where cuenta_mst = ? and concat(fecha,' ',hora) between concat(?,' ',?) and concat(?,' ',?) order by fecha, hora, cuenta_mst, num_part asc", rst_ado.Fields.Item("cuenta").Value.ToString, t_fi, t_hi, t_ff, t_hf), System.Reflection.Missing.Value, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
                                                        If rst_ado_t.EOF = False Then

                                                            i_t = rst_ado_t.Fields.Count
                                                            sw.WriteLine("    <ss:Row>")
                                                            For z = 1 To rst_ado_t.Fields.Count
                                                                sw.WriteLine(String.Format("      <ss:Cell ss:StyleID=""1""><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", rst_ado_t.Fields.Item(z - 1).Name))
                                                            Next
                                                            sw.WriteLine("    </ss:Row>")
                                                            Dim m_t_t As Integer
                                                            'se agregan los datos
                                                            m_t_t = rst_ado_t.Fields.Count - 1

                                                            If rst_ado_t.EOF = False Or rst_ado_t.BOF = False Then
                                                                rst_ado_t.MoveFirst()
                                                            End If

                                                            While rst_ado_t.EOF = False

                                                                ' Only priorities 1 to 3 are written; a blank or
                                                                ' non-numeric priority reads as 0 through Val and is
                                                                ' skipped.
                                                                If Val(rst_ado_t.Fields.Item("prioridad").Value.ToString) > 0 And Val(rst_ado_t.Fields.Item("prioridad").Value.ToString) < 4 Then
                                                                    sw.WriteLine("    <ss:Row>")
                                                                    For p = 0 To m_t_t
                                                                        Dim sp As String = ""
                                                                        If IsDBNull(rst_ado_t.Fields.Item(p).Value) = False Then
                                                                            sp = Format(valida_textbox_excel(rst_ado_t.Fields.Item(p).Value.ToString), "")
                                                                        Else
                                                                            sp = ""
                                                                        End If

                                                                        If sp = Nothing Then
                                                                            sp = ""
                                                                        End If

                                                                        sw.WriteLine(String.Format("      <ss:Cell ss:StyleID=""2""><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", sp.ToString))
                                                                    Next
                                                                    sw.WriteLine("    </ss:Row>")
                                                                End If

                                                                rst_ado_t.MoveNext()
                                                            End While

                                                        End If
                                                        rst_ado_t.Close()
                                                        rst_ado_t = Nothing
                                                        dbs_ado_t.Close()
                                                        dbs_ado_t = Nothing

                                                    End If

                                                Catch ex As Exception
                                                    Err.Clear()
                                                    If IsNothing(rst_ado_t) = False Then
                                                        If rst_ado_t.State > 0 Then
                                                            rst_ado_t.Close()
                                                        End If
                                                        rst_ado_t = Nothing
                                                    End If
                                                    If IsNothing(dbs_ado_t) = False Then
                                                        If dbs_ado_t.State > 0 Then
                                                            dbs_ado_t.Close()
                                                        End If
                                                        dbs_ado_t = Nothing
                                                    End If
                                                End Try

                                            End If

                                            sw.WriteLine("  </ss:Table>")
                                            sw.WriteLine("</ss:Worksheet>")

                                            ' Next record, next worksheet.
                                            rst_ado.MoveNext()
                                        End While
                                    End If

                                    sw.WriteLine("</ss:Workbook>")
                                    sw.Close()

                                Catch ex As Exception
                                    ' A writing error shows its message; the recordset and
                                    ' connection are still closed after the branches.
                                    MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
                                    Err.Clear()
                                Finally
                                    sw = Nothing

                                End Try
                            Else
                                If idioma = "English" Then
                                    MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                                Else
                                    MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                                End If

                            End If

                        Else

                            ' The viewer path for a single account, with the same requirement that
                            ' the recordset sit on its first row.
                            report(rst_ado, dbs_ado)

                        End If


                    End If

                    ' Shared cleanup for both branches. By now the export or report has moved
                    ' rst_ado to EOF, but the recordset is still open.
                    rst_ado.Close()
                    rst_ado = Nothing
                    dbs_ado.Close()
                    dbs_ado = Nothing
                End If
                ' Also reached when carga_db returned False, so the cursor is restored even though
                ' nothing was queried.
                Me.Cursor = Cursors.Default

            End If


        Catch ex As Exception
            ' Any unexpected error shows its raw message. The cursor is reset here because the
            ' normal reset above is skipped.
            MsgBox(ex.Message)
            Err.Clear()
            Me.Cursor = Cursors.Default
        End Try

    End Sub
    ''' <summary>
    ''' Copies each record into the mantenimientos table of a reportviewer object. With CheckBox2,
    ''' and CheckBox3 inside it, it appends zone, operator log and history rows to zonas_mant,
    ''' log_opr_mant and report_mant_hst, each tagged with id_cli. Reading starts wherever the
    ''' cursor is, so the caller must pass a recordset positioned on its first row. The filled
    ''' object then goes to Frm_reportes, which is shown modally.
    ''' </summary>
    Private Sub report(rst_ado As ADODB.Recordset, dbs_ado As ADODB.Connection)

        Try

            Dim rv As New reportviewer
            carga_logo(rv)
            ' All records share this one table; every record adds exactly one row.
            Dim rv_dts As DataTable = rv.Tables.Item("mantenimientos")
            While rst_ado.EOF = False
                'verifico que datos hay para ser cargados y los voy cargando
                Dim dr As DataRow
                ' Every field starts as empty text, so a null column becomes an empty value in the
                ' DataRow instead of DBNull.
                Dim nom_cli = "", cuenta = "", tecnico = "", fecha_ini = "", fecha_fin = "", e_l_r = "", e_l_v = "", e_r_r = "", e_r_v = "", f_b_r = "", f_b_v = "", f_ac_v = "", f_ac_r = "", d_l_r = "", d_l_v = "", d_r_r = "", d_r_v = "", dial_r = "", dial_v = "", f_s_r = "", f_s_v = "", obs = "", culm = ""

                If IsDBNull(rst_ado.Fields.Item("nombre").Value) = False Then
                    nom_cli = rst_ado.Fields.Item("nombre").Value.ToString
                End If
                If IsDBNull(rst_ado.Fields.Item("cuenta").Value) = False Then
                    cuenta = rst_ado.Fields.Item("cuenta").Value.ToString
                End If
                If IsDBNull(rst_ado.Fields.Item("tecnico").Value) = False Then
                    tecnico = rst_ado.Fields.Item("tecnico").Value.ToString
                End If
                If IsDBNull(rst_ado.Fields.Item("fecha_ini").Value) = False Then
                    fecha_ini = rst_ado.Fields.Item("fecha_ini").Value.ToString
                End If
                If IsDBNull(rst_ado.Fields.Item("fecha_fin").Value) = False Then
                    fecha_fin = rst_ado.Fields.Item("fecha_fin").Value.ToString
                End If
                ' The eventos_* and falla_bateria_* source columns are stored below under the
                ' shorter evt_* and falla_bat_* DataTable columns; the other columns keep their
                ' names.
                If IsDBNull(rst_ado.Fields.Item("eventos_linea_r").Value) = False Then
                    e_l_r = rst_ado.Fields.Item("eventos_linea_r").Value.ToString
                End If
                If IsDBNull(rst_ado.Fields.Item("eventos_linea_v").Value) = False Then
                    e_l_v = rst_ado.Fields.Item("eventos_linea_v").Value.ToString
                End If
                If IsDBNull(rst_ado.Fields.Item("eventos_red_r").Value) = False Then
                    e_r_r = rst_ado.Fields.Item("eventos_red_r").Value.ToString
                End If
                If IsDBNull(rst_ado.Fields.Item("eventos_red_v").Value) = False Then
                    e_r_v = rst_ado.Fields.Item("eventos_red_v").Value.ToString
                End If
                If IsDBNull(rst_ado.Fields.Item("falla_bateria_r").Value) = False Then
                    f_b_r = rst_ado.Fields.Item("falla_bateria_r").Value.ToString
                End If
                If IsDBNull(rst_ado.Fields.Item("falla_bateria_v").Value) = False Then
                    f_b_v = rst_ado.Fields.Item("falla_bateria_v").Value.ToString
                End If
                If IsDBNull(rst_ado.Fields.Item("falla_ac_v").Value) = False Then
                    f_ac_v = rst_ado.Fields.Item("falla_ac_v").Value.ToString
                End If
                If IsDBNull(rst_ado.Fields.Item("falla_ac_r").Value) = False Then
                    f_ac_r = rst_ado.Fields.Item("falla_ac_r").Value.ToString
                End If
                If IsDBNull(rst_ado.Fields.Item("dls_linea_r").Value) = False Then
                    d_l_r = rst_ado.Fields.Item("dls_linea_r").Value.ToString
                End If
                If IsDBNull(rst_ado.Fields.Item("dls_linea_v").Value) = False Then
                    d_l_v = rst_ado.Fields.Item("dls_linea_v").Value.ToString
                End If
                If IsDBNull(rst_ado.Fields.Item("dls_red_r").Value) = False Then
                    d_r_r = rst_ado.Fields.Item("dls_red_r").Value.ToString
                End If
                If IsDBNull(rst_ado.Fields.Item("dls_red_v").Value) = False Then
                    d_r_v = rst_ado.Fields.Item("dls_red_v").Value.ToString
                End If
                If IsDBNull(rst_ado.Fields.Item("dialer_r").Value) = False Then
                    dial_r = rst_ado.Fields.Item("dialer_r").Value.ToString
                End If
                If IsDBNull(rst_ado.Fields.Item("dialer_v").Value) = False Then
                    dial_v = rst_ado.Fields.Item("dialer_v").Value.ToString
                End If
                If IsDBNull(rst_ado.Fields.Item("falla_sirena_r").Value) = False Then
                    f_s_r = rst_ado.Fields.Item("falla_sirena_r").Value.ToString
                End If
                If IsDBNull(rst_ado.Fields.Item("falla_sirena_v").Value) = False Then
                    f_s_v = rst_ado.Fields.Item("falla_sirena_v").Value.ToString
                End If
                If IsDBNull(rst_ado.Fields.Item("observaciones").Value) = False Then
                    obs = rst_ado.Fields.Item("observaciones").Value.ToString
                End If
                If IsDBNull(rst_ado.Fields.Item("culminado").Value) = False Then
                    culm = rst_ado.Fields.Item("culminado").Value.ToString
                End If


                ' The new row takes the collected texts under the reportviewer table's column
                ' names; a name missing from that table throws and ends the whole report in the
                ' Catch.
                dr = rv_dts.NewRow()
                dr.Item("nombre") = nom_cli
                dr.Item("cuenta") = cuenta
                dr.Item("tecnico") = tecnico
                dr.Item("fecha_ini") = fecha_ini
                dr.Item("fecha_fin") = fecha_fin
                dr.Item("evt_linea_r") = e_l_r
                dr.Item("evt_linea_v") = e_l_v
                dr.Item("evt_red_r") = e_r_r
                dr.Item("evt_red_v") = e_r_v
                dr.Item("falla_bat_r") = f_b_r
                dr.Item("falla_bat_v") = f_b_v
                dr.Item("falla_ac_v") = f_ac_v
                dr.Item("falla_ac_r") = f_ac_r
                dr.Item("dls_linea_r") = d_l_r
                dr.Item("dls_linea_v") = d_l_v
                dr.Item("dls_red_r") = d_r_r
                dr.Item("dls_red_v") = d_r_v
                dr.Item("dialer_r") = dial_r
                dr.Item("dialer_v") = dial_v
                dr.Item("falla_sirena_r") = f_s_r
                dr.Item("falla_sirena_v") = f_s_v
                dr.Item("observaciones") = obs
                dr.Item("culminado") = culm
                ' id_cli keeps the raw record id, the same key the child tables carry, so the
                ' report can relate zone, log and history rows to their maintenance record.
                dr.Item("id_cli") = rst_ado.Fields.Item("id").Value
                rv_dts.Rows.Add(dr)

                ' ii holds the raw ADO value as Object, so the > 0 test below is a late-bound
                ' comparison.
                Dim ii = rst_ado.Fields.Item("id").Value

                If CheckBox2.Checked = True Then 'segun datos del cliente
                    ' Detail rows are fetched only for a positive id.
                    If ii > 0 Then
                        Dim rst_refcli_dif_z As New ADODB.Recordset
                        rst_refcli_dif_z.Open(comando(dbs_ado, "select * from zonas where id_cli = ? order by zona asc", ii.ToString), System.Reflection.Missing.Value, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
                        If rst_refcli_dif_z.EOF = False Then
                            Dim rv_ds As New reportviewer

                            ' Zone rows from successive records accumulate in one shared
                            ' zonas_mant table and are told apart by id_cli.
                            Dim rv_dts_z As DataTable = rv.Tables.Item("zonas_mant")
                            Dim dr_z As DataRow
                            While rst_refcli_dif_z.EOF = False
                                'verifico que datos hay para ser cargados y los voy cargando

                                Dim correccion = "", P_R = "", P_V = ""
                                If IsDBNull(rst_refcli_dif_z.Fields.Item("correccion").Value) = False Then
                                    correccion = rst_refcli_dif_z.Fields.Item("correccion").Value.ToString
                                End If
                                If IsDBNull(rst_refcli_dif_z.Fields.Item("prueba_r").Value) = False Then
                                    P_R = rst_refcli_dif_z.Fields.Item("prueba_r").Value.ToString
                                End If
                                If IsDBNull(rst_refcli_dif_z.Fields.Item("prueba_v").Value) = False Then
                                    P_V = rst_refcli_dif_z.Fields.Item("prueba_v").Value.ToString
                                End If

                                dr_z = rv_dts_z.NewRow()
                                ' These columns are read without a null test;
                                ' DBNull.Value.ToString returns empty text, so a null still ends
                                ' up as an empty value.
                                dr_z.Item("zona") = rst_refcli_dif_z.Fields.Item("zona").Value.ToString
                                dr_z.Item("cuenta_mst") = rst_refcli_dif_z.Fields.Item("cuenta_mst").Value.ToString
                                dr_z.Item("num_part") = rst_refcli_dif_z.Fields.Item("num_part").Value.ToString
                                dr_z.Item("descripcion") = rst_refcli_dif_z.Fields.Item("descripcion").Value.ToString
                                dr_z.Item("correccion") = correccion
                                dr_z.Item("prueba_r") = P_R
                                dr_z.Item("prueba_v") = P_V
                                dr_z.Item("id_cli") = rst_refcli_dif_z.Fields.Item("id_cli").Value.ToString

                                rv_dts_z.Rows.Add(dr_z)

                                rst_refcli_dif_z.MoveNext()
                            End While
                            ' Drops only the local references; the table and its rows stay inside
                            ' rv.
                            rv_dts_z = Nothing
                            dr_z = Nothing
                        End If
                        rst_refcli_dif_z.Close()
                        rst_refcli_dif_z = Nothing

                        Dim rst_log As New ADODB.Recordset
                        ' The operator log for the same id, ordered by fecha then hora, as in the
                        ' spreadsheet path.
                        rst_log.Open(comando(dbs_ado, "select * from log_opr where id_cli = ? order by fecha,hora asc", ii.ToString), System.Reflection.Missing.Value, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
                        If rst_log.EOF = False Then
                            Dim rv_ds As New reportviewer
                            ' Log rows are appended to the shared log_opr_mant table across all
                            ' records.
                            Dim rv_dts_z As DataTable = rv.Tables.Item("log_opr_mant")
                            Dim dr_z As DataRow
                            While rst_log.EOF = False
                                'verifico que datos hay para ser cargados y los voy cargando

                                dr_z = rv_dts_z.NewRow()

                                dr_z.Item("operador") = rst_log.Fields.Item("operador").Value.ToString
                                dr_z.Item("cuenta_mst") = rst_log.Fields.Item("cuenta_mst").Value.ToString
                                dr_z.Item("fecha") = rst_log.Fields.Item("fecha").Value.ToString
                                dr_z.Item("hora") = rst_log.Fields.Item("hora").Value.ToString
                                dr_z.Item("id_cli") = rst_log.Fields.Item("id_cli").Value.ToString

                                rv_dts_z.Rows.Add(dr_z)

                                rst_log.MoveNext()
                            End While
                            rv_dts_z = Nothing
                            dr_z = Nothing
                        End If
                        rst_log.Close()
                        rst_log = Nothing

                        ' CheckBox3 is checked only inside the CheckBox2 block, so history is
                        ' never added without zones and log.
                        If CheckBox3.Checked = True Then
                            Dim dbs_ado_t As New ADODB.Connection
                            Dim rst_ado_t As New ADODB.Recordset
                            Try
                                If carga_db(dbs_ado_t, "hst_Tellatra") = True Then
                                    Dim t_fi, t_ff, t_hi, t_hf As String

                                    ' Here the window comes from the text already copied into
                                    ' fecha_ini and fecha_fin. If either column was null, that
                                    ' text is empty, Parse throws, and the Catch leaves this
                                    ' record without history.
                                    t_fi = Format(DateTime.Parse(fecha_ini), "yyyy-MM-dd")
                                    t_ff = Format(DateTime.Parse(fecha_fin), "yyyy-MM-dd")
                                    t_hi = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")
                                    t_hf = Format(DateTime.Parse("23:59:00"), "HH:mm:ss")

                                    ' Same t_ plus account plus historia table and the same
                                    ' parameter order as the spreadsheet path, using the account
                                    ' text read at the top of the loop.
                                    rst_ado_t.Open(comando(dbs_ado_t, "select fecha,hora,cuenta_mst,num_part,tipo,nombre,particion,codigo,descripcion,comentario,opr,linea,receptor,prioridad from  t_" & cuenta_tabla(cuenta) & "historia where cuenta_mst = ? and concat(fecha,' ',hora) between concat(?,' ',?) and concat(?,' ',?) order by fecha, hora, cuenta_mst, num_part asc", cuenta, t_fi, t_hi, t_ff, t_hf), System.Reflection.Missing.Value, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
                                    If rst_ado_t.EOF = False Then

                                        Dim rv_ds As New reportviewer
                                        Dim rv_dts_z As DataTable = rv.Tables.Item("report_mant_hst")
                                        Dim dr_z As DataRow
                                        While rst_ado_t.EOF = False
                                            'verifico que datos hay para ser cargados y los voy cargando

                                            If Val(rst_ado_t.Fields.Item("prioridad").Value.ToString) > 0 And Val(rst_ado_t.Fields.Item("prioridad").Value.ToString) < 4 Then
                                                dr_z = rv_dts_z.NewRow

                                                dr_z.Item("cuenta_mst") = rst_ado_t.Fields.Item("cuenta_mst").Value.ToString
                                                dr_z.Item("fecha") = rst_ado_t.Fields.Item("fecha").Value.ToString
                                                dr_z.Item("hora") = rst_ado_t.Fields.Item("hora").Value.ToString
                                                ' The history nombre column is stored as nom_cuenta;
                                                ' prioridad is used only for the filter and is not
                                                ' copied.
                                                dr_z.Item("nom_cuenta") = rst_ado_t.Fields.Item("nombre").Value.ToString
                                                dr_z.Item("num_part") = rst_ado_t.Fields.Item("num_part").Value.ToString
                                                dr_z.Item("particion") = rst_ado_t.Fields.Item("particion").Value.ToString
                                                dr_z.Item("tipo") = rst_ado_t.Fields.Item("tipo").Value.ToString
                                                dr_z.Item("codigo") = rst_ado_t.Fields.Item("codigo").Value.ToString
                                                dr_z.Item("descripcion") = rst_ado_t.Fields.Item("descripcion").Value.ToString
                                                dr_z.Item("comentario") = rst_ado_t.Fields.Item("comentario").Value.ToString
                                                dr_z.Item("opr") = rst_ado_t.Fields.Item("opr").Value.ToString
                                                dr_z.Item("linea") = rst_ado_t.Fields.Item("linea").Value.ToString
                                                dr_z.Item("receptor") = rst_ado_t.Fields.Item("receptor").Value.ToString

                                                rv_dts_z.Rows.Add(dr_z)

                                            End If


                                            ' The cursor advances whether or not the row passed
                                            ' the filter.
                                            rst_ado_t.MoveNext()
                                        End While
                                        rv_dts_z = Nothing
                                        dr_z = Nothing
                                    End If
                                    rst_ado_t.Close()
                                    rst_ado_t = Nothing
                                    dbs_ado_t.Close()
                                    dbs_ado_t = Nothing
                                End If

                            Catch ex As Exception
                                ' History errors are dropped silently. Only objects whose State is
                                ' above 0, meaning open, get closed, and the report continues with
                                ' the next record.
                                Err.Clear()
                                If IsNothing(rst_ado_t) = False Then
                                    If rst_ado_t.State > 0 Then
                                        rst_ado_t.Close()
                                    End If
                                    rst_ado_t = Nothing
                                End If
                                If IsNothing(dbs_ado_t) = False Then
                                    If dbs_ado_t.State > 0 Then
                                        dbs_ado_t.Close()
                                    End If
                                    dbs_ado_t = Nothing
                                End If

                            End Try


                        End If


                    End If

                End If

                ' Next maintenance record; the loop ends at EOF, which is where Button1_Click
                ' finds the recordset when it closes it.
                rst_ado.MoveNext()
            End While
            ' The viewer opens only when at least one maintenance row was added. Each record adds
            ' one, so any non-empty recordset shows it.
            If IsNothing(rv_dts) = False Then
                If rv_dts.Rows.Count > 0 Then
                    ' The filled reportviewer object goes to Frm_reportes before the form is
                    ' shown; ShowDialog blocks this click until the viewer is closed.
                    Frm_reportes.cargar_mantenimientos(rv)
                    Frm_reportes.TopLevel = True
                    Frm_reportes.ShowDialog()


                End If
            End If
        Catch ex As Exception
            ' Any error while filling stops the loop and skips the viewer without a message.
            ' Button1_Click then carries on and closes the recordset and connection.
            Err.Clear()

        End Try
    End Sub
    ''' <summary>
    ''' Only drops the references. The connection and recordset are already closed at the end of
    ''' each successful click.
    ''' </summary>
    Private Sub Frm_rep_log_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        dbs_ado = Nothing
        rst_ado = Nothing
    End Sub

    ''' <summary>
    ''' Escape closes the form, the same as the exit menu item.
    ''' </summary>
    Private Sub Frm_rep_log_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Sets up the form before use: resets the controls, puts both pickers on today, and fills
    ''' ComboBox1 from cliente through the dbs connection, which this class does not create. Errors
    ''' show their message and leave the list as far as it got.
    ''' </summary>
    Private Sub Frm_rep_log_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        'idioma

        lengua.lgj_frm_rep_log()
        'fin idioma

        Try
            ComboBox1.Text = False
            CheckBox2.Checked = False
            CheckBox1.Checked = False

            ' Now.ToUniversalTime.ToLocalTime gives local now again. Formatting it as dd/MM/yyyy
            ' and assigning the result back drops the time of day, so both pickers start on today
            ' and the default range is a single day.
            DateTimePicker1.Value = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")

            DateTimePicker2.Value = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
            ComboBox1.Items.Clear()
            ' The blank first entry is how the user asks for every account, and it sends
            ' Button1_Click down the unfiltered branch.
            ComboBox1.Items.Add("")
            Dim rst As New ADODB.Recordset
            ' A read-only static cursor over all clients on the shared dbs connection.
            rst.Open("Select cuenta,nombre from cliente", dbs, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
            While rst.EOF = False
                'verifico que datos hay para ser cargados y los voy cargando
                If IsDBNull(rst.Fields.Item("nombre").Value) = False Then
                    ComboBox1.Items.Add(rst.Fields.Item("nombre").Value.ToString & " - " & rst.Fields.Item("cuenta").Value.ToString)
                End If
                rst.MoveNext()
            End While
            rst.Close()
            rst = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Keystroke filter that lets through letters, digits and control keys such as Backspace, and
    ''' swallows everything else by setting Handled.
    ''' </summary>
    Private Sub TextBox1_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs)
        Select Case True
            Case Char.IsLetterOrDigit(e.KeyChar)
                e.Handled = False
            Case Char.IsControl(e.KeyChar)
                e.Handled = False
            Case Else
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Builds a text command for cn whose ? placeholders are filled by position. Each value in
    ''' valores is appended as a varchar input parameter, so the order of arguments must match the
    ''' order of the ? marks in sql. Callers pass the returned command straight to Recordset.Open.
    ''' </summary>
    Private Function comando(cn As ADODB.Connection, sql As String, ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = cn
        cmd.CommandText = sql
        cmd.CommandType = CommandTypeEnum.adCmdText
        For Each v As String In valores
            ' The parameter size is the value's length but never below 1, since a varchar
            ' parameter needs a positive size; "1234" gets 4. The parameter names are empty
            ' because binding is purely positional.
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(v.Length, 1), v))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Guards an account before it is joined into a table name. Any character that is not a letter
    ''' or digit throws ArgumentException; otherwise the text comes back unchanged.
    ''' Char.IsLetterOrDigit accepts any Unicode letter or digit, not only ASCII.
    ''' </summary>
    Private Function cuenta_tabla(cuenta As String) As String
        For Each c As Char In cuenta
            If Not Char.IsLetterOrDigit(c) Then
                Throw New ArgumentException("Cuenta no válida: " & cuenta)
            End If
        Next
        Return cuenta
    End Function

    ''' <summary>
    ''' The exit menu item closes the form, which runs the FormClosed handler.
    ''' </summary>
    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub
End Class

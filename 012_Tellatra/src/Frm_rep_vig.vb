' Builds one of three date-range reports from the dbs_vigilancia connection, either as a Crystal
' report shown in Frm_reportes or as an .xls file written by reporte_excel. On load the form
' resets its pickers and options and fills ComboBox1 from the cliente table on the dbs connection,
' with an empty first entry meaning all clients. Button1_Click checks the range and the chosen
' radio button, picks the source table (registros, registros_repo or novedades) and a matching
' table in a new reportviewer, and opens an ADO recordset filtered by date and optionally by
' client. With CheckBox1 set the recordset goes to the chosen file; otherwise its rows are copied
' into the report table and the report form opens modally only if rows were copied.
Imports System.IO
Imports CrystalDecisions

Public Class Frm_rep_vig
    Dim lengua As New lenguaje
    ''' <summary>
    ''' Fills ComboBox1 with an empty entry followed by one "nombre - cuenta" item per client,
    ''' sorted by name. The empty entry lets the user clear the client choice, which Button1_Click
    ''' reads as no client filter. On any error the message is shown and the items already added
    ''' stay in the list.
    ''' </summary>
    Private Sub carga_cb()
        Try
            ComboBox1.Items.Clear()
            ComboBox1.Items.Add("")
            Dim rs1 As New ADODB.Recordset
            rs1.Open("select cuenta, nombre from cliente order by nombre asc", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' EOF is Boolean, and comparing it with 0 is true while EOF is False, so the loop runs
            ' until the last record has been read; an empty cliente table adds nothing after the
            ' blank entry.
            While rs1.EOF = 0
                ' The account is placed last in the text, which the registros and registros_repo
                ' queries rely on when they take the last four characters as the account, e.g.
                ' "Acme - 0123" gives "0123".
                ComboBox1.Items.Add(rs1.Fields("nombre").Value.ToString & " - " & rs1.Fields("cuenta").Value.ToString)
                rs1.MoveNext()
            End While
            rs1.Close()
            rs1 = Nothing
        Catch ex As Exception
            ' Err.Clear resets the legacy Err object so no stale error state is left behind once
            ' the message has been shown.
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Resets every input each time the form loads, so no report type is preselected and the user
    ''' must pick one before Button1 will run a query; the client list is then reloaded from the
    ''' database.
    ''' </summary>
    Private Sub Frm_rep_vig_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' FormatDateTime yields a short-date string with no time part, which is converted back to
        ' a Date, so both pickers start at today's date at midnight;
        ' Now.ToUniversalTime.ToLocalTime gives back the local current time.
        DateTimePicker1.Value = FormatDateTime((Now.ToUniversalTime.ToLocalTime), DateFormat.ShortDate)
        DateTimePicker2.Value = FormatDateTime((Now.ToUniversalTime.ToLocalTime), DateFormat.ShortDate)
        ComboBox1.Text = ""
        CheckBox1.Checked = False
        RadioButton1.Checked = False
        RadioButton2.Checked = False
        RadioButton3.Checked = False
        carga_cb()
    End Sub

    ''' <summary>
    ''' Escape closes the form; the form itself sees key events only when its KeyPreview property is
    ''' on.
    ''' </summary>
    Private Sub Frm_rep_vig_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Menu exit closes the form the same way Escape does.
    ''' </summary>
    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs the selected report in this order: check the range, require a report type, build the
    ''' text date bounds, then for the chosen type query with or without the client filter, either
    ''' export or copy rows, and finally show the report if the table received rows. Any exception
    ''' is shown and the cursor restored.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            ' Equal dates pass, so a single day can be reported; only a start after the end stops
            ' here, before any query runs or the cursor changes.
            If DateTimePicker1.Value > DateTimePicker2.Value Then
                If idioma = "English" Then
                    MsgBox("Correct the Date Range")
                Else
                    MsgBox("Corrija el Intervalo de Fechas")
                End If
                Exit Sub
            End If
            ' With no radio button checked nothing is queried and only the Choose Report Type
            ' message is shown.
            If RadioButton1.Checked = True Or RadioButton2.Checked = True Or RadioButton3.Checked = True Then
                ' The wait cursor is set back to the default at the end of this branch and again
                ' in the Catch.
                Me.Cursor = Cursors.WaitCursor
                Dim fech_i As String = Format(DateTimePicker1.Value, "yyyy-MM-dd")
                ' The start bound is 00:00:00 and the end bound is 23:59:59, so BETWEEN covers the
                ' chosen days up to the last whole second of the end date. The yyyy-MM-dd form
                ' makes text order match date order, e.g. 2024-03-01 00:00:00 to 2024-03-05
                ' 23:59:59.
                fech_i = fech_i & " 00:00:00"
                Dim fech_f As String = Format(DateTimePicker2.Value, "yyyy-MM-dd")
                fech_f = fech_f & " 23:59:59"
                ' A fresh report object on each click keeps rows from an earlier run out of this
                ' report; one of its named tables is filled below and the whole object is handed
                ' to Frm_reportes.
                Dim rep As New reportviewer
                carga_logo(rep)
                Dim rs As ADODB.Recordset
                Dim dt As DataTable
                Dim dw As DataRow
                ' Each report type uses its own source table, report table and column set; apart
                ' from that the three branches follow the same steps.
                If RadioButton1.Checked = True Then
                    dt = rep.Tables("rpt_ctr_vig")
                    ' A non-empty combo text means a client was chosen or typed, and the query
                    ' adds the account filter; the blank entry queries every client.
                    If ComboBox1.Text <> "" Then
                        rs = New ADODB.Recordset
                        ' The account is the last four characters of the combo text, with single
                        ' quotes doubled so they stay inside the SQL string literal; the date
                        ' bounds are compared as text with BETWEEN.
                        rs.Open("select * from registros where fecha between '" & fech_i & "' and '" & fech_f & "' and cuenta_mst = '" & Replace(Strings.Right(ComboBox1.Text, 4), "'", "''") & "'", dbs_vigilancia, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        ' Finally closes the recordset even if the export or the row copy throws,
                        ' before the outer Catch shows the error.
                        Try
                        ' No matching records skips both export and copy, so dt stays empty and no
                        ' report is shown, without any message to the user.
                        If rs.EOF = 0 Then
                            ' Export mode hands the open recordset to reporte_excel and copies
                            ' nothing into dt, so the report form is not opened afterwards.
                            If CheckBox1.Checked = True Then
                                If idioma = "English" Then
                                    SaveFileDialog1.Filter = "Exel File xls|*.xls"
                                    SaveFileDialog1.Title = "Save as"
                                Else
                                    SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                                    SaveFileDialog1.Title = "Guardar Como"
                                End If
                                ' An empty FileName, as a cancelled dialog leaves it, is taken as
                                ' no file chosen.
                                If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""
                                ' reporte_excel receives the recordset still positioned at its
                                ' first record, since nothing has been read from it yet.
                                If SaveFileDialog1.FileName <> "" Then
                                    reporte_excel(rs, SaveFileDialog1.FileName)
                                Else
                                    If idioma = "English" Then
                                        MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                                    Else
                                        MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                                    End If
                                End If
                            Else
                                ' Each field is copied as text with ToString, so the report
                                ' columns receive strings whatever the database type, and a NULL
                                ' arriving as DBNull becomes an empty string.
                                While rs.EOF = 0
                                    dw = dt.NewRow()
                                    dw("cliente") = rs.Fields("cliente").Value.ToString
                                    dw("cuenta_mst") = rs.Fields("cuenta_mst").Value.ToString
                                    dw("vigilante") = rs.Fields("vigilante").Value.ToString
                                    dw("fecha") = rs.Fields("fecha").Value.ToString
                                    dw("empresa") = rs.Fields("empresa").Value.ToString
                                    dw("turno") = rs.Fields("turno").Value.ToString
                                    dw("puestos") = rs.Fields("puestos").Value.ToString
                                    dw("evento") = rs.Fields("evento").Value.ToString
                                    dw("latitud") = rs.Fields("latitud").Value.ToString
                                    dw("longitud") = rs.Fields("longitud").Value.ToString
                                    dw("id_disp") = rs.Fields("id_disp").Value.ToString
                                    dt.Rows.Add(dw)
                                    rs.MoveNext()
                                End While
                            End If
                        End If
                        Finally
                            rs.Close()
                            rs = Nothing
                        End Try
                    Else
                        rs = New ADODB.Recordset
                        ' Without a client choice the query returns every record in the date range
                        ' for all accounts.
                        rs.Open("select * from registros where fecha between '" & fech_i & "' and '" & fech_f & "'", dbs_vigilancia, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs.EOF = 0 Then
                            Dim cli As String = ComboBox1.Text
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
                                    reporte_excel(rs, SaveFileDialog1.FileName)
                                Else
                                    If idioma = "English" Then
                                        MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                                    Else
                                        MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                                    End If
                                End If
                            Else
                                While rs.EOF = 0
                                    dw = dt.NewRow()
                                    dw("cliente") = rs.Fields("cliente").Value.ToString
                                    dw("cuenta_mst") = rs.Fields("cuenta_mst").Value.ToString
                                    dw("vigilante") = rs.Fields("vigilante").Value.ToString
                                    dw("fecha") = rs.Fields("fecha").Value.ToString
                                    dw("empresa") = rs.Fields("empresa").Value.ToString
                                    dw("turno") = rs.Fields("turno").Value.ToString
                                    dw("puestos") = rs.Fields("puestos").Value.ToString
                                    dw("evento") = rs.Fields("evento").Value.ToString
                                    dw("latitud") = rs.Fields("latitud").Value.ToString
                                    dw("longitud") = rs.Fields("longitud").Value.ToString
                                    dw("id_disp") = rs.Fields("id_disp").Value.ToString
                                    dt.Rows.Add(dw)
                                    rs.MoveNext()
                                End While
                            End If
                        End If
                        rs.Close()
                        rs = Nothing
                    End If
                    ' The report is opened only when rows were copied; an export run or an empty
                    ' result leaves dt empty and ends without showing anything.
                    If Not dt Is Nothing Then
                        If dt.Rows.Count > 0 Then
                            ' cargar_reporte_vig_crt receives the filled rep; ShowDialog blocks
                            ' until the report window closes, so this form keeps the wait cursor
                            ' until then.
                            Frm_reportes.cargar_reporte_vig_crt(rep)
                            Frm_reportes.TopLevel = True
                            Frm_reportes.ShowDialog()
                        End If
                    End If
                    dt = Nothing
                ElseIf RadioButton2.Checked = True Then
                    dt = rep.Tables("rpt_vig_repo")
                    If ComboBox1.Text <> "" Then
                        rs = New ADODB.Recordset
                        ' Same account filter as the first report: the last four characters of the
                        ' combo text, with quotes doubled.
                        rs.Open("select * from registros_repo where fecha between '" & fech_i & "' and '" & fech_f & "' and cuenta_mst = '" & Replace(Strings.Right(ComboBox1.Text, 4), "'", "''") & "'", dbs_vigilancia, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs.EOF = 0 Then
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
                                    reporte_excel(rs, SaveFileDialog1.FileName)
                                Else
                                    If idioma = "English" Then
                                        MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                                    Else
                                        MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                                    End If
                                End If
                            Else
                                While rs.EOF = 0
                                    dw = dt.NewRow()
                                    dw("cliente") = rs.Fields("cliente").Value.ToString
                                    dw("cuenta_mst") = rs.Fields("cuenta_mst").Value.ToString
                                    dw("fecha") = rs.Fields("fecha").Value.ToString
                                    dw("empresa") = rs.Fields("empresa").Value.ToString
                                    dw("latitud") = rs.Fields("latitud").Value.ToString
                                    dw("longitud") = rs.Fields("longitud").Value.ToString
                                    ' This table uses the singular puesto column, unlike puestos
                                    ' in the registros report.
                                    dw("puesto") = rs.Fields("puesto").Value.ToString
                                    dw("id_disp") = rs.Fields("id_disp").Value.ToString
                                    dt.Rows.Add(dw)
                                    rs.MoveNext()
                                End While
                            End If
                        End If
                        rs.Close()
                        rs = Nothing
                    Else
                        rs = New ADODB.Recordset
                        ' Without a client choice every registros_repo record in the date range is
                        ' returned.
                        rs.Open("select * from registros_repo where fecha between '" & fech_i & "' and '" & fech_f & "'", dbs_vigilancia, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs.EOF = 0 Then
                            Dim cli As String = ComboBox1.Text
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
                                    reporte_excel(rs, SaveFileDialog1.FileName)
                                Else
                                    If idioma = "English" Then
                                        MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                                    Else
                                        MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                                    End If
                                End If
                            Else
                                While rs.EOF = 0
                                    dw = dt.NewRow()
                                    dw("cliente") = rs.Fields("cliente").Value.ToString
                                    dw("cuenta_mst") = rs.Fields("cuenta_mst").Value.ToString
                                    dw("fecha") = rs.Fields("fecha").Value.ToString
                                    dw("empresa") = rs.Fields("empresa").Value.ToString
                                    dw("latitud") = rs.Fields("latitud").Value.ToString
                                    dw("longitud") = rs.Fields("longitud").Value.ToString
                                    dw("puesto") = rs.Fields("puesto").Value.ToString
                                    dw("id_disp") = rs.Fields("id_disp").Value.ToString
                                    dt.Rows.Add(dw)
                                    rs.MoveNext()
                                End While
                            End If
                        End If
                        rs.Close()
                        rs = Nothing
                    End If
                    If Not dt Is Nothing Then
                        If dt.Rows.Count > 0 Then
                            ' cargar_reporte_vig_repo is the loader used with the rpt_vig_repo
                            ' table filled above.
                            Frm_reportes.cargar_reporte_vig_repo(rep)
                            Frm_reportes.TopLevel = True
                            Frm_reportes.ShowDialog()
                        End If
                    End If
                    dt = Nothing
                ElseIf RadioButton3.Checked = True Then
                    ' novedades keeps date and time in separate columns, so its filter and copied
                    ' columns differ from the other two reports.
                    dt = rep.Tables("novedades")
                    If ComboBox1.Text <> "" Then
                        rs = New ADODB.Recordset
                        ' fecha and hora are joined with a space and compared as text with the
                        ' same bounds, so a fecha in yyyy-MM-dd form with hora 18:30:00 becomes
                        ' "yyyy-MM-dd 18:30:00", which sorts inside that day's 00:00:00 to
                        ' 23:59:59 bounds only when fecha is stored in that form. The client
                        ' filter matches cliente against the full combo text, not just its last
                        ' four characters.
                        rs.Open("select * from novedades where concat(fecha,' ',hora) between '" & fech_i & "' and '" & fech_f & "' and cliente = '" & Replace(ComboBox1.Text, "'", "''") & "'", dbs_vigilancia, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs.EOF = 0 Then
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
                                    reporte_excel(rs, SaveFileDialog1.FileName)
                                Else
                                    If idioma = "English" Then
                                        MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                                    Else
                                        MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                                    End If
                                End If
                            Else
                                While rs.EOF = 0
                                    dw = dt.NewRow()
                                    ' The report table takes hora as its own column, separate from
                                    ' fecha, just as novedades stores it.
                                    dw("cliente") = rs.Fields("cliente").Value.ToString
                                    dw("fecha") = rs.Fields("fecha").Value.ToString
                                    dw("hora") = rs.Fields("hora").Value.ToString
                                    dw("empresa") = rs.Fields("empresa").Value.ToString
                                    dw("vigilante") = rs.Fields("vigilante").Value.ToString
                                    dw("comentario") = rs.Fields("comentario").Value.ToString
                                    dw("id_disp") = rs.Fields("id_disp").Value.ToString
                                    dt.Rows.Add(dw)
                                    rs.MoveNext()
                                End While
                            End If
                        End If
                        rs.Close()
                        rs = Nothing
                    Else
                        rs = New ADODB.Recordset
                        ' Without a client choice every novedad whose joined date and time fall in
                        ' the range is returned.
                        rs.Open("select * from novedades where concat(fecha,' ',hora) between '" & fech_i & "' and '" & fech_f & "'", dbs_vigilancia, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs.EOF = 0 Then
                            Dim cli As String = ComboBox1.Text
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
                                    reporte_excel(rs, SaveFileDialog1.FileName)
                                Else
                                    If idioma = "English" Then
                                        MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                                    Else
                                        MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                                    End If
                                End If
                            Else
                                While rs.EOF = 0
                                    dw = dt.NewRow()
                                    dw("cliente") = rs.Fields("cliente").Value.ToString
                                    dw("fecha") = rs.Fields("fecha").Value.ToString
                                    dw("hora") = rs.Fields("hora").Value.ToString
                                    dw("empresa") = rs.Fields("empresa").Value.ToString
                                    dw("vigilante") = rs.Fields("vigilante").Value.ToString
                                    dw("comentario") = rs.Fields("comentario").Value.ToString
                                    dw("id_disp") = rs.Fields("id_disp").Value.ToString
                                    dt.Rows.Add(dw)
                                    rs.MoveNext()
                                End While
                            End If
                        End If
                        rs.Close()
                        rs = Nothing
                    End If
                    If Not dt Is Nothing Then
                        If dt.Rows.Count > 0 Then
                            ' cargar_reporte_novedades is the loader used with the novedades table
                            ' filled above.
                            Frm_reportes.cargar_reporte_novedades(rep)
                            Frm_reportes.TopLevel = True
                            Frm_reportes.ShowDialog()
                        End If
                    End If
                    dt = Nothing
                End If
                ' Releasing rep and resetting the cursor run only after any report window has
                ' closed, because ShowDialog above is modal.
                rep = Nothing
                Me.Cursor = Cursors.Default
            Else
                If idioma = "English" Then
                    MsgBox("Choose Report Type")
                Else
                    MsgBox("Elija un Tipo de Reporte")
                End If
            End If
        Catch ex As Exception
            ' Any failure from the queries, the export or the report loaders lands here; the
            ' message is shown and the wait cursor is reset so the form stays usable.
            MsgBox(ex.Message)
            Err.Clear()
            Me.Cursor = Cursors.Default
        End Try
    End Sub
End Class

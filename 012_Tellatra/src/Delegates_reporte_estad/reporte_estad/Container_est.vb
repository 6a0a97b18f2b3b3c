' Builds a statistics report that counts history records for each "tipo" value inside a chosen
' date and time window, then shows it in Frm_reportes when at least one count was produced.
' appendText is the entry point: it moves itself onto the form's UI thread, reads the controls to
' decide which account and partition pairs to scan, and for each pair calls one of four db_reports
' variants. Each variant queries the per-account table t_<cuenta_mst>historia through
' abrir_consulta and adds to the counts in the rpt_estadistica DataTable of a single reportviewer
' object, so totals build up across every pair in one run. The variants differ only in whether
' they restrict the query to a tipo chosen in ListBox2 and whether they check the result of
' carga_db. The recordsets rst69 and rst68 belong to the caller; this code requeries, filters and
' moves them, and clears each Filter it sets once its pass is done.
Imports ADODB

Namespace Delegates_reporte_estad.reporte_estad
Module Container_est
    ''' <summary>
    ''' Has the same parameter list as appendText, so Frm.Invoke can call appendText again on the UI
    ''' thread with the same arguments in the same order.
    ''' </summary>
    Private Delegate Sub DELappendText(ByRef Frm As Windows.Forms.Form, ComboBox1 As ComboBox, ComboBox2 As ComboBox, ListBox1 As ListBox, ListBox2 As ListBox, _
                                       DateTimePicker1 As DateTimePicker, DateTimePicker2 As DateTimePicker, DateTimePicker3 As DateTimePicker, DateTimePicker4 As DateTimePicker, checkbox1 As CheckBox, _
                                      checkbox2 As CheckBox, SaveFileDialog1 As SaveFileDialog, rst69 As Recordset, rst68 As Recordset, radiobutton1 As RadioButton, radiobutton2 As RadioButton, listview1 As ListView)
    ''' <summary>
    ''' Chooses the scan from radiobutton1 (combo boxes) or radiobutton2 (checked list view items),
    ''' fills the shared tally table through the db_reports helpers, and opens the report dialog
    ''' only when the tally is not empty.
    ''' </summary>
    Public Sub appendText(ByRef Frm As Windows.Forms.Form, ByVal ComboBox1 As ComboBox, ByVal ComboBox2 As ComboBox, ByVal ListBox1 As ListBox, ByVal ListBox2 As ListBox, _
                          ByVal DateTimePicker1 As DateTimePicker, ByVal DateTimePicker2 As DateTimePicker, ByVal DateTimePicker3 As DateTimePicker, ByVal DateTimePicker4 As DateTimePicker, ByVal checkbox1 As CheckBox, _
                          ByVal checkbox2 As CheckBox, ByVal SaveFileDialog1 As SaveFileDialog, ByVal rst69 As Recordset, ByVal rst68 As Recordset, ByVal radiobutton1 As RadioButton, ByVal radiobutton2 As RadioButton, ByVal listview1 As ListView)
        Try
            ' A missing or disposed form ends the call quietly, because every later step reads or
            ' changes controls that belong to that form.
            If Frm Is Nothing Then Exit Sub
            If Frm.IsDisposed Then Exit Sub
            ' Frm.Invoke is synchronous, so the calling thread waits while the nested call runs on
            ' the UI thread. That nested call finds InvokeRequired False and does the real work in
            ' the Else branch.
            If Frm.InvokeRequired Then
                Dim d As New DELappendText(AddressOf appendText)
                Frm.Invoke(d, New Object() {Frm, ComboBox1, ComboBox2, ListBox1, ListBox2, DateTimePicker1, DateTimePicker2, DateTimePicker3, DateTimePicker4, checkbox1, checkbox2, SaveFileDialog1, rst69, rst68, radiobutton1, radiobutton2, listview1})
            Else
                ' The wait cursor stays on through the whole scan and the report dialog. It is
                ' reset after the work finishes or in the Catch block.
                Frm.Cursor = Cursors.WaitCursor
                Dim i As Integer = 0
                Dim centro_costos As String = ""
                ' All counts for this run go into one report object. carga_logo gets it first, and
                ' the counting starts after that.
                Dim reporte As New reportviewer
                carga_logo(reporte)

                ' Each row of this table is one tipo value. Its numero column holds that tipo's
                ' running count as a string, and all four db_reports variants update the same
                ' rows.
                Dim dbs_report As DataTable = reporte.Tables.Item("rpt_estadistica")

                ' Select Case True runs only the first case that is true. If both combo boxes hold
                ' text, no case matches and nothing is counted.
                If radiobutton1.Checked = True Then
                    Select Case True
                        ' With both combo boxes empty, every account in rst69 is scanned, and each
                        ' account's partitions are taken from rst68.
                        Case ComboBox1.Text = "" And ComboBox2.Text = ""
                            ' Requery refreshes rst69 and moves it to its first record, so the
                            ' While loop always starts from the top.
                            rst69.Requery()
                            While Not rst69.EOF
                                Select Case True
                                    ' When tipo values are selected in ListBox2, each is queried
                                    ' on its own. For example, 4 partitions and 3 selected tipos
                                    ' make 12 db_reports calls.
                                    Case ListBox2.SelectedItems.Count > 0
                                        rst68.Requery()
                                        ' The string filter narrows rst68 to the partitions of the
                                        ' current account. It is cleared after the loop, so the
                                        ' next account starts from the full set.
                                        rst68.Filter = "cuenta_mst = '" & rst69.Fields("cuenta").Value.ToString & "'"
                                        While Not rst68.EOF
                                            For i = 0 To ListBox2.SelectedItems.Count - 1
                                                db_reports(rst68.Fields("cuenta_mst").Value.ToString, rst68.Fields("num_part").Value.ToString, "", ListBox2.SelectedItems(i), dbs_report, DateTimePicker1, DateTimePicker2, DateTimePicker3, DateTimePicker4, checkbox2, centro_costos)
                                            Next
                                            rst68.MoveNext()
                                        End While
                                        rst68.Filter = ""
                                    ' With nothing selected in ListBox2, db_reports1 counts every
                                    ' tipo found for each partition.
                                    Case ListBox2.SelectedItems.Count = 0
                                        rst68.Requery()
                                        rst68.Filter = "cuenta_mst = '" & rst69.Fields("cuenta").Value.ToString & "'"
                                        While Not rst68.EOF
                                            db_reports1(rst68.Fields("cuenta_mst").Value.ToString, rst68.Fields("num_part").Value.ToString, "", dbs_report, DateTimePicker1, DateTimePicker2, DateTimePicker3, DateTimePicker4, checkbox2, centro_costos)
                                            rst68.MoveNext()
                                        End While
                                        rst68.Filter = ""
                                End Select
                                rst69.MoveNext()
                            End While
                            rst69.Filter = ""
                        ' ComboBox1 holds a group name. The query returns the accounts in that
                        ' group, and each one is then scanned in rst69 and rst68.
                        Case ComboBox1.Text <> "" And ComboBox2.Text = ""
                            ' The group name is sent as a bound parameter for the single ?
                            ' placeholder, so abrir_consulta gets exactly one value.
                            Dim rst6 As Recordset = abrir_consulta(dbs, "select grupos1.cuenta_mst,grupos1.id_grupo,grupos.id, grupos.nombre " & _
                                      " from grupos1, grupos " & _
                                      " where grupos.nombre = ?" & _
                                      " and grupos.id = grupos1.id_grupo", ComboBox1.Text)
                            While Not rst6.EOF
                                rst69.Requery()
                                ' The filter keeps only the rst69 rows for the current group
                                ' member. It is reset before the next member is handled.
                                rst69.Filter = "cuenta = '" & rst6.Fields("cuenta_mst").Value.ToString & "'"
                                While Not rst69.EOF
                                    ' Reset for each account so one account's cost center never
                                    ' carries over to the next. Only a value that is not null and
                                    ' not empty replaces it.
                                    centro_costos = ""
                                    If Not IsDBNull(rst69.Fields("cent_cost").Value) Then
                                        If rst69.Fields("cent_cost").Value.ToString <> "" Then
                                            centro_costos = rst69.Fields("cent_cost").Value.ToString
                                        End If
                                    End If
                                    Select Case True
                                        Case ListBox2.SelectedItems.Count > 0
                                            rst68.Requery()
                                            rst68.Filter = "cuenta_mst = '" & rst69.Fields("cuenta").Value.ToString & "'"
                                            While Not rst68.EOF
                                                For i = 0 To ListBox2.SelectedItems.Count - 1
                                                    ' Here the group name from rst6 is passed as the
                                                    ' grupo argument, where the branch with both combos
                                                    ' empty passes an empty string.
                                                    db_reports(rst68.Fields("cuenta_mst").Value.ToString, rst68.Fields("num_part").Value.ToString, rst6.Fields("nombre").Value.ToString, ListBox2.SelectedItems(i), dbs_report, DateTimePicker1, DateTimePicker2, DateTimePicker3, DateTimePicker4, checkbox2, centro_costos)
                                                Next
                                                rst68.MoveNext()
                                            End While
                                            rst68.Filter = ""
                                        Case ListBox2.SelectedItems.Count = 0
                                            rst68.Requery()
                                            rst68.Filter = "cuenta_mst = '" & rst69.Fields("cuenta").Value.ToString & "'"
                                            While Not rst68.EOF
                                                db_reports1(rst68.Fields("cuenta_mst").Value.ToString, rst68.Fields("num_part").Value.ToString, rst6.Fields("nombre").Value.ToString, dbs_report, DateTimePicker1, DateTimePicker2, DateTimePicker3, DateTimePicker4, checkbox2, centro_costos)
                                                rst68.MoveNext()
                                            End While
                                            rst68.Filter = ""
                                    End Select
                                    rst69.MoveNext()
                                End While
                                rst69.Filter = ""
                                rst6.MoveNext()
                            End While
                            ' rst6 was opened by abrir_consulta and is closed here, once every
                            ' group member has been scanned.
                            rst6.Close()
                        ' ComboBox2 holds one account. Its code is the last four characters, so
                        ' "Client 0123" gives "0123". Partitions come from ListBox1, and each
                        ' entry's first three characters are its number, so "001 North" gives
                        ' "001".
                        Case ComboBox2.Text <> "" And ComboBox1.Text = ""
                            Dim rst60 As New Recordset
                            ComboBox1.Text = ""
                            ' At least one partition must be selected in this mode. The warning
                            ' text is in English or Spanish depending on idioma.
                            If ListBox1.SelectedItems.Count = 0 Then
                                If idioma = "English" Then
                                    MsgBox("Choose One or More Partitions", MsgBoxStyle.Exclamation)
                                Else
                                    MsgBox("Elija una o varias Particiones", MsgBoxStyle.Exclamation)
                                End If
                            Else
                                Select Case True
                                    Case ListBox2.SelectedItems.Count > 0
                                        ' Each selected partition is checked against rst68. If the
                                        ' account and partition pair is not there, the filter
                                        ' leaves rst68 at EOF and the partition is skipped.
                                        For i = 0 To ListBox1.SelectedItems.Count - 1
                                            rst68.Requery()
                                            rst68.Filter = "cuenta_mst = '" & Right(ComboBox2.Text, 4) & "' and num_part = '" & Left(ListBox1.SelectedItems(i), 3) & "'"
                                            If Not rst68.EOF Then
                                                ' The cost center is read from cliente for the
                                                ' account in ComboBox2. If no row comes back,
                                                ' centro_costos keeps whatever value it already had.
                                                rst60 = abrir_consulta(dbs, "select cuenta,cent_cost From cliente where cuenta = ?", Right(ComboBox2.Text, 4))

                                                If Not rst60.EOF Then
                                                    centro_costos = rst60.Fields("cent_cost").Value.ToString
                                                End If
                                                rst60.Close()

                                                rst68.Fields("cuenta_mst").Value.ToString()
                                                Dim nom_cuenta As String = rst68.Fields("nom_cuenta").Value.ToString
                                                ' Each tipo selected in ListBox2 is counted for this
                                                ' partition, so db_reports2 runs once for each
                                                ' partition and tipo pair.
                                                For i2 = 0 To ListBox2.SelectedItems.Count - 1
                                                    db_reports2(rst68.Fields("cuenta_mst").Value.ToString, rst68.Fields("num_part").Value.ToString, ListBox2.SelectedItems(i2), dbs_report, DateTimePicker1, DateTimePicker2, DateTimePicker3, DateTimePicker4, checkbox2, centro_costos)
                                                Next
                                            End If
                                            rst68.Filter = ""
                                        Next

                                    ' With no tipo selected, db_reports3 counts all tipos for each
                                    ' selected partition. Here rst68 is filtered without a Requery
                                    ' first.
                                    Case ListBox2.SelectedItems.Count = 0
                                        For i = 0 To ListBox1.SelectedItems.Count - 1
                                            Dim num_part As String = ListBox1.SelectedItems(i)
                                            rst68.Filter = "cuenta_mst = '" & Right(ComboBox2.Text, 4) & "' and num_part = '" & Left(ListBox1.SelectedItems(i), 3) & "'"
                                            If Not rst68.EOF Then
                                                rst60 = abrir_consulta(dbs, "select cuenta,cent_cost From cliente where cuenta = ?", Right(ComboBox2.Text, 4))

                                                If Not rst60.EOF Then
                                                    centro_costos = rst60.Fields("cent_cost").Value.ToString
                                                End If
                                                rst60.Close()

                                                rst68.Fields("cuenta_mst").Value.ToString()
                                                Dim nom_cuenta As String = rst68.Fields("nom_cuenta").Value.ToString
                                                db_reports3(rst68.Fields("cuenta_mst").Value.ToString, rst68.Fields("num_part").Value.ToString, dbs_report, DateTimePicker1, DateTimePicker2, DateTimePicker3, DateTimePicker4, checkbox2, centro_costos)
                                            End If
                                            rst68.Filter = ""
                                        Next
                                End Select
                            End If
                    End Select
                Else
                    ' In list view mode, each checked item gives one account from its Text and one
                    ' partition number from SubItems(2). Unchecked items are ignored.
                    If radiobutton2.Checked = True Then
                        If listview1.Items.Count > 0 Then
                            For i3 = 0 To listview1.Items.Count - 1
                                If listview1.Items(i3).Checked = True Then
                                    ' The cost center is cleared for each item, then filled from
                                    ' cliente when that account has a row there.
                                    centro_costos = ""
                                    Dim rst60 As ADODB.Recordset = abrir_consulta(dbs, "select cuenta,cent_cost From cliente where cuenta = ?", listview1.Items(i3).Text)
                                    If Not rst60.EOF Then
                                        centro_costos = rst60.Fields("cent_cost").Value.ToString
                                    End If
                                    rst60.Close()
                                    rst60 = Nothing

                                    Select Case True
                                        Case ListBox2.SelectedItems.Count > 0
                                            rst68.Requery()
                                            ' The filter matches both account and partition. EOF
                                            ' means the pair is not in rst68, and then nothing is
                                            ' counted for this item.
                                            rst68.Filter = "cuenta_mst = '" & listview1.Items(i3).Text & "' and num_part = '" & listview1.Items(i3).SubItems.Item(2).Text & "'"
                                            If Not rst68.EOF Then
                                                rst68.Fields("cuenta_mst").Value.ToString()
                                                Dim nom_cuenta As String = rst68.Fields("nom_cuenta").Value.ToString
                                                For i2 = 0 To ListBox2.SelectedItems.Count - 1
                                                    db_reports2(rst68.Fields("cuenta_mst").Value.ToString, rst68.Fields("num_part").Value.ToString, ListBox2.SelectedItems(i2), dbs_report, DateTimePicker1, DateTimePicker2, DateTimePicker3, DateTimePicker4, checkbox2, centro_costos)
                                                Next
                                            End If
                                            rst68.Filter = ""
                                        ' With no tipo selected, all tipos for the account and
                                        ' partition pair are counted through db_reports3.
                                        Case ListBox2.SelectedItems.Count = 0
                                            rst68.Requery()
                                            rst68.Filter = "cuenta_mst = '" & listview1.Items(i3).Text & "' and num_part = '" & listview1.Items(i3).SubItems.Item(2).Text & "'"
                                            If Not rst68.EOF Then
                                                rst68.Fields("cuenta_mst").Value.ToString()
                                                Dim nom_cuenta As String = rst68.Fields("nom_cuenta").Value.ToString
                                                db_reports3(rst68.Fields("cuenta_mst").Value.ToString, rst68.Fields("num_part").Value.ToString, dbs_report, DateTimePicker1, DateTimePicker2, DateTimePicker3, DateTimePicker4, checkbox2, centro_costos)
                                            End If
                                            rst68.Filter = ""
                                    End Select
                                End If
                            Next
                        End If
                    End If
                End If
                ' The dialog opens only when at least one tipo row was added. An empty result ends
                ' the run with no message.
                If Not dbs_report Is Nothing Then
                    If dbs_report.Rows.Count > 0 Then
                        Frm_reportes.cargar_reporte_estad(reporte)
                        Frm_reportes.TopLevel = True
                        ' ShowDialog blocks until the report window is closed. Only then does the
                        ' code go on and reset the cursor.
                        Frm_reportes.ShowDialog()
                    End If
                End If
            End If
            Frm.Cursor = Cursors.Default
        Catch ex As Exception
            ' The cursor is only touched here when the form still exists and this code is on its
            ' UI thread, since the exception may have come from either thread.
            If Frm IsNot Nothing AndAlso Not Frm.IsDisposed AndAlso Not Frm.InvokeRequired Then Frm.Cursor = Cursors.Default
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Binds each value in valores, in order, to the next ? placeholder as an adVarChar input
    ''' parameter. A Nothing value is sent as an empty string. The size is the text length but never
    ''' below 1, so "" gets size 1 and "0123" gets size 4. The result is opened with a dynamic,
    ''' read-only cursor, and the caller is responsible for closing it.
    ''' </summary>
    Private Function abrir_consulta(ByVal conexion As Object, ByVal sql As String, ByVal ParamArray valores() As String) As Recordset
        Dim comando As New ADODB.Command
        comando.ActiveConnection = conexion
        comando.CommandText = sql
        For Each valor As String In valores
            Dim texto As String = If(valor, "")
            comando.Parameters.Append(comando.CreateParameter("", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, texto.Length), texto))
        Next
        Dim resultado As New ADODB.Recordset
        resultado.Open(comando, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
        Return resultado
    End Function
    ''' <summary>
    ''' Counts the history records of one account and partition that have the given tipo and fall
    ''' inside the date and time window. Each record found adds one to that tipo's row in
    ''' dbs_report.
    ''' </summary>
    Private Sub db_reports(ByVal cuenta_mst As String, ByVal num_part As String, ByVal grupo As String, ByVal seleccion As String, ByVal dbs_report As DataTable, ByVal DateTimePicker1 As DateTimePicker, ByVal DateTimePicker2 As DateTimePicker, ByVal DateTimePicker3 As DateTimePicker, ByVal DateTimePicker4 As DateTimePicker, ByVal checkbox2 As CheckBox, ByVal centro_costos As String)
        Dim db_receptor As New ADODB.Connection
        Dim rst_50 As New ADODB.Recordset
        Try
            Dim today As Date = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            ' The start is DateTimePicker1's date plus DateTimePicker3's time, and the end is
            ' DateTimePicker2's date plus DateTimePicker4's time. Fixed-width yyyy-MM-dd and
            ' HH:mm:ss formats make the joined "date time" strings sort in time order, which the
            ' BETWEEN comparison relies on.
            Dim fecha_in As String = Format(DateTimePicker1.Value, "yyyy-MM-dd")
            Dim fecha_ou As String = Format(DateTimePicker2.Value, "yyyy-MM-dd")
            Dim hora_in As String = Format(DateTimePicker3.Value, "HH:mm:ss")
            Dim hora_ou As String = Format(DateTimePicker4.Value, "HH:mm:ss")
            ' The query runs only when carga_db returns True. Otherwise the method adds nothing
            ' and returns.
            If carga_db(db_receptor, "hst_Tellatra") = True Then
                ' The table name is built from the account code, so account "0123" reads
                ' t_0123historia. The account, partition and tipo are bound parameters, while the
                ' window bounds are written into the SQL text.
                rst_50 = abrir_consulta(db_receptor, "select * from t_" + cuenta_mst + "historia where cuenta_mst = ? and num_part = ? and tipo = ? and concat(fecha,' ',hora) between concat('" & fecha_in & "',' ','" & hora_in & "') and concat('" & fecha_ou & "',' ','" & hora_ou & "') order by fecha, hora, cuenta_mst, num_part asc", cuenta_mst, num_part, seleccion)
                If rst_50.EOF = False Then
                    Do While rst_50.EOF = False

                        Dim dt1 As DataRow()
                        ' This looks for an existing tally row for the record's tipo, so each tipo
                        ' ends up with at most one row in the shared table.
                        dt1 = dbs_report.Select("tipo = '" & rst_50.Fields("tipo").Value.ToString & "'")
                        If dt1 IsNot Nothing Then
                            If dt1.Length > 0 Then
                                For i = 0 To dt1.Length - 1
                                    If dt1(i).Item("tipo") = rst_50.Fields("tipo").Value.ToString Then
                                        ' Val reads the stored string and Str writes it back. Str
                                        ' puts a leading space before positive numbers, so three
                                        ' records of one tipo leave numero as "1", then " 2", then
                                        ' " 3".
                                        Dim numero As Integer = Val(dt1(i).Item("numero")) + 1
                                        dt1(i).Item("numero") = Str(numero)
                                    End If
                                Next
                            Else
                                ' The first record of a tipo not yet in the table creates its row
                                ' with a count of "1".
                                Dim dataRow As DataRow = dbs_report.NewRow()
                                dataRow("tipo") = rst_50.Fields("tipo").Value.ToString
                                dataRow("numero") = "1"
                                dbs_report.Rows.Add(dataRow)
                            End If
                        End If
                        rst_50.MoveNext()
                    Loop
                End If
                ' The recordset and the connection are closed after each call, so every account
                ' and partition pair opens its own connection.
                rst_50.Close()
                rst_50 = Nothing
                db_receptor.Close()
                db_receptor = Nothing
            End If
        Catch ex As Exception
            ' Only objects that are still open are closed. Err.Clear and the empty handling mean a
            ' failing pair simply adds no counts, and the caller's loop goes on to the next pair.
            If rst_50 IsNot Nothing AndAlso (rst_50.State And ObjectStateEnum.adStateOpen) <> 0 Then rst_50.Close()
            If db_receptor IsNot Nothing AndAlso (db_receptor.State And ObjectStateEnum.adStateOpen) <> 0 Then db_receptor.Close()
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Does the same as db_reports but has no tipo condition, so every tipo in the window is
    ''' counted for the account and partition. The grupo, checkbox2 and centro_costos arguments are
    ''' not read in this body.
    ''' </summary>
    Private Sub db_reports1(ByVal cuenta_mst As String, ByVal num_part As String, ByVal grupo As String, ByVal dbs_report As DataTable, ByVal DateTimePicker1 As DateTimePicker, ByVal DateTimePicker2 As DateTimePicker, ByVal DateTimePicker3 As DateTimePicker, ByVal DateTimePicker4 As DateTimePicker, ByVal checkbox2 As CheckBox, ByVal centro_costos As String)
        Dim db_receptor As New ADODB.Connection
        Dim rst_50 As New ADODB.Recordset
        Try
            Dim today As Date = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Dim fecha_in As String = Format(DateTimePicker1.Value, "yyyy-MM-dd")
            Dim fecha_ou As String = Format(DateTimePicker2.Value, "yyyy-MM-dd")
            Dim hora_in As String = Format(DateTimePicker3.Value, "HH:mm:ss")
            Dim hora_ou As String = Format(DateTimePicker4.Value, "HH:mm:ss")
            ' As in db_reports, nothing is queried unless carga_db reports True.
            If carga_db(db_receptor, "hst_Tellatra") = True Then
                ' Only two values are bound here, matching the two ? placeholders for account and
                ' partition.
                rst_50 = abrir_consulta(db_receptor, "select * from t_" + cuenta_mst + "historia where cuenta_mst = ? and num_part = ? and concat(fecha,' ',hora) between concat('" & fecha_in & "',' ','" & hora_in & "') and concat('" & fecha_ou & "',' ','" & hora_ou & "') order by fecha, hora, cuenta_mst, num_part asc", cuenta_mst, num_part)
                If rst_50.EOF = False Then
                    Do While rst_50.EOF = False
                        Dim dt1 As DataRow()
                        dt1 = dbs_report.Select("tipo = '" & rst_50.Fields("tipo").Value.ToString & "'")

                        If dt1 IsNot Nothing Then
                            If dt1.Length > 0 Then
                                For i = 0 To dt1.Length - 1
                                    If dt1(i).Item("tipo") = rst_50.Fields("tipo").Value.ToString Then
                                        Dim numero As Integer = Val(dt1(i).Item("numero")) + 1
                                        dt1(i).Item("numero") = Str(numero)
                                    End If
                                Next
                            Else
                                Dim dataRow As DataRow = dbs_report.NewRow()
                                dataRow("tipo") = rst_50.Fields("tipo").Value.ToString
                                dataRow("numero") = "1"
                                dbs_report.Rows.Add(dataRow)
                            End If
                        End If
                        rst_50.MoveNext()
                    Loop
                End If
                rst_50.Close()
                rst_50 = Nothing
                db_receptor.Close()
                db_receptor = Nothing
            End If
        Catch ex As Exception
            If rst_50 IsNot Nothing AndAlso (rst_50.State And ObjectStateEnum.adStateOpen) <> 0 Then rst_50.Close()
            If db_receptor IsNot Nothing AndAlso (db_receptor.State And ObjectStateEnum.adStateOpen) <> 0 Then db_receptor.Close()
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Counts one selected tipo for an account and partition, like db_reports, but calls carga_db
    ''' without checking its result. If the connection is not usable, the error raised later is
    ''' absorbed by the Catch below.
    ''' </summary>
    Private Sub db_reports2(ByVal cuenta_mst As String, ByVal num_part As String, ByVal seleccion As String, ByVal dbs_report As DataTable, ByVal DateTimePicker1 As DateTimePicker, ByVal DateTimePicker2 As DateTimePicker, ByVal DateTimePicker3 As DateTimePicker, ByVal DateTimePicker4 As DateTimePicker, ByVal checkbox2 As CheckBox, ByVal centro_costos As String)
        Dim db_receptor As New ADODB.Connection
        Dim rst_50 As New ADODB.Recordset
        Try
            Dim today As Date = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Dim fecha_in As String = Format(DateTimePicker1.Value, "yyyy-MM-dd")
            Dim fecha_ou As String = Format(DateTimePicker2.Value, "yyyy-MM-dd")
            Dim hora_in As String = Format(DateTimePicker3.Value, "HH:mm:ss")
            Dim hora_ou As String = Format(DateTimePicker4.Value, "HH:mm:ss")
            carga_db(db_receptor, "hst_Tellatra")
            ' Three values are bound, in the order of the placeholders: account, partition, then
            ' tipo.
            rst_50 = abrir_consulta(db_receptor, "select * from t_" + cuenta_mst + "historia where cuenta_mst = ? and num_part = ? and tipo = ?  and concat(fecha,' ',hora) between concat('" & fecha_in & "',' ','" & hora_in & "') and concat('" & fecha_ou & "',' ','" & hora_ou & "') order by fecha, hora, cuenta_mst, num_part asc", cuenta_mst, num_part, seleccion)
            If rst_50.EOF = False Then
                Do While rst_50.EOF = False

                    Dim dt1 As DataRow()
                    dt1 = dbs_report.Select("tipo = '" & rst_50.Fields("tipo").Value.ToString & "'")
                    If dt1 IsNot Nothing Then
                        If dt1.Length > 0 Then
                            For i = 0 To dt1.Length - 1
                                If dt1(i).Item("tipo") = rst_50.Fields("tipo").Value.ToString Then
                                    Dim numero As Integer = Val(dt1(i).Item("numero")) + 1
                                    dt1(i).Item("numero") = Str(numero)
                                End If
                            Next
                        Else
                            Dim dataRow As DataRow = dbs_report.NewRow()
                            dataRow("tipo") = rst_50.Fields("tipo").Value.ToString
                            dataRow("numero") = "1"
                            dbs_report.Rows.Add(dataRow)
                        End If
                    End If
                    rst_50.MoveNext()
                Loop
            End If
            ' The tally rows updated above stay in dbs_report after this method returns, because
            ' the DataTable belongs to the caller's report object.
            rst_50.Close()
            rst_50 = Nothing
            db_receptor.Close()
            db_receptor = Nothing
        Catch ex As Exception
            If rst_50 IsNot Nothing AndAlso (rst_50.State And ObjectStateEnum.adStateOpen) <> 0 Then rst_50.Close()
            If db_receptor IsNot Nothing AndAlso (db_receptor.State And ObjectStateEnum.adStateOpen) <> 0 Then db_receptor.Close()
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Counts every tipo for an account and partition within the window, like db_reports1, but
    ''' without checking whether carga_db succeeded.
    ''' </summary>
    Private Sub db_reports3(ByVal cuenta_mst As String, ByVal num_part As String, ByVal dbs_report As DataTable, ByVal DateTimePicker1 As DateTimePicker, ByVal DateTimePicker2 As DateTimePicker, ByVal DateTimePicker3 As DateTimePicker, ByVal DateTimePicker4 As DateTimePicker, ByVal checkbox2 As CheckBox, ByVal centro_costos As String)
        Dim db_receptor As New ADODB.Connection
        Dim rst_50 As New ADODB.Recordset
        Try
            Dim today As Date = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Dim fecha_in As String = Format(DateTimePicker1.Value, "yyyy-MM-dd")
            Dim fecha_ou As String = Format(DateTimePicker2.Value, "yyyy-MM-dd")
            Dim hora_in As String = Format(DateTimePicker3.Value, "HH:mm:ss")
            Dim hora_ou As String = Format(DateTimePicker4.Value, "HH:mm:ss")
            carga_db(db_receptor, "hst_Tellatra")
            ' Two bound values match the account and partition placeholders. The window bounds are
            ' built the same way as in the other variants.
            rst_50 = abrir_consulta(db_receptor, "select * from t_" + cuenta_mst + "historia where  cuenta_mst = ? and num_part = ?  and concat(fecha,' ',hora) between concat('" & fecha_in & "',' ','" & hora_in & "') and concat('" & fecha_ou & "',' ','" & hora_ou & "') order by fecha, hora, cuenta_mst, num_part asc", cuenta_mst, num_part)
            If rst_50.EOF = False Then
                Do While rst_50.EOF = False

                    Dim dt1 As DataRow()
                    dt1 = dbs_report.Select("tipo = '" & rst_50.Fields("tipo").Value.ToString & "'")

                    If dt1 IsNot Nothing Then
                        If dt1.Length > 0 Then
                            ' The Select filter already matches on tipo, and this loop compares
                            ' the tipo again before incrementing, so only rows whose tipo text
                            ' equals the record's value are counted.
                            For i = 0 To dt1.Length - 1
                                If dt1(i).Item("tipo") = rst_50.Fields("tipo").Value.ToString Then
                                    Dim numero As Integer = Val(dt1(i).Item("numero")) + 1
                                    dt1(i).Item("numero") = Str(numero)
                                End If
                            Next
                        Else
                            Dim dataRow As DataRow = dbs_report.NewRow()
                            dataRow("tipo") = rst_50.Fields("tipo").Value.ToString
                            dataRow("numero") = "1"
                            dbs_report.Rows.Add(dataRow)
                        End If
                    End If
                    rst_50.MoveNext()
                Loop
            End If
            rst_50.Close()
            rst_50 = Nothing
            db_receptor.Close()
            db_receptor = Nothing
        Catch ex As Exception
            ' As in the other variants, whatever is still open is closed and the error is dropped,
            ' so the report is built from whichever pairs succeeded.
            If rst_50 IsNot Nothing AndAlso (rst_50.State And ObjectStateEnum.adStateOpen) <> 0 Then rst_50.Close()
            If db_receptor IsNot Nothing AndAlso (db_receptor.State And ObjectStateEnum.adStateOpen) <> 0 Then db_receptor.Close()
            Err.Clear()
        End Try
    End Sub
End Module
End Namespace

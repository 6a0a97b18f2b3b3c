' Builds a history report by copying rows from per-account history tables into a staging table,
' then either exports it to an .xls file or shows it in a report form. appendText is the only
' entry point: it moves itself onto the form's UI thread, opens a second ADODB connection through
' carga_db, empties or creates reporte_hst, and reads the form controls to pick accounts and
' partitions. For each chosen partition it calls db_reports, db_reports1, db_reports2 or
' db_reports3, which copy the rows in the chosen date-time window from t_<account>historia into
' reporte_hst. Account, group and partition lookups go through dbs, while the history and staging
' tables are reached through dbs_ado. When the loops finish, reporte_hst is read back sorted and
' passed to reporte_excel or, through DataReport, to Frm_reportes.
Imports ADODB
Namespace Delegates_reporte_hist.reporte_hist
Public Module Container_hst
    ''' <summary>
    ''' Has exactly the parameter list of appendText, so appendText can pass itself to Invoke when
    ''' called from another thread. The argument array built for that call must keep this same
    ''' order.
    ''' </summary>
    Private Delegate Sub DELappendText(ByRef Frm As Form, ByVal ComboBox1 As ComboBox, ByVal ComboBox2 As ComboBox, ByVal ListBox1 As ListBox, ByVal ListBox2 As ListBox, ByVal DateTimePicker1 As DateTimePicker, ByVal DateTimePicker2 As DateTimePicker, ByVal DateTimePicker3 As DateTimePicker, ByVal DateTimePicker4 As DateTimePicker, ByVal checkbox1 As CheckBox, ByVal checkbox2 As CheckBox, ByVal SaveFileDialog1 As SaveFileDialog, ByVal progressbar As ProgressBar, ByVal label_cta As Label, ByVal radiobutton1 As RadioButton, ByVal radiobutton2 As RadioButton, ByVal listview1 As ListView)

    ''' <summary>
    ''' Escapes a value for use inside a single-quoted SQL literal. Backslashes are doubled first
    ''' and single quotes after that, so a\b becomes a\\b and it's becomes it''s. Doubling the
    ''' backslash matters for MySQL-style literals, where a backslash escapes the next character.
    ''' Nothing gives an empty string. It is applied to values only; the history table names built
    ''' from cuenta_mst are concatenated without it.
    ''' </summary>
    Private Function texto_sql(ByVal valor As String) As String
        If valor Is Nothing Then Return ""
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Runs the whole report from the choices on Frm. Those choices are the accounts (all, a group,
    ''' one client, or the checked listview1 rows), the partitions, the event types (selected
    ''' ListBox2 items, or all when none) and the window set by DateTimePicker1-4. checkbox2 chooses
    ''' Excel export over the on-screen report, and checkbox1 chooses the report layout. Each stage
    ''' has its own Try whose Catch only clears Err, so a failing query skips that account or
    ''' partition and the run continues without a message.
    ''' </summary>
    Public Sub appendText(ByRef Frm As Form, ByVal ComboBox1 As ComboBox, ByVal ComboBox2 As ComboBox, ByVal ListBox1 As ListBox, ByVal ListBox2 As ListBox, ByVal DateTimePicker1 As DateTimePicker, ByVal DateTimePicker2 As DateTimePicker, ByVal DateTimePicker3 As DateTimePicker, ByVal DateTimePicker4 As DateTimePicker, ByVal checkbox1 As CheckBox, ByVal checkbox2 As CheckBox, ByVal SaveFileDialog1 As SaveFileDialog, ByVal progressbar As ProgressBar, ByVal label_cta As Label, ByVal radiobutton1 As RadioButton, ByVal radiobutton2 As RadioButton, ByVal listview1 As ListView)
        Try


            ' A missing or disposed form ends the call before anything touches the database,
            ' because Invoke on a disposed form would throw.
            If Frm Is Nothing Then Exit Sub
            If Frm.IsDisposed Then Exit Sub
            ' When called off the UI thread, the method re-enters itself through Invoke with the
            ' same arguments. Invoke blocks until that UI-thread run ends, so all control reads,
            ' dialogs and the report itself happen on the UI thread.
            If Frm.InvokeRequired Then
                Dim d As New DELappendText(AddressOf appendText)
                Frm.Invoke(d, New Object() {Frm, ComboBox1, ComboBox2, ListBox1, ListBox2, DateTimePicker1, DateTimePicker2, DateTimePicker3, DateTimePicker4, checkbox1, checkbox2, SaveFileDialog1, progressbar, label_cta, radiobutton1, radiobutton2, listview1})
            Else
                ' The wait cursor stays on while the copy loops run and is cleared before the
                ' read-back below.
                Frm.Cursor = Cursors.WaitCursor
                ' dbs_ado is owned by this call and closed at its end. The cliente, particiones
                ' and grupos lookups use dbs instead, while reporte_hst and the
                ' t_<account>historia tables are reached only through dbs_ado.
                Dim dbs_ado As ADODB.Connection
                Dim rs As ADODB.Recordset, rs1 As ADODB.Recordset, rs3 As ADODB.Recordset, rs4 As ADODB.Recordset
                Dim detalle_cuenta As String, detalle As String, centro_costos As String
                detalle_cuenta = ""
                dbs_ado = New ADODB.Connection
                ' Everything below, including the staging-table reset and the report, runs only
                ' when carga_db reports success for hst_Tellatra. The DB-OK text is then
                ' overwritten by each account code as the loops advance.
                If carga_db(dbs_ado, "hst_Tellatra") = True Then
                    label_cta.Text = "DB-OK"
                    Try
                        ' Rows left by the previous run are removed first, so the report holds
                        ' only this run's rows. On first use the table does not exist yet: the
                        ' delete fails, the error is cleared, and the create below makes the
                        ' table.
                        dbs_ado.Execute("delete from reporte_hst")
                    Catch ex As Exception
                        Err.Clear()
                    End Try
                    Try
                        ' Every column of the staging table is text, so dates and times are stored
                        ' as strings and later sorted as strings. The inserts in this module never
                        ' fill the grupo, id or clacificar columns.
                        dbs_ado.Execute("CREATE TABLE if not exists reporte_hst (fecha  varchar(25)  NULL,hora  varchar(25)  NULL,fecha_d  varchar(25)  NULL,hora_d  varchar(25)  NULL,nombre  varchar(255)  NULL,particion  varchar(255)  NULL,tipo  varchar(255)  NULL,codigo  varchar(100)  NULL,descripcion  varchar(255)  NULL,comentario  text  NULL,num_part  varchar(10)  NULL,cuenta_mst  varchar(10)  NULL,prioridad  varchar(10)  NULL,fecha_organizacion  varchar(25)  NULL,hora_organizacion varchar(25)  NULL,fecha_recepcion  varchar(25)  NULL,hora_recepcion  varchar(25)  NULL,fecha_despacho  varchar(25)  NULL,hora_despacho  varchar(25)  NULL,hora_apertura1  varchar(25)  NULL,hora_apertura2  varchar(25)  NULL,hora_cierre1  varchar(25)  NULL,hora_cierre2  varchar(25)  NULL,centro_costos  varchar(100)  NULL,opr  varchar(255)  NULL,id varchar(10) null,linea  varchar(10)  NULL,grupo  varchar(100)  NULL,receptor  varchar(10)  NULL,clacificar  varchar(255)  NULL)")
                    Catch ex As Exception
                        Err.Clear()
                    End Try
                    ' Select Case True runs the first Case whose condition is true. With both
                    ' combo boxes filled no Case matches, nothing is inserted, and the run ends
                    ' with the no-records message.
                    If radiobutton1.Checked = True Then
                        Select Case True
                            ' With both combo boxes empty, every account in cliente is reported.
                            Case (ComboBox1.Text = "" And ComboBox2.Text = "")

                                ' detalle becomes the report heading for this mode, in English or
                                ' Spanish according to idioma.
                                If idioma = "English" Then
                                    detalle = "ALL CLIENT"
                                Else
                                    detalle = "TODOS LOS CLIENTES"
                                End If
                                Try

                                    rs3 = New ADODB.Recordset
                                    ' The row count of cliente sets the progress bar's range. Val
                                    ' turns the count text into a number, and the bar then
                                    ' advances by one per client.
                                    rs3 = dbs.Execute("Select Count(*) As Total_Filas FROM cliente", , CommandTypeEnum.adCmdText)
                                    progressbar.Maximum = Val(rs3.Fields("total_filas").Value.ToString)
                                    progressbar.Value = 0
                                    rs3.Close()
                                    rs3 = Nothing
                                    rs = New ADODB.Recordset
                                    ' Accounts are walked in ascending order of cuenta, and all
                                    ' partitions of each account are read from particiones.
                                    rs.Open("Select cuenta,cent_cost from cliente order by cuenta asc", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    Do While Not rs.EOF
                                        progressbar.Value += 1
                                        label_cta.Text = rs.Fields("cuenta").Value.ToString
                                        detalle_cuenta = ""
                                        ' The cost centre falls back to an empty string when
                                        ' cent_cost is NULL or blank. It is reset for each client,
                                        ' so one client's value never carries over to the next.
                                        If Not IsDBNull(rs.Fields("cent_cost").Value) Then
                                            If rs.Fields("cent_cost").Value.ToString <> "" Then
                                                detalle_cuenta = rs.Fields("cent_cost").Value.ToString
                                            End If
                                        End If

                                        ' ListBox2's selection decides how rows are copied. With
                                        ' items selected, db_reports runs once per partition and
                                        ' selected event type. With none selected, db_reports1
                                        ' copies every type in one statement.
                                        Select Case True
                                            Case ListBox2.SelectedItems.Count > 0
                                                Try
                                                    rs1 = New ADODB.Recordset
                                                    ' A client with no partitions gives an empty
                                                    ' recordset and adds nothing. A failure here skips
                                                    ' only the current client, because of the inner Try.
                                                    rs1.Open("select cuenta_mst,num_part From particiones where cuenta_mst = '" & texto_sql(rs.Fields("cuenta").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                                    Do While Not rs1.EOF
                                                        ' Each selected ListBox2 item is the tipo value to
                                                        ' match. For a client with 3 partitions and 2
                                                        ' selected types, db_reports therefore runs 6 times.
                                                        For j As Integer = 0 To ListBox2.SelectedItems.Count - 1
                                                            db_reports(rs1.Fields("cuenta_mst").Value.ToString, rs1.Fields("num_part").Value.ToString, "", ListBox2.SelectedItems(j), DateTimePicker1, DateTimePicker2, DateTimePicker3, DateTimePicker4, checkbox2, detalle_cuenta, dbs_ado)
                                                        Next j
                                                        rs1.MoveNext()
                                                    Loop
                                                    rs1.Close()
                                                    rs1 = Nothing
                                                Catch ex As Exception
                                                    Err.Clear()
                                                End Try
                                            Case ListBox2.SelectedItems.Count = 0
                                                Try
                                                    rs1 = New ADODB.Recordset
                                                    rs1.Open("select cuenta_mst,num_part From particiones where cuenta_mst = '" & texto_sql(rs.Fields("cuenta").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                                    Do While Not rs1.EOF
                                                        ' An empty group name is passed here because no
                                                        ' group was chosen in this mode.
                                                        db_reports1(rs1.Fields("cuenta_mst").Value.ToString, rs1.Fields("num_part").Value.ToString, "", DateTimePicker1, DateTimePicker2, DateTimePicker3, DateTimePicker4, checkbox2, detalle_cuenta, dbs_ado)
                                                        rs1.MoveNext()
                                                    Loop
                                                    rs1.Close()
                                                    rs1 = Nothing
                                                Catch ex As Exception
                                                    Err.Clear()
                                                End Try
                                        End Select

                                        rs.MoveNext()
                                    Loop
                                    rs.Close()
                                    rs = Nothing
                                Catch ex As Exception
                                    Err.Clear()
                                End Try
                            ' With only ComboBox1 filled, its text is taken as a group name and
                            ' the members of that group are reported.
                            Case ComboBox1.Text <> "" And ComboBox2.Text = ""


                                If idioma = "English" Then
                                    detalle = "GROUP"
                                Else
                                    detalle = "GRUPO"
                                End If
                                Try
                                    rs3 = New ADODB.Recordset
                                    ' The bar's maximum is the count of all clients in cliente,
                                    ' while the bar advances once per member of the chosen group.
                                    rs3 = dbs.Execute("SELECT Count(*) as Total_Filas FROM cliente", , CommandTypeEnum.adCmdText)
                                    progressbar.Maximum = Val(rs3.Fields("total_filas").Value.ToString)
                                    progressbar.Value = 0
                                    rs3.Close()
                                    rs3 = Nothing

                                    Dim rs5 As New ADODB.Recordset

                                    ' Joins grupos1 to grupos on the group id to list the
                                    ' cuenta_mst of every member of the group whose nombre equals
                                    ' ComboBox1.Text. An unknown name returns no rows and adds
                                    ' nothing.
                                    rs5.Open("select grupos1.cuenta_mst,grupos1.id_grupo,grupos.id, grupos.nombre  from grupos1, grupos  where grupos.nombre = '" & texto_sql(ComboBox1.Text) & "' and grupos.id = grupos1.id_grupo", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                                    Do While Not rs5.EOF
                                        progressbar.Value += 1
                                        label_cta.Text = rs5.Fields("cuenta_mst").Value.ToString
                                        Try
                                            rs = New ADODB.Recordset
                                            ' Each member is looked up in cliente to get its cost
                                            ' centre. A member that is missing from cliente gives
                                            ' no rows and is skipped.
                                            rs.Open("select cent_cost,cuenta from cliente where cuenta = '" & texto_sql(rs5.Fields("cuenta_mst").Value.ToString) & "' order by cuenta asc", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                            Do While Not rs.EOF
                                                detalle_cuenta = ""
                                                If Not IsDBNull(rs.Fields("cent_cost").Value) Then
                                                    If rs.Fields("cent_cost").Value.ToString <> "" Then
                                                        detalle_cuenta = rs.Fields("cent_cost").Value.ToString
                                                    End If
                                                End If


                                                Select Case True
                                                    Case ListBox2.SelectedItems.Count > 0

                                                        Try
                                                            rs1 = New ADODB.Recordset
                                                            rs1.Open("select cuenta_mst,num_part From particiones where cuenta_mst = '" & texto_sql(rs.Fields("cuenta").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                                            Do While Not rs1.EOF
                                                                For j As Integer = 0 To ListBox2.SelectedItems.Count - 1
                                                                    ' The group's nombre from rs5 is passed as the grupo
                                                                    ' argument for every partition of the member.
                                                                    db_reports(rs1.Fields("cuenta_mst").Value.ToString, rs1.Fields("num_part").Value.ToString, rs5.Fields("nombre").Value.ToString, ListBox2.SelectedItems(j), DateTimePicker1, DateTimePicker2, DateTimePicker3, DateTimePicker4, checkbox2, detalle_cuenta, dbs_ado)
                                                                Next j
                                                                rs1.MoveNext()
                                                            Loop
                                                            rs1.Close()
                                                            rs1 = Nothing

                                                        Catch ex As Exception
                                                            Err.Clear()
                                                        End Try

                                                    Case ListBox2.SelectedItems.Count = 0
                                                        Try
                                                            rs1 = New ADODB.Recordset
                                                            rs1.Open("select cuenta_mst,num_part From particiones where cuenta_mst = '" & texto_sql(rs.Fields("cuenta").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                                            Do While Not rs1.EOF
                                                                db_reports1(rs1.Fields("cuenta_mst").Value.ToString, rs1.Fields("num_part").Value.ToString, rs5.Fields("nombre").Value.ToString, DateTimePicker1, DateTimePicker2, DateTimePicker3, DateTimePicker4, checkbox2, detalle_cuenta, dbs_ado)
                                                                rs1.MoveNext()
                                                            Loop
                                                            rs1.Close()
                                                            rs1 = Nothing
                                                        Catch ex As Exception
                                                            Err.Clear()
                                                        End Try
                                                End Select

                                                rs.MoveNext()

                                            Loop
                                            rs.Close()
                                            rs = Nothing
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        rs5.MoveNext()
                                    Loop
                                    rs5.Close()
                                Catch ex As Exception
                                    Err.Clear()
                                End Try

                            ' With only ComboBox2 filled, a single client is reported, and its
                            ' account code comes from the text of ComboBox2.
                            Case ComboBox2.Text <> "" And ComboBox1.Text = ""
                                rs4 = New ADODB.Recordset
                                If idioma = "English" Then
                                    detalle = "CLIENT"
                                Else
                                    detalle = "CLIENTE"
                                End If
                                ComboBox1.Text = ""

                                ' In this mode the partitions come from ListBox1, so at least one
                                ' must be selected. Otherwise a warning is shown and the jump to
                                ' salir skips both the copy and the report.
                                If ListBox1.SelectedItems.Count = 0 Then
                                    If idioma = "English" Then
                                        MsgBox("Choose One or More Partitions", MsgBoxStyle.Exclamation)
                                        ' salir lies after the report code, so this jump also
                                        ' passes over the creation of rs2 and over the first
                                        ' cursor reset.
                                        GoTo salir
                                    Else
                                        MsgBox("Elija una o varias Particiones", MsgBoxStyle.Exclamation)
                                        GoTo salir
                                    End If

                                End If
                                Select Case True


                                    Case ListBox2.SelectedItems.Count > 0

                                        Try
                                            For i As Integer = 0 To ListBox1.SelectedItems.Count - 1

                                                Try
                                                    rs1 = New ADODB.Recordset
                                                    ' The account code and partition number are cut from
                                                    ' display text. Right(...,4) on a ComboBox2 text
                                                    ' ending in 1234 gives 1234, and Left(...,3) on a
                                                    ' ListBox1 item starting with 001 gives 001. The
                                                    ' lookup confirms that the partition belongs to the
                                                    ' client, and a pair not found in particiones is
                                                    ' skipped.
                                                    rs1.Open("select cuenta_mst,num_part,nom_cuenta From particiones where cuenta_mst = '" & texto_sql(Right(ComboBox2.Text, 4)) & "' and num_part = '" & texto_sql(Left(ListBox1.SelectedItems(i), 3)) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                                    If rs1.EOF = False Then
                                                        rs4 = New ADODB.Recordset
                                                        ' cent_cost is read again for every selected
                                                        ' partition of the same client, so each pass yields
                                                        ' the same value.
                                                        rs4.Open("select cuenta,cent_cost From cliente where cuenta = '" & texto_sql(Right(ComboBox2.Text, 4)) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                                        If rs4.EOF = False Then
                                                            ' A NULL cent_cost becomes an empty string here,
                                                            ' because DBNull's ToString returns an empty string.
                                                            detalle_cuenta = rs4.Fields("cent_cost").Value.ToString
                                                        End If
                                                        rs4.Close()
                                                        Dim x = rs1.Fields("cuenta_mst").Value.ToString
                                                        Dim y = rs1.Fields("nom_cuenta").Value.ToString
                                                        For j As Integer = 0 To ListBox2.SelectedItems.Count - 1
                                                            ' With event types selected, db_reports2 runs once
                                                            ' per selected type for this partition.
                                                            db_reports2(rs1.Fields("cuenta_mst").Value.ToString, rs1.Fields("num_part").Value.ToString, ListBox2.SelectedItems(j), DateTimePicker1, DateTimePicker2, DateTimePicker3, DateTimePicker4, checkbox2, detalle_cuenta, dbs_ado)
                                                        Next j
                                                    End If
                                                    rs1.Close()
                                                    rs1 = Nothing
                                                Catch ex As Exception
                                                    Err.Clear()
                                                End Try
                                            Next i

                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                    Case ListBox2.SelectedItems.Count = 0
                                        Try
                                            For i As Integer = 0 To ListBox1.SelectedItems.Count - 1
                                                Dim particion As String = ListBox1.SelectedItems(i)
                                                Try
                                                    rs1 = New ADODB.Recordset
                                                    rs1.Open("select cuenta_mst,num_part,nom_cuenta From particiones where cuenta_mst = '" & texto_sql(Right(ComboBox2.Text, 4)) & "' and num_part = '" & texto_sql(Left(ListBox1.SelectedItems(i), 3)) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                                    If rs1.EOF = False Then
                                                        rs4 = New ADODB.Recordset
                                                        rs4.Open("select cuenta,cent_cost From cliente where cuenta = '" & texto_sql(Right(ComboBox2.Text, 4)) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                                        If rs4.EOF = False Then
                                                            detalle_cuenta = rs4.Fields("cent_cost").Value.ToString
                                                        End If
                                                        rs4.Close()
                                                        Dim x = rs1.Fields("cuenta_mst").Value.ToString
                                                        Dim y = rs1.Fields("nom_cuenta").Value.ToString
                                                        ' With no event types selected, db_reports3 copies
                                                        ' every type for this partition in one statement.
                                                        db_reports3(rs1.Fields("cuenta_mst").Value.ToString, rs1.Fields("num_part").Value.ToString, DateTimePicker1, DateTimePicker2, DateTimePicker3, DateTimePicker4, checkbox2, detalle_cuenta, dbs_ado)
                                                    End If
                                                    rs1.Close()
                                                    rs1 = Nothing
                                                Catch ex As Exception
                                                    Err.Clear()
                                                End Try
                                            Next i
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                End Select
                        End Select

                    ElseIf radiobutton2.Checked = True Then
                        ' In radiobutton2 mode, each checked row of listview1 names one account
                        ' and partition. Unchecked rows are ignored and an empty list adds
                        ' nothing. detalle is not set in this mode, so DataReport receives Nothing
                        ' for it.
                        If listview1.Items.Count > 0 Then
                            For i As Integer = 0 To listview1.Items.Count - 1
                                If listview1.Items(i).Checked = True Then
                                    ' The cost centre is cleared before each row, so an account
                                    ' missing from cliente gets an empty value instead of the
                                    ' previous row's. This lookup has no inner Try, so an error
                                    ' here ends the whole run through the outer Catch.
                                    detalle_cuenta = ""
                                    rs = New ADODB.Recordset
                                    rs.Open("select cuenta,cent_cost From cliente where cuenta = '" & texto_sql(listview1.Items(i).Text) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    If rs.EOF = False Then
                                        detalle_cuenta = rs.Fields("cent_cost").Value.ToString
                                    End If
                                    rs.Close()
                                    rs = Nothing
                                    Select Case True
                                        Case ListBox2.SelectedItems.Count > 0
                                            Try
                                                rs1 = New ADODB.Recordset
                                                ' The row's Text is the account code and SubItems(2)
                                                ' holds its partition number. Only a pair found in
                                                ' particiones is copied.
                                                rs1.Open("select cuenta_mst,num_part,nom_cuenta From particiones where cuenta_mst = '" & texto_sql(listview1.Items(i).Text) & "' and num_part = '" & texto_sql(listview1.Items(i).SubItems(2).Text) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                                If rs1.EOF = False Then
                                                    Dim x = rs1.Fields("cuenta_mst").Value.ToString
                                                    Dim y = rs1.Fields("nom_cuenta").Value.ToString
                                                    For j As Integer = 0 To ListBox2.SelectedItems.Count - 1
                                                        db_reports2(rs1.Fields("cuenta_mst").Value.ToString, rs1.Fields("num_part").Value.ToString, ListBox2.SelectedItems(j), DateTimePicker1, DateTimePicker2, DateTimePicker3, DateTimePicker4, checkbox2, detalle_cuenta, dbs_ado)
                                                    Next j
                                                End If
                                                rs1.Close()
                                                rs1 = Nothing
                                            Catch ex As Exception
                                                Err.Clear()
                                            End Try

                                        Case ListBox2.SelectedItems.Count = 0
                                            Try
                                                rs1 = New ADODB.Recordset
                                                ' Same lookup as in the branch above, with the
                                                ' columns listed in a different order; the fields
                                                ' are still read by name.
                                                rs1.Open("select cuenta_mst,nom_cuenta,num_part From particiones where cuenta_mst = '" & texto_sql(listview1.Items(i).Text) & "' and num_part = '" & texto_sql(listview1.Items(i).SubItems(2).Text) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                                If rs1.EOF = False Then
                                                    Dim x = rs1.Fields("cuenta_mst").Value.ToString
                                                    Dim y = rs1.Fields("nom_cuenta").Value.ToString
                                                    db_reports3(rs1.Fields("cuenta_mst").Value.ToString, rs1.Fields("num_part").Value.ToString, DateTimePicker1, DateTimePicker2, DateTimePicker3, DateTimePicker4, checkbox2, detalle_cuenta, dbs_ado)
                                                End If
                                                rs1.Close()
                                                rs1 = Nothing
                                            Catch ex As Exception
                                                Err.Clear()
                                            End Try
                                    End Select

                                End If
                            Next i
                        End If
                    End If

                    ' The wait cursor is cleared before reading back, because a save dialog or the
                    ' report form may open next.
                    Frm.Cursor = Cursors.Default

                    Dim rs2 As New ADODB.Recordset
                    ' The recordset uses a client-side cursor on dbs_ado. It is either passed as
                    ' it is to reporte_excel or copied row by row into the report DataSet below.
                    rs2.CursorLocation = CursorLocationEnum.adUseClient
                    rs2.CursorType = CursorTypeEnum.adOpenDynamic
                    rs2.LockType = LockTypeEnum.adLockReadOnly


                    ' This sets the final order of the report: by account, then by partition, then
                    ' newest first within each partition. fecha_organizacion and hora_organizacion
                    ' hold copies of fecha and hora and are text, so the order is chronological
                    ' only when those values are stored as yyyy-MM-dd and HH:mm:ss.
                    rs2.Open("select * from reporte_hst order by cuenta_mst asc,num_part asc,fecha_organizacion DESC,hora_organizacion DESC", dbs_ado)
                    ' EOF right after the open means no row fell into the window for any chosen
                    ' partition. This also covers the cases where no mode or combo case matched.
                    If rs2.EOF = False Then
                        ' When checkbox2 is checked, the rows go to a spreadsheet file instead of
                        ' the on-screen report.
                        If checkbox2.Checked = True Then

                            Try

                                If idioma = "English" Then
                                    ' The dialog's filter and title follow idioma, and only .xls
                                    ' files are offered.
                                    SaveFileDialog1.Filter = "Exel File xls|*.xls"
                                    SaveFileDialog1.Title = "Save as"
                                Else
                                    SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                                    SaveFileDialog1.Title = "Guardar Como"
                                End If

                                ' Cancel clears FileName, and an empty FileName exports nothing.
                                If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""
                                If SaveFileDialog1.FileName <> "" Then
                                    ' reporte_excel receives the open rs2, still positioned on its
                                    ' first row.
                                    Call reporte_excel(rs2, SaveFileDialog1.FileName)
                                Else
                                    If idioma = "English" Then
                                        MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                                    Else
                                        MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                            End Try
                        Else
                            Try

                                Dim dt As DataTable
                                ' reportviewer is used as a DataSet; it is passed to DataReport as
                                ' one. carga_logo runs before the rows are copied so the logo data sits in the
                                ' same DataSet.
                                Dim avisos As New reportviewer
                                carga_logo(avisos)
                                ' The rows of reporte_hst go into the rpt_historia table by column name (what
                                ' OleDbDataAdapter.Fill does with an ADO recordset under Windows).
                                dt = avisos.Tables("rpt_historia")
                                ' Every column of rpt_historia must also exist in reporte_hst. If
                                ' a name is missing, rs2.Fields throws, the Catch clears the
                                ' error, and no report is shown.
                                Do While rs2.EOF = False
                                    Dim fila As DataRow = dt.NewRow
                                    For Each columna As DataColumn In dt.Columns
                                        fila(columna.ColumnName) = rs2.Fields(columna.ColumnName).Value
                                    Next
                                    dt.Rows.Add(fila)
                                    rs2.MoveNext()
                                Loop
                                ' detalle is the heading chosen by mode and language, and it is
                                ' passed along with the filled DataSet.
                                Call DataReport(avisos, dt, detalle, checkbox1, ComboBox1)
                            Catch ex As Exception
                                Err.Clear()
                            End Try

                        End If
                    Else
                        If idioma = "English" Then
                            MsgBox("No Registers Count", MsgBoxStyle.Exclamation)
                        Else
                            MsgBox("No se Encontraron Registros", MsgBoxStyle.Exclamation)
                        End If
                    End If
' This label is reached by normal flow and also by the jump taken when no ListBox1 partition is
' selected.
salir:
                    ' rs2 is Nothing when the jump skipped its creation, so this check avoids
                    ' using an object that was never made.
                    If rs2 IsNot Nothing Then
                        ' ADO reports State 0 for a closed recordset, so only an open one is
                        ' closed here.
                        If rs2.State > 0 Then
                            rs2.Close()
                        End If
                        rs2 = Nothing
                    End If


                    ' The cursor is reset here as well, because the jump path skipped the earlier
                    ' reset.
                    Frm.Cursor = Cursors.Default
                End If
                ' The history connection is closed and released at the end of every UI-thread run,
                ' whatever carga_db returned.
                dbs_ado.Close()
                dbs_ado = Nothing
            End If
        Catch ex As Exception
            ' Any error not caught further in ends the run with no message to the user.
            Err.Clear()
        End Try
        End Sub
    ''' <summary>
    ''' Copies rows of one partition from t_&lt;cuenta_mst&gt;historia into reporte_hst, keeping
    ''' only rows whose tipo equals seleccion and whose fecha and hora fall between
    ''' DateTimePicker1/3 and DateTimePicker2/4. Unlike the other three copy methods, it also
    ''' carries linea, receptor and centro_costos over from the history table. It first adds missing
    ''' columns to the history table so the select can read them.
    ''' </summary>
    Private Sub db_reports(ByVal cuenta_mst As String, ByVal num_part As String, ByVal grupo As String, ByVal seleccion As String, ByVal DateTimePicker1 As DateTimePicker, ByVal DateTimePicker2 As DateTimePicker, ByVal DateTimePicker3 As DateTimePicker, ByVal DateTimePicker4 As DateTimePicker, ByVal checkbox2 As CheckBox, ByVal centro_costos As String, ByVal dbs_ado As ADODB.Connection)
        Try
            ' The history table name is built from the account code, so cuenta_mst 1234 targets
            ' t_1234historia. Each ALTER has its own Try: adding a column that already exists
            ' fails, the error is cleared, and the next step still runs, so repeated runs leave
            ' the table unchanged.
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add clacificar varchar(255) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add fecha_organizacion varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_organizacion varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add fecha_recepcion varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_recepcion varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_apertura1 varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_despacho varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add fecha_despacho varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_apertura2 varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_cierre1 varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_cierre2 varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add centro_costos varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add centro_costos varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add centro_costos varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add centro_costos varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add centro_costos varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            ' Dates and times enter the SQL as text. The start and end days come from
            ' DateTimePicker1 and DateTimePicker2 as yyyy-MM-dd, and the start and end times from
            ' DateTimePicker3 and DateTimePicker4 as HH:mm:ss.
            Dim tc As Date, tc1 As Date, ta As String, ta1 As String
            Dim hora_i As String
            Dim hora1 As String
            tc = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            hora_i = Format(DateTimePicker1.Value, "yyyy-MM-dd")
            hora1 = Format(DateTimePicker2.Value, "yyyy-MM-dd")

            ta = Format(DateTimePicker3.Value, "HH:mm:ss")

            ta1 = Format(DateTimePicker4.Value, "HH:mm:ss")

            ' The window is one continuous span, not a daily time slot. With start day D at
            ' 08:00:00 and end day E at 17:30:00, it matches 'D 08:00:00' through 'E 17:30:00'
            ' with both ends included, so the days in between are taken whole. The test compares
            ' strings, so it is chronological only when fecha and hora use these same layouts.
            ' fecha and hora fill both the organizacion and recepcion columns, and fecha_d and
            ' hora_d fill the despacho columns.
            dbs_ado.Execute("insert into reporte_hst (fecha, hora, fecha_d, hora_d, nombre, particion, tipo, codigo, descripcion, comentario, num_part, cuenta_mst, prioridad,fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho, hora_apertura1, hora_apertura2, hora_cierre1, hora_cierre2, opr,linea,receptor,centro_costos) Select fecha,hora,fecha_d,hora_d,nombre,particion,tipo,codigo,descripcion,comentario,num_part,cuenta_mst,prioridad, fecha, hora, fecha, hora, fecha_d, hora_d,hora_apertura1,hora_apertura2,hora_cierre1,hora_cierre2,opr,linea,receptor,centro_costos  from t_" & cuenta_mst & "historia where cuenta_mst = '" & texto_sql(cuenta_mst) & "' and num_part = '" & texto_sql(num_part) & "' and tipo = '" & texto_sql(seleccion) & "' and concat(fecha,' ',hora) between concat('" & hora_i & "',' ','" & ta & "') and concat('" & hora1 & "',' ','" & ta1 & "') order by fecha, hora, cuenta_mst, num_part asc")

        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Does the same copy as db_reports for one partition but without a tipo filter, so every event
    ''' type in the window is taken. linea, receptor and centro_costos are left NULL in reporte_hst.
    ''' </summary>
    Private Sub db_reports1(ByVal cuenta_mst As String, ByVal num_part As String, ByVal grupo As String, ByVal DateTimePicker1 As DateTimePicker, ByVal DateTimePicker2 As DateTimePicker, ByVal DateTimePicker3 As DateTimePicker, ByVal DateTimePicker4 As DateTimePicker, ByVal checkbox2 As CheckBox, ByVal centro_costos As String, ByVal dbs_ado As ADODB.Connection)
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add clacificar varchar(255) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add fecha_organizacion varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_organizacion varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add fecha_recepcion varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_recepcion varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_apertura1 varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_despacho varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add fecha_despacho varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_apertura2 varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_cierre1 varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_cierre2 varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add centro_costos varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add centro_costos varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add centro_costos varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add centro_costos varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add centro_costos varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            Dim tc As Date, tc1 As Date, ta As String, ta1 As String
            Dim hora_i As String
            Dim hora1 As String
            tc = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            hora_i = Format(DateTimePicker1.Value, "yyyy-MM-dd")
            hora1 = Format(DateTimePicker2.Value, "yyyy-MM-dd")

            ta = Format(DateTimePicker3.Value, "HH:mm:ss")

            ta1 = Format(DateTimePicker4.Value, "HH:mm:ss")

            ' Every staging column not in the insert list stays NULL. The ORDER BY here does not
            ' decide the report order, which comes only from the later read of reporte_hst.
            dbs_ado.Execute("insert into reporte_hst(fecha,hora,fecha_d,hora_d,nombre,particion,tipo,codigo,descripcion,comentario,num_part,cuenta_mst,prioridad,fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,hora_apertura1,hora_apertura2,hora_cierre1,hora_cierre2,opr) select fecha,hora,fecha_d,hora_d,nombre,particion,tipo,codigo,descripcion,comentario,num_part,cuenta_mst,prioridad, fecha, hora, fecha, hora, fecha_d, hora_d,hora_apertura1,hora_apertura2,hora_cierre1,hora_cierre2,opr from t_" & cuenta_mst & "historia where cuenta_mst = '" & texto_sql(cuenta_mst) & "' and num_part ='" & texto_sql(num_part) & "' and concat(fecha,' ',hora) between concat('" & hora_i & "',' ','" & ta & "') and concat('" & hora1 & "',' ','" & ta1 & "') order by fecha, hora, cuenta_mst, num_part asc")

        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Copies one partition's rows of a single tipo, like db_reports, but fills the same columns as
    ''' db_reports1. It is used by the single-client and listview modes when ListBox2 has a
    ''' selection.
    ''' </summary>
    Private Sub db_reports2(ByVal cuenta_mst As String, ByVal num_part As String, ByVal seleccion As String, ByVal DateTimePicker1 As DateTimePicker, ByVal DateTimePicker2 As DateTimePicker, ByVal DateTimePicker3 As DateTimePicker, ByVal DateTimePicker4 As DateTimePicker, ByVal checkbox2 As CheckBox, ByVal centro_costos As String, ByVal dbs_ado As ADODB.Connection)
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add clacificar varchar(255) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add fecha_organizacion varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_organizacion varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add fecha_recepcion varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_recepcion varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_apertura1 varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_despacho varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add fecha_despacho varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_apertura2 varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_cierre1 varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_cierre2 varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add centro_costos varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add centro_costos varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try

        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add centro_costos varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try

        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add centro_costos varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try

        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add centro_costos varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try


        Try
            Dim tc As Date, tc1 As Date, ta As String, ta1 As String
            Dim hora_i As String
            Dim hora1 As String
            tc = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            hora_i = Format(DateTimePicker1.Value, "yyyy-MM-dd")
            hora1 = Format(DateTimePicker2.Value, "yyyy-MM-dd")

            ta = Format(DateTimePicker3.Value, "HH:mm:ss")

            ta1 = Format(DateTimePicker4.Value, "HH:mm:ss")

            ' seleccion is the text of a ListBox2 item, and it must equal tipo exactly for a row
            ' to be copied.
            dbs_ado.Execute("insert into reporte_hst(fecha, hora, fecha_d, hora_d, nombre, particion, tipo, codigo, descripcion, comentario, num_part, cuenta_mst, prioridad, fecha_organizacion, hora_organizacion, fecha_recepcion, hora_recepcion, fecha_despacho, hora_despacho, hora_apertura1, hora_apertura2, hora_cierre1, hora_cierre2, opr) select fecha,hora,fecha_d,hora_d,nombre,particion,tipo,codigo,descripcion,comentario,num_part,cuenta_mst,prioridad, fecha, hora, fecha, hora, fecha_d, hora_d,hora_apertura1,hora_apertura2,hora_cierre1,hora_cierre2,opr from t_" & cuenta_mst & "historia where cuenta_mst = '" & texto_sql(cuenta_mst) & "' and num_part = '" & texto_sql(num_part) & "' and tipo = '" & texto_sql(seleccion) & "'  and concat(fecha,' ',hora) between concat('" & hora_i & "',' ','" & ta & "') and concat('" & hora1 & "',' ','" & ta1 & "') order by fecha, hora, cuenta_mst, num_part asc")

        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Copies every event type of one partition in the window, filling the same columns as
    ''' db_reports1. It is used by the single-client and listview modes when no ListBox2 item is
    ''' selected.
    ''' </summary>
    Private Sub db_reports3(ByVal cuenta_mst As String, ByVal num_part As String, ByVal DateTimePicker1 As DateTimePicker, ByVal DateTimePicker2 As DateTimePicker, ByVal DateTimePicker3 As DateTimePicker, ByVal DateTimePicker4 As DateTimePicker, ByVal checkbox2 As CheckBox, ByVal centro_costos As String, ByVal dbs_ado As ADODB.Connection)
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add clacificar varchar(255) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add fecha_organizacion varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_organizacion varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add fecha_recepcion varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_recepcion varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_apertura1 varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_despacho varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add fecha_despacho varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_apertura2 varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_cierre1 varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add hora_cierre2 varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add centro_costos varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try

        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add centro_costos varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add centro_costos varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add centro_costos varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            dbs_ado.Execute("alter table t_" & cuenta_mst & "historia add centro_costos varchar(25) null")
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            Dim tc As Date, tc1 As Date, ta As String, ta1 As String
            Dim hora_i As String
            Dim hora1 As String
            tc = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            hora_i = Format(DateTimePicker1.Value, "yyyy-MM-dd")
            hora1 = Format(DateTimePicker2.Value, "yyyy-MM-dd")

            ta = Format(DateTimePicker3.Value, "HH:mm:ss")

            ta1 = Format(DateTimePicker4.Value, "HH:mm:ss")

            ' The same string-based window test as in db_reports applies. When no row matches,
            ' nothing is inserted and no error is raised.
            dbs_ado.Execute("insert into reporte_hst(fecha, hora, fecha_d, hora_d, nombre, particion, tipo, codigo, descripcion, comentario, num_part, cuenta_mst, prioridad, fecha_organizacion, hora_organizacion, fecha_recepcion, hora_recepcion, fecha_despacho, hora_despacho, hora_apertura1, hora_apertura2, hora_cierre1, hora_cierre2, opr) select fecha,hora,fecha_d,hora_d,nombre,particion,tipo,codigo,descripcion,comentario,num_part,cuenta_mst,prioridad, fecha, hora, fecha, hora, fecha_d, hora_d,hora_apertura1,hora_apertura2,hora_cierre1,hora_cierre2,opr from t_" & cuenta_mst & "historia where  cuenta_mst = '" & texto_sql(cuenta_mst) & "' and num_part = '" & texto_sql(num_part) & "'  and concat(fecha,' ',hora) between concat('" & hora_i & "',' ','" & ta & "') and concat('" & hora1 & "',' ','" & ta1 & "') order by fecha, hora, cuenta_mst, num_part asc")

        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Shows the filled DataSet in Frm_reportes as a modal dialog, and CheckBox1 chooses which
    ''' loader prepares it.
    ''' </summary>
    Private Sub DataReport(ByVal myds As DataSet, ByVal mydt As DataTable, ByVal detalle As String, ByVal CheckBox1 As CheckBox, ByVal ComboBox1 As ComboBox)
        Try

            ' An empty table shows a message in the language set by idioma instead of an empty
            ' report.
            If mydt.Rows.Count > 0 Then
                If CheckBox1.Checked = True Then

                    ' With CheckBox1 checked the DataSet goes to cargar_reporte_clicl; otherwise
                    ' it goes to cargar_reporte.
                    Frm_reportes.cargar_reporte_clicl(myds)

                Else
                    Frm_reportes.cargar_reporte(myds)
                End If
                Frm_reportes.TopLevel = True
                ' ShowDialog blocks until the report form closes, so appendText returns only after
                ' the user has finished with the report.
                Frm_reportes.ShowDialog()
            Else
                If idioma = "English" Then
                    MsgBox("No Records Exist of Report", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("No Existen Registros del Reporte", MsgBoxStyle.Exclamation)
                End If
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
End Module
End Namespace

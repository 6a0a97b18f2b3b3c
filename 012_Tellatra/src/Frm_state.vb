' Shows every partition from the particiones table as a tile on a list that refreshes itself. Each
' tile's image says whether the partition has an opening row, a closing row, or is open past its
' closing time plus that day's tolerance. Frm_state_Load fills the group filter from grupos and
' starts Timer1. Each tick, and each change of the three check boxes, calls act_lv1, which clears
' the list and runs the apertura, cierre and horario queries for each partition; it calls
' sin_apertura_ret_cierr to decide whether a schedule tile is red or green. The form-level
' recordsets are shared by act_lv1 and the right-click handler, and both run on the UI thread. A
' double-click passes the focused tile's account and partition number to frm_dat_ev, and a
' right-click shows their names in a context menu.
Imports ADODB

''' <summary>
''' Every query in the class runs on the shared connection dbs; the form opens no connection of its
''' own. On the normal path each recordset is closed in the method that opened it, so no cursor is
''' held from one handler to the next.
''' </summary>
Public Class Frm_state
    ''' <summary>
    ''' Form-level recordsets used by act_lv1 and ListView1_MouseClick. Each use assigns a new
    ''' Recordset and sets the field back to Nothing after Close, so the catch block in act_lv1 only
    ''' sees the ones the failed step left behind.
    ''' </summary>
    Dim rst_apertura, rst_cierre, rst_part, rst_grp As ADODB.Recordset
    ''' <summary>
    ''' lgj_frm_state runs first inside Load's Try, before any database work, so a failing grupos
    ''' query does not affect it. If lgj_frm_state itself throws, though, the group list and the
    ''' timer start are skipped.
    ''' </summary>
    Private lengua As New lenguaje

    ''' <summary>
    ''' Stops the refresh so no tick calls act_lv1 after the form has closed.
    ''' </summary>
    Private Sub Frm_state_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Stopping here rather than in the menu handler covers every way the form can close, the
        ' window's own close box included.
        Timer1.Stop()
    End Sub

    ''' <summary>
    ''' Fills the group filter and starts the refresh timer. The list itself stays empty until the
    ''' first tick 20 seconds later or until one of the three check boxes changes.
    ''' </summary>
    Private Sub Frm_state_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' One Try covers all of Load, so the first failure skips every step after it.
        Try
            lengua.lgj_frm_state()

            ' Clearing first makes the contents exactly the blank entry plus one name per grupos
            ' row.
            ComboBox1.Items.Clear()
            ' The blank first entry means no group: act_lv1 takes the all-partitions branch
            ' whenever ComboBox1.Text is empty, so this entry must stay first and blank. Before
            ' any choice the box has no selection and its Text is empty as well, which gives the
            ' same branch.
            ComboBox1.Items.Add("")

            ' Local rather than form-level, since only Load reads groups; the catch block of
            ' act_lv1 never sees it.
            Dim rst_grupos As New ADODB.Recordset
            ' Every query in this form opens with this same cursor and lock type.
            rst_grupos.Open("Select * from grupos", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' Names are added in the order the rows come back, since the query has no ORDER BY. An
            ' empty grupos table leaves only the blank entry, so picking from the list can only
            ' give the all-partitions branch.
            Do Until rst_grupos.EOF

                ' Only the group name is kept; act_lv1 finds the group again by this text, so
                ' groups sharing a name are treated as one.
                ComboBox1.Items.Add(rst_grupos.Fields("nombre").Value.ToString)

                rst_grupos.MoveNext()
            Loop

            ' The combo box keeps only the copied strings, so the recordset can be closed and
            ' released as soon as the loop ends.
            rst_grupos.Close()
            rst_grupos = Nothing

            ' 20000 ms is 20 seconds. The timer is only enabled when the group list loaded without
            ' error, so a failing grupos query leaves the screen without automatic refresh.
            Timer1.Interval = 20000
            Timer1.Enabled = True

        Catch ex As Exception
            ' Errors during load are discarded; the form opens with whatever was filled in before
            ' the failure.
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Doubles each single quote so a value can sit inside '...' in the SQL text; a'b becomes a''b.
    ''' It only covers quoted string values; the numeric id lookup in ListView1_MouseClick uses Val
    ''' instead.
    ''' </summary>
    Private Function sql_txt(ByVal valor As String) As String
        ' Callers pass recordset values through ToString, so a null field arrives as an empty
        ' string and the condition becomes = '', which only matches stored empty text.
        Return Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Rebuilds every tile from the database on each timer tick and each check-box change. Image 0
    ''' (verde_on.png) marks an open partition or a scheduled one that is not past its tolerance, 1
    ''' (modem_off.png) a closed one, and 2 (boton rojo 1.png) one past its closing tolerance. A
    ''' partition can get several tiles in one pass, one for each check that adds one. With all
    ''' three boxes checked each enabled partition costs up to four queries here plus two inside
    ''' each of the two schedule checks, eight in all besides cuenta_deshabilitada: 500 partitions
    ''' make up to 4000 queries per 20-second tick.
    ''' </summary>
    Private Sub act_lv1()
        ' Declared in the method outside the Try, so the catch block can still reach it and close
        ' whichever horario recordset was open when a step failed.
        Dim rst_horario_p As ADODB.Recordset
        Try
            ' Clear removes the columns as well as the items, so the columns are added again on
            ' every refresh.
            ListView1.Clear()
            ' Set on every refresh, so whatever view the designer chose is replaced by Tile each
            ' time.
            ListView1.View = View.Tile
            ' Tiles take their image from LargeImageList, so the indices 0, 1 and 2 used below
            ' follow ImageList1's order as set in the designer.
            ListView1.LargeImageList = ImageList1
            ' Five columns line up with the item text plus the four subitems each tile gets: id,
            ' account, account name, partition number and partition name. The widths are in
            ' pixels.
            ListView1.Columns.Add("ID", 60, HorizontalAlignment.Left)
            ListView1.Columns.Add("CUENTA", 60, HorizontalAlignment.Left)
            ListView1.Columns.Add("NOM CUENTA", 200, HorizontalAlignment.Left)
            ListView1.Columns.Add("NUM_PART", 100, HorizontalAlignment.Left)
            ListView1.Columns.Add("NUM_PART", 60, HorizontalAlignment.Left)

            ' An empty filter lists every partition; otherwise only partitions of accounts in the
            ' chosen group. Both branches run the same per-partition checks and must be changed
            ' together.
            If ComboBox1.Text = "" Then

                ' rst_part is form-level and is also used by ListView1_MouseClick. Both run on the
                ' UI thread, and each closes the field and sets it to Nothing before returning, so
                ' this assignment never replaces an open recordset from the other handler.
                rst_part = New ADODB.Recordset
                ' There is no ORDER BY. Tile order comes from the list's ascending Sorting on the
                ' item text, which is the id compared as text, so "10" sorts before "9".
                rst_part.Open("select cuenta_mst, nom_cuenta, num_part, particion,id from particiones", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                ' With all three boxes checked, a partition with an apertura row, a cierre row and
                ' an active schedule gets four tiles: image 0 from the apertura row, 0 or 2 from
                ' the first schedule check, 1 from the cierre row, and 0 or 2 from the second
                ' schedule check. Because the list sorts by item text, tiles sharing an id end up
                ' next to each other.
                Do While rst_part.EOF = False

                    ' Partitions for which cuenta_deshabilitada returns True get no tile and no
                    ' further queries.
                    If cuenta_deshabilitada(rst_part.Fields("cuenta_mst").Value.ToString) = False Then

                        ' Aperturas: an open tile when the apertura table has a positive value for
                        ' this account and partition number, followed by the closing-tolerance
                        ' check on the horario row.
                        If CheckBox1.Checked = True Then
                            rst_apertura = New ADODB.Recordset
                            ' Account and partition number are matched as quoted text, so both
                            ' pass through sql_txt.
                            rst_apertura.Open("select cuenta_mst, num_part, apertura from apertura where cuenta_mst = '" & sql_txt(rst_part.Fields("cuenta_mst").Value.ToString) & "' and num_part = '" & sql_txt(rst_part.Fields("num_part").Value.ToString) & "' and apertura > 0", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                            ' Only whether a row exists matters; its values are not read.
                            If rst_apertura.EOF = False Then

                                ' Items.Add(text, imageIndex): the item text is the partition id,
                                ' which ListView1_MouseClick reads back with Val.
                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                    ' The number given to SubItems.Add is only the starting text
                                    ' and is overwritten at once by .Text; what counts is the
                                    ' order of the calls. SubItems(0) is the item text, so these
                                    ' become SubItems(1) account, SubItems(2) account name,
                                    ' SubItems(3) partition number and SubItems(4) partition name.
                                    ' ListView1_DoubleClick reads SubItems(1) and SubItems(3), so
                                    ' every tile built in this method must keep this order.
                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                End With

                            End If
                            ' Setting the field to Nothing after Close keeps the catch block from
                            ' touching a recordset that is already closed.
                            rst_apertura.Close()
                            rst_apertura = Nothing

                            ' The horario query runs whenever the Aperturas box is checked,
                            ' whether or not the apertura query found a row. A partition with no
                            ' opening row can therefore still get a schedule tile here.
                            rst_horario_p = New ADODB.Recordset
                            ' One horario row per account and partition number is expected; only
                            ' the first row returned is read.
                            rst_horario_p.Open("select cuenta_mst,num_part,ret_cie_activo,ret_cie_lun,apertura,cierre,nom_cuenta,particion,ret_cie_mar,ret_cie_mie,ret_cie_jue,ret_cie_vie,ret_cie_sab,ret_cie_dom from horario where cuenta_mst = '" & sql_txt(rst_part.Fields("cuenta_mst").Value.ToString) & "' and num_part = '" & sql_txt(rst_part.Fields("num_part").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                            ' No horario row, or ret_cie_activo not True, adds no schedule tile
                            ' for this partition.
                            If Not (rst_horario_p.EOF) Then

                                ' The field's text must be exactly "True", which is what a Boolean
                                ' value gives; a numeric 1 or -1, or "true" in other casing, skips
                                ' the schedule check and adds no tile.
                                If rst_horario_p.Fields("ret_cie_activo").Value.ToString = "True" Then

                                    ' The branch for the current day sets all three values before
                                    ' they are used, so these defaults are never read.
                                    Dim hora_ret_cie As Date = Nothing
                                    Dim aper_1 As Integer = Nothing
                                    Dim cier_1 As Integer = Nothing
                                    Dim dte As Date
                                    dte = Now
                                    dte = dte.ToUniversalTime
                                    FormatDateTime(dte.ToLocalTime, DateFormat.ShortTime)

                                    ' Weekday with FirstDayOfWeek.Monday gives 1 for Monday
                                    ' through 7 for Sunday, so exactly one of the seven branches
                                    ' below runs and picks that day's ret_cie_ column. The day is
                                    ' read from the clock for each partition, so a refresh that
                                    ' runs across midnight can use different days for different
                                    ' partitions.
                                    Dim a As Integer = Weekday(Now, FirstDayOfWeek.Monday)

                                    ' The other six day branches repeat these steps and differ
                                    ' only in the ret_cie_ column they read.
                                    If a = 1 Then 'DIA LUNES

                                        ' Null and the exact text "00:00:00" both give midnight,
                                        ' which sin_apertura_ret_cierr treats as no tolerance. And
                                        ' evaluates both sides; that does no harm here because a
                                        ' null's ToString is empty.
                                        If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_lun").Value)) And CStr(rst_horario_p.Fields("ret_cie_lun").Value.ToString) <> "00:00:00") Then
                                            ' Round-tripping through the short time format drops
                                            ' the seconds and keeps a time of day only: a stored
                                            ' 00:45:30 becomes 00:45. A value under one minute,
                                            ' such as 00:00:40, becomes midnight and so switches
                                            ' the check off just like an empty one.
                                            hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_lun").Value.ToString), DateFormat.ShortTime))
                                        Else
                                            ' CDate of a time-only string gives a Date whose day
                                            ' part is the Visual Basic zero date and whose time is
                                            ' midnight. That is the value a missing tolerance is
                                            ' compared with later.
                                            hora_ret_cie = CDate("00:00:00")
                                        End If

                                        ' apertura and cierre are not kept per day: every branch
                                        ' reads the same two columns and only the tolerance column
                                        ' changes. Null or empty becomes 0, which makes
                                        ' sin_apertura_ret_cierr return False. Text that is not a
                                        ' number makes CInt throw, which ends the whole refresh in
                                        ' the catch block at the end of this method.
                                        If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                            ' A stored 1 gives 1, the only value that lets
                                            ' sin_apertura_ret_cierr go on to query. CInt also
                                            ' accepts text such as "1.0". A number too large for
                                            ' Integer throws OverflowException, which ends the
                                            ' refresh like any other error.
                                            aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                        Else
                                            ' The literal "0" parses to 0, so a missing schedule
                                            ' flag stops sin_apertura_ret_cierr before it opens
                                            ' any recordset.
                                            aper_1 = CInt("0")
                                        End If

                                        ' Read the same way as apertura; null or empty becomes 0.
                                        If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                            cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                        Else
                                            cier_1 = CInt("0")
                                        End If

                                        ' True means the partition is open and past its closing
                                        ' time plus today's tolerance; a closing row, a zero
                                        ' tolerance or any error inside the call gives False.
                                        If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                            ' Image 2: open and past the closing time plus
                                            ' tolerance.
                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        Else

                                            ' Image 0 for every other outcome, so with an active
                                            ' schedule the partition gets a tile here whether it
                                            ' is open or not.
                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        End If

                                    End If

                                    ' Tuesday: the Monday steps with ret_cie_mar as the tolerance.
                                    If a = 2 Then 'DIA MARTES

                                        ' CDate reads the tolerance text with the current
                                        ' culture's rules. A value that cannot be read as a time,
                                        ' such as plain letters, throws, and the whole refresh
                                        ' ends in the catch block.
                                        If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_mar").Value)) And CStr(rst_horario_p.Fields("ret_cie_mar").Value.ToString) <> "00:00:00") Then
                                            hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_mar").Value.ToString), DateFormat.ShortTime))
                                        Else
                                            hora_ret_cie = CDate("00:00:00")
                                        End If

                                        ' This apertura is the schedule column of the horario row,
                                        ' not the apertura table queried above. Only this column
                                        ' decides whether the lateness check runs.
                                        If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                            aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                        Else
                                            aper_1 = CInt("0")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                            cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                        Else
                                            cier_1 = CInt("0")
                                        End If

                                        ' Tuesday, with ret_cie_mar 00:30:00 and an opening row
                                        ' whose hora is 22:00: SumarHoras receives 22:00 and
                                        ' 00:30, and the tile turns red once the current minute is
                                        ' later than the time it returns.
                                        If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With
                                        Else

                                            ' Green here also covers a partition whose schedule is
                                            ' active but which has no opening row at all, because
                                            ' sin_apertura_ret_cierr returns False when that query
                                            ' is empty.
                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        End If

                                    End If

                                    ' Weekday gives 3 for Wednesday when Monday is passed as the
                                    ' first day; this branch reads ret_cie_mie and leaves every
                                    ' other ret_cie_ column unread.
                                    If a = 3 Then 'DIA MIERCOLES

                                        ' IsDBNull is tested on the raw field value before
                                        ' ToString, because after ToString a null would already be
                                        ' an empty string.
                                        If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_mie").Value)) And CStr(rst_horario_p.Fields("ret_cie_mie").Value.ToString) <> "00:00:00") Then
                                            hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_mie").Value.ToString), DateFormat.ShortTime))
                                        Else
                                            hora_ret_cie = CDate("00:00:00")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                            aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                        Else
                                            aper_1 = CInt("0")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                            cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                        Else
                                            cier_1 = CInt("0")
                                        End If

                                        ' If the opening row's hora is 17:00 and ret_cie_mie is
                                        ' 01:00, a Wednesday refresh at 18:05 gives a red tile,
                                        ' provided SumarHoras adds the two into 18:00. At 18:00
                                        ' exactly the tile stays green, because the comparison is
                                        ' strict.
                                        If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        Else
                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        End If

                                    End If

                                    ' Thursday is 4. A null ret_cie_jue becomes midnight, so
                                    ' sin_apertura_ret_cierr returns False before any query and
                                    ' the tile is green whatever the opening time.
                                    If a = 4 Then 'DIA JUEVES

                                        If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_jue").Value)) And CStr(rst_horario_p.Fields("ret_cie_jue").Value.ToString) <> "00:00:00") Then
                                            hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_jue").Value.ToString), DateFormat.ShortTime))
                                        Else
                                            hora_ret_cie = CDate("00:00:00")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                            aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                        Else
                                            aper_1 = CInt("0")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                            cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                        Else
                                            cier_1 = CInt("0")
                                        End If

                                        ' Each call can open up to two more recordsets, on
                                        ' apertura and cierre, while rst_horario_p is still open.
                                        ' A slow connection therefore slows every schedule tile,
                                        ' not only the red ones.
                                        If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        Else
                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        End If

                                    End If

                                    ' Friday is 5 and reads ret_cie_vie; like every day branch it
                                    ' sets hora_ret_cie, aper_1 and cier_1 before the call.
                                    If a = 5 Then 'DIA VIERNES

                                        If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_vie").Value)) And CStr(rst_horario_p.Fields("ret_cie_vie").Value.ToString) <> "00:00:00") Then
                                            ' FormatDateTime with ShortTime writes hours and
                                            ' minutes in the machine's short time pattern, and
                                            ' CDate reads that text back under the same culture.
                                            ' The round trip therefore works on the machine
                                            ' running it whatever that pattern is.
                                            hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_vie").Value.ToString), DateFormat.ShortTime))
                                        Else
                                            hora_ret_cie = CDate("00:00:00")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                            aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                        Else
                                            aper_1 = CInt("0")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                            cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                        Else
                                            cier_1 = CInt("0")
                                        End If

                                        If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                            ' Image 2 is added by id text just like the other
                                            ' tiles, so a right-click on a red tile looks up the
                                            ' same particiones row as the green tile of that
                                            ' partition.
                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        Else
                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        End If

                                    End If

                                    ' Saturday is 6. A stored ret_cie_sab of 00:15:20 becomes
                                    ' 00:15 here, and a late check on Saturday then allows fifteen
                                    ' minutes after the opening row's hora.
                                    If a = 6 Then 'DIA SABADO

                                        If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_sab").Value)) And CStr(rst_horario_p.Fields("ret_cie_sab").Value.ToString) <> "00:00:00") Then
                                            hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_sab").Value.ToString), DateFormat.ShortTime))
                                        Else
                                            hora_ret_cie = CDate("00:00:00")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                            aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                        Else
                                            aper_1 = CInt("0")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                            cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                        Else
                                            cier_1 = CInt("0")
                                        End If

                                        If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        Else
                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        End If

                                    End If

                                    ' Sunday is 7 rather than 1 only because FirstDayOfWeek.Monday
                                    ' is passed. With Sunday as the first day, the Monday branch
                                    ' would run on Sundays and read ret_cie_lun.
                                    If a = 7 Then 'DIA DOMINGO

                                        If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_dom").Value)) And CStr(rst_horario_p.Fields("ret_cie_dom").Value.ToString) <> "00:00:00") Then
                                            hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_dom").Value.ToString), DateFormat.ShortTime))
                                        Else
                                            hora_ret_cie = CDate("00:00:00")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                            aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                        Else
                                            aper_1 = CInt("0")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                            cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                        Else
                                            cier_1 = CInt("0")
                                        End If

                                        ' The first argument is horario's cuenta_mst.
                                        ' sin_apertura_ret_cierr quotes it itself through sql_txt,
                                        ' so the raw text is passed here.
                                        If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        Else
                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        End If

                                    End If

                                End If

                            End If
                            ' Closed on both paths, whether or not a row was found.
                            rst_horario_p.Close()
                            rst_horario_p = Nothing

                        End If

                        ' Cierres: a closed tile, image 1, when the cierre table has a positive
                        ' value for this account and partition number. It is added independently
                        ' of the Aperturas tiles, so a partition with rows in both tables shows
                        ' more than one tile.
                        If CheckBox2.Checked = True Then
                            rst_cierre = New ADODB.Recordset
                            ' cierre > 0 here differs from cierre = '1', the test
                            ' sin_apertura_ret_cierr uses. A stored cierre of 2 gives a closed
                            ' tile here but does not stop the lateness check there.
                            rst_cierre.Open("select cuenta_mst, num_part, cierre from cierre where cuenta_mst = '" & sql_txt(rst_part.Fields("cuenta_mst").Value.ToString) & "' and num_part = '" & sql_txt(rst_part.Fields("num_part").Value.ToString) & "' and cierre > 0", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                            If rst_cierre.EOF = False Then

                                ' Same subitem order as every other tile, so a double-click on a
                                ' closed tile finds the same account and partition number.
                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 1)
                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                End With

                            End If
                            rst_cierre.Close()
                            rst_cierre = Nothing

                        End If

                        ' Tolerancia de Cierres: the same schedule check as under Aperturas, run
                        ' on a fresh horario query. With both boxes checked a partition with an
                        ' active schedule gets two schedule tiles.
                        If CheckBox3.Checked = True Then

                            ' A new query rather than a reused one, because the Aperturas block
                            ' closed its horario recordset and may not have run at all.
                            rst_horario_p = New ADODB.Recordset
                            rst_horario_p.Open("select cuenta_mst,num_part,ret_cie_activo,ret_cie_lun,apertura,cierre,nom_cuenta,particion,ret_cie_mar,ret_cie_mie,ret_cie_jue,ret_cie_vie,ret_cie_sab,ret_cie_dom from horario where cuenta_mst = '" & sql_txt(rst_part.Fields("cuenta_mst").Value.ToString) & "' and num_part = '" & sql_txt(rst_part.Fields("num_part").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                            ' An account and partition pair with no horario row gets nothing from
                            ' this check, even with the box checked.
                            If Not (rst_horario_p.EOF) Then

                                ' With ret_cie_activo not "True", the Tolerancia box adds no tile
                                ' for this partition at all, unlike the Cierres box, which depends
                                ' only on the cierre table.
                                If rst_horario_p.Fields("ret_cie_activo").Value.ToString = "True" Then

                                    Dim hora_ret_cie As Date = Nothing
                                    Dim aper_1 As Integer = Nothing
                                    Dim cier_1 As Integer = Nothing
                                    Dim dte As Date
                                    dte = Now
                                    dte = dte.ToUniversalTime
                                    FormatDateTime(dte.ToLocalTime, DateFormat.ShortTime)

                                    ' The day is read again here, so the Aperturas and Tolerancia
                                    ' checks of one partition can use different days when midnight
                                    ' passes between them.
                                    Dim a As Integer = Weekday(Now, FirstDayOfWeek.Monday)

                                    ' Same weekday branches as under Aperturas, one per day from
                                    ' Monday (1) to Sunday (7).
                                    If a = 1 Then 'DIA LUNES

                                        If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_lun").Value)) And CStr(rst_horario_p.Fields("ret_cie_lun").Value.ToString) <> "00:00:00") Then
                                            hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_lun").Value.ToString), DateFormat.ShortTime))
                                        Else
                                            hora_ret_cie = CDate("00:00:00")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                            aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                        Else
                                            aper_1 = CInt("0")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                            cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                        Else
                                            cier_1 = CInt("0")
                                        End If

                                        ' sin_apertura_ret_cierr reads the clock on each call, so
                                        ' this tile and the Aperturas schedule tile of the same
                                        ' partition can differ when a minute boundary passes
                                        ' between the two calls.
                                        If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        Else

                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        End If

                                    End If

                                    ' Tuesday is 2 and reads ret_cie_mar; only the tolerance
                                    ' column changes between day branches, so a fix to one branch
                                    ' must be copied to all seven here and to the three other
                                    ' copies.
                                    If a = 2 Then 'DIA MARTES

                                        If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_mar").Value)) And CStr(rst_horario_p.Fields("ret_cie_mar").Value.ToString) <> "00:00:00") Then
                                            hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_mar").Value.ToString), DateFormat.ShortTime))
                                        Else
                                            hora_ret_cie = CDate("00:00:00")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                            aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                        Else
                                            aper_1 = CInt("0")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                            cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                        Else
                                            cier_1 = CInt("0")
                                        End If

                                        If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        Else

                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        End If

                                    End If

                                    ' Wednesday is 3. A stored ret_cie_mie of "00:00:00" skips the
                                    ' CDate round trip and goes straight to midnight, which also
                                    ' keeps a badly formatted zero from throwing.
                                    If a = 3 Then 'DIA MIERCOLES

                                        If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_mie").Value)) And CStr(rst_horario_p.Fields("ret_cie_mie").Value.ToString) <> "00:00:00") Then
                                            hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_mie").Value.ToString), DateFormat.ShortTime))
                                        Else
                                            hora_ret_cie = CDate("00:00:00")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                            aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                        Else
                                            aper_1 = CInt("0")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                            cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                        Else
                                            cier_1 = CInt("0")
                                        End If

                                        ' Strict comparison: if SumarHoras gives 20:10, a refresh
                                        ' at 20:10 is green and one at 20:11 is red. With
                                        ' 20-second ticks, the change shows within one tick of the
                                        ' minute turning.
                                        If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        Else
                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        End If

                                    End If

                                    ' Thursday is 4. A non-numeric apertura in the horario row
                                    ' makes CInt throw in this branch, and the catch ends the
                                    ' refresh with no further tiles for any later partition.
                                    If a = 4 Then 'DIA JUEVES

                                        If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_jue").Value)) And CStr(rst_horario_p.Fields("ret_cie_jue").Value.ToString) <> "00:00:00") Then
                                            hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_jue").Value.ToString), DateFormat.ShortTime))
                                        Else
                                            hora_ret_cie = CDate("00:00:00")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                            aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                        Else
                                            aper_1 = CInt("0")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                            cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                        Else
                                            cier_1 = CInt("0")
                                        End If

                                        If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                            ' Red under the Tolerancia box for the same reason as
                                            ' under Aperturas. With both boxes checked, a late
                                            ' partition shows two image 2 tiles.
                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        Else
                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        End If

                                    End If

                                    ' Friday is 5 and reads ret_cie_vie. The apertura and cierre
                                    ' columns read below are the same for all seven days.
                                    If a = 5 Then 'DIA VIERNES

                                        If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_vie").Value)) And CStr(rst_horario_p.Fields("ret_cie_vie").Value.ToString) <> "00:00:00") Then
                                            hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_vie").Value.ToString), DateFormat.ShortTime))
                                        Else
                                            hora_ret_cie = CDate("00:00:00")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                            aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                        Else
                                            aper_1 = CInt("0")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                            cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                        Else
                                            cier_1 = CInt("0")
                                        End If

                                        ' hora_ret_cie here is the Friday tolerance read just
                                        ' above. Values left from another branch cannot reach this
                                        ' call, because each branch assigns all three before using
                                        ' them.
                                        If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        Else
                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        End If

                                    End If

                                    ' Saturday is 6. A ret_cie_sab under one minute, such as
                                    ' 00:00:30, becomes midnight in the round trip and gives a
                                    ' green tile however late the partition is.
                                    If a = 6 Then 'DIA SABADO

                                        If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_sab").Value)) And CStr(rst_horario_p.Fields("ret_cie_sab").Value.ToString) <> "00:00:00") Then
                                            hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_sab").Value.ToString), DateFormat.ShortTime))
                                        Else
                                            hora_ret_cie = CDate("00:00:00")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                            aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                        Else
                                            aper_1 = CInt("0")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                            cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                        Else
                                            cier_1 = CInt("0")
                                        End If

                                        ' A False result also comes back when the apertura table
                                        ' has no row with apertura = '1', so a partition whose
                                        ' opening row holds some other positive value stays green
                                        ' here.
                                        If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        Else

                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        End If

                                    End If

                                    ' Sunday is 7 when FirstDayOfWeek.Monday is passed; the seven
                                    ' branches together cover 1 to 7 with no gap.
                                    If a = 7 Then 'DIA DOMINGO

                                        If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_dom").Value)) And CStr(rst_horario_p.Fields("ret_cie_dom").Value.ToString) <> "00:00:00") Then
                                            hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_dom").Value.ToString), DateFormat.ShortTime))
                                        Else
                                            hora_ret_cie = CDate("00:00:00")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                            aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                        Else
                                            aper_1 = CInt("0")
                                        End If

                                        If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                            cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                        Else
                                            cier_1 = CInt("0")
                                        End If

                                        If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        Else
                                            With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                            End With

                                        End If

                                    End If

                                End If

                            End If

                            ' Closed on every path through this block before the next partition,
                            ' so at most one horario recordset is open at a time.
                            rst_horario_p.Close()
                            rst_horario_p = Nothing

                        End If

                    End If

                    ' Reached for every row, disabled accounts included; an error before it leaves
                    ' the loop through the catch block.
                    rst_part.MoveNext()
                Loop

                ' The list now holds every tile of this pass; nothing else in act_lv1 changes it
                ' after this point.
                rst_part.Close()
                rst_part = Nothing

            Else

                '********************** EN CASO DE TENER SELECCIONADO UN GRUPO
                rst_grp = New ADODB.Recordset
                ' Accounts are found by group name through grupos1. An account listed more than
                ' once for the group, or under two groups that share the name, is walked more than
                ' once and its tiles repeat.
                rst_grp.Open("select grupos1.cuenta_mst,grupos1.id_grupo,grupos.id, grupos.nombre  from grupos1, grupos  where grupos.nombre = '" & sql_txt(ComboBox1.Text) & "' and grupos.id = grupos1.id_grupo", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                ' Each account in the group costs one particiones query on top of the
                ' per-partition queries counted in the summary of act_lv1.
                Do While (rst_grp.EOF = False)

                    ' Reassigned once per account; the previous recordset was closed and set to
                    ' Nothing at the end of the inner loop, so none is left open when the next one
                    ' opens.
                    rst_part = New ADODB.Recordset
                    ' Partitions of one account at a time; the per-partition checks below match
                    ' the all-partitions branch.
                    rst_part.Open("select cuenta_mst, nom_cuenta, num_part, particion,id from particiones where cuenta_mst = '" & sql_txt(rst_grp.Fields("cuenta_mst").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    Do While rst_part.EOF = False

                        ' Every partition in this inner loop belongs to the same account, yet the
                        ' disabled test is still made once per partition, so the answer is asked
                        ' for repeatedly.
                        If cuenta_deshabilitada(rst_part.Fields("cuenta_mst").Value.ToString) = False Then

                            ' Same open tile and schedule check as in the all-partitions branch.
                            If CheckBox1.Checked = True Then
                                rst_apertura = New ADODB.Recordset
                                ' Same apertura > 0 test as in the all-partitions branch, so a
                                ' group view shows the same open tiles as the full view for the
                                ' accounts in the group.
                                rst_apertura.Open("select cuenta_mst, num_part, apertura from apertura where cuenta_mst = '" & sql_txt(rst_part.Fields("cuenta_mst").Value.ToString) & "' and num_part = '" & sql_txt(rst_part.Fields("num_part").Value.ToString) & "' and apertura > 0", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                If rst_apertura.EOF = False Then

                                    With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                        .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                        .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                        .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                        .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                    End With
                                End If

                                rst_apertura.Close()
                                rst_apertura = Nothing

                                ' Besides rst_grp and rst_part, only one of this method's
                                ' per-partition recordsets is open at a time, though
                                ' sin_apertura_ret_cierr opens its own while this one is open.
                                rst_horario_p = New ADODB.Recordset
                                rst_horario_p.Open("select cuenta_mst,num_part,ret_cie_activo,ret_cie_lun,apertura,cierre,nom_cuenta,particion,ret_cie_mar,ret_cie_mie,ret_cie_jue,ret_cie_vie,ret_cie_sab,ret_cie_dom from horario where cuenta_mst = '" & sql_txt(rst_part.Fields("cuenta_mst").Value.ToString) & "' and num_part = '" & sql_txt(rst_part.Fields("num_part").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                If Not (rst_horario_p.EOF) Then

                                    If rst_horario_p.Fields("ret_cie_activo").Value.ToString = "True" Then

                                        Dim hora_ret_cie As Date = Nothing
                                        Dim aper_1 As Integer = Nothing
                                        Dim cier_1 As Integer = Nothing
                                        Dim dte As Date
                                        dte = Now
                                        dte = dte.ToUniversalTime
                                        FormatDateTime(dte.ToLocalTime, DateFormat.ShortTime)

                                        Dim a As Integer = Weekday(Now, FirstDayOfWeek.Monday)

                                        ' Same day branches as in the all-partitions branch.
                                        If a = 1 Then 'DIA LUNES

                                            If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_lun").Value)) And CStr(rst_horario_p.Fields("ret_cie_lun").Value.ToString) <> "00:00:00") Then
                                                hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_lun").Value.ToString), DateFormat.ShortTime))
                                            Else
                                                hora_ret_cie = CDate("00:00:00")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                                aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                            Else
                                                aper_1 = CInt("0")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                                cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                            Else
                                                cier_1 = CInt("0")
                                            End If

                                            ' The call and the two tiles below match the Monday
                                            ' block of the all-partitions branch; only the
                                            ' surrounding loop differs.
                                            If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            Else
                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            End If

                                        End If

                                        ' Tuesday is 2 and reads ret_cie_mar. A change to the
                                        ' tolerance handling must be made in all four copies of
                                        ' the day branches in this method.
                                        If a = 2 Then 'DIA MARTES

                                            If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_mar").Value)) And CStr(rst_horario_p.Fields("ret_cie_mar").Value.ToString) <> "00:00:00") Then
                                                hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_mar").Value.ToString), DateFormat.ShortTime))
                                            Else
                                                hora_ret_cie = CDate("00:00:00")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                                aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                            Else
                                                aper_1 = CInt("0")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                                cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                            Else
                                                cier_1 = CInt("0")
                                            End If

                                            ' Tuesday's result decides red or green the same way
                                            ' as in the all-partitions branch; the group filter
                                            ' does not change the lateness rule.
                                            If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With
                                            Else

                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            End If

                                        End If

                                        ' Wednesday is 3. If ret_cie_mie holds text CDate cannot
                                        ' read, the refresh stops here, and the partitions of
                                        ' later accounts in the group get no tiles this pass.
                                        If a = 3 Then 'DIA MIERCOLES

                                            If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_mie").Value)) And CStr(rst_horario_p.Fields("ret_cie_mie").Value.ToString) <> "00:00:00") Then
                                                hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_mie").Value.ToString), DateFormat.ShortTime))
                                            Else
                                                hora_ret_cie = CDate("00:00:00")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                                aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                            Else
                                                aper_1 = CInt("0")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                                cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                            Else
                                                cier_1 = CInt("0")
                                            End If

                                            If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            Else
                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            End If

                                        End If

                                        ' Thursday is 4 and reads ret_cie_jue; the horario row was
                                        ' fetched by account and partition number, so an account
                                        ' with two horario rows for one partition uses only the
                                        ' first returned.
                                        If a = 4 Then 'DIA JUEVES

                                            If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_jue").Value)) And CStr(rst_horario_p.Fields("ret_cie_jue").Value.ToString) <> "00:00:00") Then
                                                hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_jue").Value.ToString), DateFormat.ShortTime))
                                            Else
                                                hora_ret_cie = CDate("00:00:00")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                                aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                            Else
                                                aper_1 = CInt("0")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                                cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                            Else
                                                cier_1 = CInt("0")
                                            End If

                                            If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            Else
                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            End If

                                        End If

                                        ' Friday is 5. A null apertura in the horario row gives 0,
                                        ' and the tile is green without any query on the apertura
                                        ' table.
                                        If a = 5 Then 'DIA VIERNES

                                            If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_vie").Value)) And CStr(rst_horario_p.Fields("ret_cie_vie").Value.ToString) <> "00:00:00") Then
                                                hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_vie").Value.ToString), DateFormat.ShortTime))
                                            Else
                                                hora_ret_cie = CDate("00:00:00")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                                aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                            Else
                                                aper_1 = CInt("0")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                                cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                            Else
                                                cier_1 = CInt("0")
                                            End If

                                            If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            Else
                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            End If

                                        End If

                                        ' Saturday is 6 and reads ret_cie_sab; the short-time
                                        ' round trip works to the minute, so 00:20:59 allows
                                        ' twenty minutes.
                                        If a = 6 Then 'DIA SABADO

                                            If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_sab").Value)) And CStr(rst_horario_p.Fields("ret_cie_sab").Value.ToString) <> "00:00:00") Then
                                                hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_sab").Value.ToString), DateFormat.ShortTime))
                                            Else
                                                hora_ret_cie = CDate("00:00:00")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                                aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                            Else
                                                aper_1 = CInt("0")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                                cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                            Else
                                                cier_1 = CInt("0")
                                            End If

                                            If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            Else
                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            End If

                                        End If

                                        ' Sunday is 7 and reads ret_cie_dom; on a machine whose
                                        ' clock crosses midnight during the loop, a later account
                                        ' can already get the Monday branch.
                                        If a = 7 Then 'DIA DOMINGO

                                            If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_dom").Value)) And CStr(rst_horario_p.Fields("ret_cie_dom").Value.ToString) <> "00:00:00") Then
                                                hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_dom").Value.ToString), DateFormat.ShortTime))
                                            Else
                                                hora_ret_cie = CDate("00:00:00")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                                aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                            Else
                                                aper_1 = CInt("0")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                                cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                            Else
                                                cier_1 = CInt("0")
                                            End If

                                            If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            Else
                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            End If

                                        End If

                                    End If

                                End If

                                ' Closed even when no horario row matched, since the Open
                                ' succeeded either way.
                                rst_horario_p.Close()
                                rst_horario_p = Nothing

                            End If

                            ' Same closed-tile check as in the all-partitions branch.
                            If CheckBox2.Checked = True Then
                                rst_cierre = New ADODB.Recordset
                                ' The cierre > 0 test is the same as in the all-partitions branch,
                                ' so a closed tile here does not by itself stop a red tile from
                                ' the schedule checks.
                                rst_cierre.Open("select cuenta_mst, num_part, cierre from cierre where cuenta_mst = '" & sql_txt(rst_part.Fields("cuenta_mst").Value.ToString) & "' and num_part = '" & sql_txt(rst_part.Fields("num_part").Value.ToString) & "' and cierre > 0", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                If rst_cierre.EOF = False Then

                                    ' Image 1 carries the same id text and subitems as the other
                                    ' tiles, so all tiles of one partition sort together and open
                                    ' the same history.
                                    With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 1)
                                        .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                        .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                        .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                        .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                    End With
                                End If
                                rst_cierre.Close()
                                rst_cierre = Nothing

                            End If

                            ' Same second schedule check as in the all-partitions branch.
                            If CheckBox3.Checked = True Then

                                ' Reopened for the Tolerancia box for the same reason as in the
                                ' all-partitions branch: the Aperturas recordset is already
                                ' closed.
                                rst_horario_p = New ADODB.Recordset
                                rst_horario_p.Open("select cuenta_mst,num_part,ret_cie_activo,ret_cie_lun,apertura,cierre,nom_cuenta,particion,ret_cie_mar,ret_cie_mie,ret_cie_jue,ret_cie_vie,ret_cie_sab,ret_cie_dom from horario where cuenta_mst = '" & sql_txt(rst_part.Fields("cuenta_mst").Value.ToString) & "' and num_part = '" & sql_txt(rst_part.Fields("num_part").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                If Not (rst_horario_p.EOF) Then

                                    ' A partition whose schedule is inactive adds no tile through
                                    ' this box, even inside the selected group.
                                    If rst_horario_p.Fields("ret_cie_activo").Value.ToString = "True" Then

                                        Dim hora_ret_cie As Date = Nothing
                                        Dim aper_1 As Integer = Nothing
                                        Dim cier_1 As Integer = Nothing
                                        Dim dte As Date
                                        dte = Now
                                        dte = dte.ToUniversalTime
                                        FormatDateTime(dte.ToLocalTime, DateFormat.ShortTime)

                                        ' Read once more for this check, so this branch follows
                                        ' the clock, not the day used by the Aperturas check above
                                        ' it.
                                        Dim a As Integer = Weekday(Now, FirstDayOfWeek.Monday)

                                        ' Same day branches as under Aperturas in this group
                                        ' branch.
                                        If a = 1 Then 'DIA LUNES

                                            If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_lun").Value)) And CStr(rst_horario_p.Fields("ret_cie_lun").Value.ToString) <> "00:00:00") Then
                                                hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_lun").Value.ToString), DateFormat.ShortTime))
                                            Else
                                                hora_ret_cie = CDate("00:00:00")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                                aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                            Else
                                                aper_1 = CInt("0")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                                cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                            Else
                                                cier_1 = CInt("0")
                                            End If

                                            If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            Else

                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            End If

                                        End If

                                        ' Tuesday is 2; from here on, each branch below repeats
                                        ' the Monday steps with its own ret_cie_ column.
                                        If a = 2 Then 'DIA MARTES

                                            If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_mar").Value)) And CStr(rst_horario_p.Fields("ret_cie_mar").Value.ToString) <> "00:00:00") Then
                                                hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_mar").Value.ToString), DateFormat.ShortTime))
                                            Else
                                                hora_ret_cie = CDate("00:00:00")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                                aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                            Else
                                                aper_1 = CInt("0")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                                cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                            Else
                                                cier_1 = CInt("0")
                                            End If

                                            If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            Else

                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            End If

                                        End If

                                        ' Wednesday is 3 and reads ret_cie_mie.
                                        If a = 3 Then 'DIA MIERCOLES

                                            If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_mie").Value)) And CStr(rst_horario_p.Fields("ret_cie_mie").Value.ToString) <> "00:00:00") Then
                                                hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_mie").Value.ToString), DateFormat.ShortTime))
                                            Else
                                                hora_ret_cie = CDate("00:00:00")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                                aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                            Else
                                                aper_1 = CInt("0")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                                cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                            Else
                                                cier_1 = CInt("0")
                                            End If

                                            ' The lateness rule is the one in
                                            ' sin_apertura_ret_cierr: schedule apertura 1, a
                                            ' tolerance other than midnight, an opening row with
                                            ' apertura = '1', no closing row with cierre = '1',
                                            ' and the current minute past SumarHoras of hora and
                                            ' tolerance.
                                            If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            Else
                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            End If

                                        End If

                                        ' Thursday is 4 and reads ret_cie_jue.
                                        If a = 4 Then 'DIA JUEVES

                                            If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_jue").Value)) And CStr(rst_horario_p.Fields("ret_cie_jue").Value.ToString) <> "00:00:00") Then
                                                hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_jue").Value.ToString), DateFormat.ShortTime))
                                            Else
                                                hora_ret_cie = CDate("00:00:00")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                                aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                            Else
                                                aper_1 = CInt("0")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                                cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                            Else
                                                cier_1 = CInt("0")
                                            End If

                                            If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            Else
                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            End If

                                        End If

                                        ' Friday is 5 and reads ret_cie_vie.
                                        If a = 5 Then 'DIA VIERNES

                                            If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_vie").Value)) And CStr(rst_horario_p.Fields("ret_cie_vie").Value.ToString) <> "00:00:00") Then
                                                hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_vie").Value.ToString), DateFormat.ShortTime))
                                            Else
                                                hora_ret_cie = CDate("00:00:00")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                                aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                            Else
                                                aper_1 = CInt("0")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                                cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                            Else
                                                cier_1 = CInt("0")
                                            End If

                                            If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            Else
                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            End If

                                        End If

                                        ' Saturday is 6 and reads ret_cie_sab.
                                        If a = 6 Then 'DIA SABADO

                                            If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_sab").Value)) And CStr(rst_horario_p.Fields("ret_cie_sab").Value.ToString) <> "00:00:00") Then
                                                hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_sab").Value.ToString), DateFormat.ShortTime))
                                            Else
                                                hora_ret_cie = CDate("00:00:00")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                                aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                            Else
                                                aper_1 = CInt("0")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                                cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                            Else
                                                cier_1 = CInt("0")
                                            End If

                                            If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            Else
                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            End If

                                        End If

                                        ' Sunday is 7 and reads ret_cie_dom, the last of the seven
                                        ' branches.
                                        If a = 7 Then 'DIA DOMINGO

                                            If (Not (IsDBNull(rst_horario_p.Fields("ret_cie_dom").Value)) And CStr(rst_horario_p.Fields("ret_cie_dom").Value.ToString) <> "00:00:00") Then
                                                hora_ret_cie = CDate(FormatDateTime(CDate(rst_horario_p.Fields("ret_cie_dom").Value.ToString), DateFormat.ShortTime))
                                            Else
                                                hora_ret_cie = CDate("00:00:00")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("apertura").Value)) And CStr(rst_horario_p.Fields("apertura").Value.ToString) <> "") Then
                                                aper_1 = CInt(rst_horario_p.Fields("apertura").Value.ToString)
                                            Else
                                                aper_1 = CInt("0")
                                            End If

                                            If (Not (IsDBNull(rst_horario_p.Fields("cierre").Value)) And CStr(rst_horario_p.Fields("cierre").Value.ToString) <> "") Then
                                                cier_1 = CInt(rst_horario_p.Fields("cierre").Value.ToString)
                                            Else
                                                cier_1 = CInt("0")
                                            End If

                                            If sin_apertura_ret_cierr(rst_horario_p.Fields("cuenta_mst").Value.ToString, rst_horario_p.Fields("particion").Value.ToString, rst_horario_p.Fields("nom_cuenta").Value.ToString, rst_horario_p.Fields("num_part").Value.ToString, hora_ret_cie, aper_1, cier_1) = True Then

                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 2)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            Else
                                                With ListView1.Items.Add(rst_part.Fields("id").Value.ToString, 0)
                                                    .SubItems.Add(1).Text = rst_part.Fields("cuenta_mst").Value.ToString
                                                    .SubItems.Add(2).Text = rst_part.Fields("nom_cuenta").Value.ToString
                                                    .SubItems.Add(3).Text = rst_part.Fields("num_part").Value.ToString
                                                    .SubItems.Add(4).Text = rst_part.Fields("particion").Value.ToString
                                                End With

                                            End If

                                        End If

                                    End If

                                End If

                                rst_horario_p.Close()
                                rst_horario_p = Nothing

                            End If

                        End If

                        ' Reached for every partition of the account, disabled ones included.
                        rst_part.MoveNext()
                    Loop

                    ' Closed per account so the next account's partition query starts with a fresh
                    ' recordset.
                    rst_part.Close()
                    rst_part = Nothing

                    ' Moves to the next account only after all its partitions are done and its
                    ' partition recordset is closed.
                    rst_grp.MoveNext()
                Loop

                ' The group recordset is released only after the last account, so it stays open
                ' for the whole group pass.
                rst_grp.Close()
                rst_grp = Nothing

            End If

        Catch ex As Exception
            ' Any error stops the refresh at the current partition; tiles added so far stay on
            ' screen until the next refresh. The group, partition, apertura, cierre and horario
            ' recordsets are closed if still open; a State greater than 0 means open.
            If Not rst_part Is Nothing Then
                If rst_part.State > 0 Then
                    rst_part.Close()
                End If
                rst_part = Nothing
            End If

            ' Only set when the Aperturas box was being processed; on other paths it is already
            ' Nothing and this block does nothing.
            If Not rst_apertura Is Nothing Then
                If rst_apertura.State > 0 Then
                    rst_apertura.Close()
                End If
                rst_apertura = Nothing
            End If

            ' Likewise only non-Nothing if the error came between opening and closing the cierre
            ' query.
            If Not rst_cierre Is Nothing Then
                If rst_cierre.State > 0 Then
                    rst_cierre.Close()
                End If
                rst_cierre = Nothing
            End If

            ' Covers both horario recordsets, since the Aperturas and Tolerancia blocks assign the
            ' same variable.
            If Not rst_horario_p Is Nothing Then
                If rst_horario_p.State > 0 Then
                    rst_horario_p.Close()
                End If
                rst_horario_p = Nothing
            End If

            ' Only used in the group branch; in the all-partitions branch it stays Nothing and is
            ' skipped.
            If Not rst_grp Is Nothing Then
                If rst_grp.State > 0 Then
                    rst_grp.Close()
                End If
                rst_grp = Nothing
            End If

            ' The error is discarded without logging; the next tick starts again from an empty
            ' list.
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when all of these hold: apertura in the schedule is 1, today's tolerance
    ''' is not midnight, the apertura table has a row with apertura = '1' for the account and
    ''' partition number, the cierre table has no row with cierre = '1' for them, and the time
    ''' SumarHoras gives for that row's hora and the tolerance is earlier than the current time.
    ''' Every other case, errors included, gives False.
    ''' </summary>
    Private Function sin_apertura_ret_cierr(ByVal cuenta As String, ByVal particion As String, ByVal nom_cuenta As String, ByVal num_part As String, ByVal hora_ret_cie As Date, ByVal aper_1 As Integer, ByVal cier_1 As Integer) As Boolean
        Dim rstx As New ADODB.Recordset
        Dim hora_ap As Date = Nothing
        Dim hora_cie As Date = Nothing
        Dim hora_act As Date = Nothing
        Dim hora_ret_ap As Date = Nothing
        ' Declared outside the Try so the catch block can close whichever of the two was open when
        ' the error happened.
        Dim rst As ADODB.Recordset
        Dim rst_c As ADODB.Recordset

        Try
            ' Midnight, built with the same round trip the caller uses for the tolerance, so an
            ' unset tolerance compares equal to it.
            hora_ret_ap = CDate(FormatDateTime(CDate("00:00:00"), DateFormat.ShortTime))
            Dim dte As Date
            dte = Now
            dte = dte.ToUniversalTime
            ' The UTC round trip gives local time again; the short time format keeps hours and
            ' minutes only, so 18:30:59 becomes 18:30.
            hora_act = CDate(FormatDateTime(dte.ToLocalTime, DateFormat.ShortTime))

            ' Only a schedule apertura value of exactly 1 turns the lateness check on; 0, which
            ' the caller uses for null or empty, returns False.
            If aper_1 = CDbl("1") Then
                ' A tolerance equal to midnight, whether null, the text 00:00:00 or anything under
                ' one minute, switches the check off.
                If hora_ret_cie <> hora_ret_ap Or IsDBNull(hora_ret_cie) = True Then
                    ' The query runs only when both schedule tests pass, so a partition whose
                    ' schedule apertura is not 1 or whose tolerance is midnight costs no query
                    ' here.
                    rst = New ADODB.Recordset
                    ' This query asks for apertura = '1', while the open tile in act_lv1 asks for
                    ' apertura > 0, so the two can disagree about the same row. With several
                    ' matching rows the first one returned is used; the query has no ORDER BY.
                    rst.Open("select * from apertura where cuenta_mst = '" & sql_txt(cuenta) & "' and num_part = '" & sql_txt(num_part) & "' and apertura = '1'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    ' No opening row with apertura = '1' falls through to close rst and return
                    ' False: a partition that has not opened is never late.
                    If rst.EOF = False Then
                        hora_ap = CDate(FormatDateTime(CDate(rst.Fields("fecha").Value.ToString), DateFormat.ShortDate))
                        ' hora is cut to hours and minutes like the current time, so the
                        ' comparison below works in whole minutes.
                        hora_cie = CDate(FormatDateTime(CDate(rst.Fields("hora").Value.ToString), DateFormat.ShortTime))

                        rst_c = New ADODB.Recordset
                        ' A closing row with cierre = '1' wins over the opening row: the partition
                        ' counts as closed and is never reported late, whatever the times are.
                        rst_c.Open("select * from cierre WHERE cuenta_mst = '" & sql_txt(cuenta) & "' and num_part = '" & sql_txt(num_part) & "' and cierre = '1'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        ' Visual Basic's = binds tighter than Not, so this reads as Not (rst_c.EOF
                        ' = True) and the branch runs when a closing row exists.
                        If Not rst_c.EOF = True Then
                            ' Both recordsets are closed before this early return.
                            rst.Close()
                            rst = Nothing
                            rst_c.Close()
                            rst_c = Nothing
                            Return False
                        End If
                        ' Closed before the time test, so only rst is still open on the remaining
                        ' paths.
                        rst_c.Close()
                        rst_c = Nothing

                        ' Strict comparison on whole minutes: if SumarHoras gives 18:30, the
                        ' partition is first flagged at 18:31. hora_act carries only a time of
                        ' day, so the comparison holds its meaning only while SumarHoras also
                        ' returns a bare time of day.
                        If CDate(SumarHoras(hora_cie, hora_ret_cie)) < hora_act Then
                            rst.Close()
                            rst = Nothing
                            Return True
                        End If
                    End If
                    ' Reached when the opening row exists but the time is not yet past; the
                    ' function then falls through to Return False.
                    rst.Close()
                    rst = Nothing
                End If
            End If
            ' Also reached directly when aper_1 is not 1 or the tolerance is midnight, in which
            ' case no recordset was opened.
            Return False

        Catch ex As Exception
            ' Cleanup has its own Try so a failing Close cannot keep the error from being logged
            ' below.
            Try
                ' rst is still Nothing if the failure came before the first query, for example in
                ' reading the current time; State guards the case where the failure came after
                ' Open.
                If Not rst Is Nothing Then
                    If rst.State > 0 Then
                        rst.Close()
                    End If
                    rst = Nothing
                End If

                If Not rst_c Is Nothing Then
                    If rst_c.State > 0 Then
                        rst_c.Close()
                    End If
                    rst_c = Nothing
                End If

            Catch exs As Exception
                Err.Clear()
            End Try

            Try
                ' errors_log receives the message and this location; a failure of the logging
                ' itself is discarded too. The function then ends without a Return, so Visual
                ' Basic gives False, the default for Boolean, and the caller shows an image 0
                ' tile.
                errors_log(ex.Message, "Frm_State - sin_apertura_ret_cierr")
                Err.Clear()
            Catch exl As Exception
                Err.Clear()
            End Try

            Err.Clear()
        End Try

    End Function

    ''' <summary>
    ''' Each tick rebuilds the whole list on the UI thread. A Windows Forms timer does not start a
    ''' new tick while this handler runs, so refreshes never overlap; a refresh longer than 20
    ''' seconds only delays the next one.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        act_lv1()

    End Sub

    ''' <summary>
    ''' Closing the form raises FormClosed, which stops the refresh timer.
    ''' </summary>
    Private Sub SalirToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opens the event history of the focused tile's partition. The partition is looked up again by
    ''' account and partition number so the dialog gets current names; when the row is gone a
    ''' not-found label takes the place of both names.
    ''' </summary>
    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        ' The guards check SelectedItems, while the lookup below reads FocusedItem; when both
        ' differ, the focused tile's partition is opened.
        If ListView1.Items.Count > 0 Then
            If ListView1.SelectedItems.Count > 0 Then

                ' A local recordset, so this handler does not touch the form-level fields that
                ' act_lv1 and the right-click handler share.
                Dim rstx As New ADODB.Recordset

                ' SubItems(1) is the account and SubItems(3) the partition number, in the order
                ' act_lv1 builds them.
                rstx.Open("select cuenta_mst,num_part,nom_cuenta,particion from particiones where cuenta_mst = '" & sql_txt(ListView1.FocusedItem.SubItems(1).Text) & "' and num_part = '" & sql_txt(ListView1.FocusedItem.SubItems(3).Text) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                ' EOF right after Open means no particiones row matches this account and partition
                ' number; the dialog is still shown, with the account and number taken from the
                ' tile.
                If rstx.EOF = True Then

                    ' idioma equal to "English" gives the English label; any other value gives the
                    ' Spanish one.
                    If idioma = "English" Then
                        ' historia is called with the partition each time, before the dialog is
                        ' shown.
                        frm_dat_ev.historia(ListView1.FocusedItem.SubItems(1).Text, ListView1.FocusedItem.SubItems(3).Text, "NO FOUND", "NO FOUND")
                    Else
                        frm_dat_ev.historia(ListView1.FocusedItem.SubItems(1).Text, ListView1.FocusedItem.SubItems(3).Text, "NO ENCONTRADO", "NO ENCONTRADO")
                    End If

                    ' The dialog is modal. The refresh timer keeps ticking while it is open,
                    ' because ShowDialog pumps this thread's messages, so the tiles can be rebuilt
                    ' underneath; nothing after ShowDialog reads the list.
                    frm_dat_ev.ShowDialog()

                Else
                    frm_dat_ev.historia(ListView1.FocusedItem.SubItems(1).Text, ListView1.FocusedItem.SubItems(3).Text, rstx.Fields("nom_cuenta").Value.ToString, rstx.Fields("particion").Value.ToString)
                    frm_dat_ev.ShowDialog()

                End If

                ' The lookup recordset stays open until the dialog closes. An error in this
                ' handler is not caught here.
                rstx.Close()
                rstx = Nothing

            End If
        End If

    End Sub

    ''' <summary>
    ''' A right-click shows a two-line menu, account with its name and partition number with its
    ''' name, read fresh from particiones by id.
    ''' </summary>
    Private Sub ListView1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseClick
        Try
            ' Only the right button builds and shows the menu; any other click is left to the
            ' ListView's own selection handling.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                If ListView1.Items.Count > 0 Then
                    If ListView1.SelectedItems.Count > 0 Then

                        ' Cleared first so lines from an earlier right-click do not remain.
                        ContextMenuStrip1.Items.Clear()

                        Dim as1 As String
                        Dim as2 As String

                        ' Opened only after the guards pass, so a right-click on an empty list or
                        ' with nothing selected runs no query.
                        rst_part = New ADODB.Recordset

                        ' The id goes into the SQL as a number without quotes. Val reads the
                        ' leading digits of the tile text ("12" gives 12) and gives 0 when there
                        ' are none, so no quote character can reach the query from it.
                        rst_part.Open("select nom_cuenta, cuenta_mst, num_part, particion, id from particiones where id = " & Val(ListView1.FocusedItem.Text), dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        ' If the id has no row, no menu is shown.
                        If rst_part.EOF = False Then

                            With ContextMenuStrip1.Items
                                ' A partition of account 1001 named Tienda with partition number 2
                                ' named Bodega gives the two lines "1001 - Tienda" and "2 -
                                ' Bodega".
                                as1 = rst_part.Fields("cuenta_mst").Value.ToString & " - " & rst_part.Fields("nom_cuenta").Value.ToString
                                as2 = rst_part.Fields("num_part").Value.ToString & " - " & rst_part.Fields("particion").Value.ToString

                                ' Added as plain text entries; no click handler is attached here.
                                .Add(as1)
                                .Add(as2)

                            End With

                            ' e.Location is in ListView1's own coordinates, which Show(control,
                            ' point) maps to the screen, so the menu opens at the mouse pointer.
                            Me.ContextMenuStrip1.Show(ListView1, e.Location)

                        End If
                        ' This is the form-level rst_part that act_lv1 also uses; it is closed and
                        ' set to Nothing before the handler returns.
                        rst_part.Close()
                        rst_part = Nothing

                    End If
                End If
            End If

        Catch ex As Exception
            ' Failures are discarded and the menu is simply not shown.
            Err.Clear()
        End Try

    End Sub

    Private Sub ContextMenuStrip1_Closed(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs) Handles ContextMenuStrip1.Closed
        Me.ContextMenuStrip1.Close()
    End Sub

    ''' <summary>
    ''' Each check box rebuilds the list at once instead of waiting for the next tick. ComboBox1 has
    ''' no change handler in this class, so a new group choice shows from the next tick or check-box
    ''' change.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        ' Calling act_lv1 directly means a check-box change and a tick can rebuild within seconds
        ' of each other; each rebuild starts from a cleared list, so both give the same tiles for
        ' the same data.
        act_lv1()
    End Sub

    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged
        ' Same immediate rebuild when the Cierres box changes, so closed tiles appear or vanish at
        ' once.
        act_lv1()

    End Sub

    Private Sub CheckBox3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox3.CheckedChanged
        ' Same immediate rebuild when the Tolerancia box changes, adding or removing the second
        ' set of schedule tiles.
        act_lv1()

    End Sub

End Class

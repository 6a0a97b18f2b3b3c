' Shows one kind of account data at a time in a single ListView: a customer list, zones, partition
' states, client and partition details, schedules, users, event history, reminders, follow-ups,
' emergency numbers or panel data. Each public loader sets the window title and the columns in
' English or Spanish according to idioma, then clears the list. It then reads rows through ADODB,
' with text values quoted by txt_sql, and fills the items. Some loaders also store a mode number
' in busca_val. The mouse and context-menu handlers read that number to decide whether a click
' dials a phone through marcar_telef, writes a timestamped line into another form's text box, or
' opens frm_client.
Imports JustRemotePhone.RemotePhoneService

''' <summary>
''' One ListView serves every layout, and each loader rebuilds its columns. The click handlers
''' therefore rely on busca_val, not on the columns, to know what is shown. The users check in
''' ListView1_DoubleClick is the exception: it also reads the start of the title.
''' </summary>
Public Class frm_dat_ev
    ''' <summary>
    ''' Language helper whose only use here is the lgj_frm_dat_ev call made by the Activated
    ''' handler.
    ''' </summary>
    Dim lengua As New lenguaje
    Dim db_file, db_file1 As String
    ''' <summary>
    ''' Recordset fields used by datos_part for the client row and the partition row. datos_part
    ''' replaces them with new instances and sets them to Nothing when done, which is why its Catch
    ''' tests for Nothing before reading State.
    ''' </summary>
    Dim rst_cliente As New ADODB.Recordset
    Dim rst_prt As New ADODB.Recordset
    ''' <summary>
    ''' Recordset for recordatorios, which replaces it with a new instance on each call and sets it
    ''' to Nothing afterwards.
    ''' </summary>
    Dim rst_rec As New ADODB.Recordset
    Dim rs_ch As New ADODB.Recordset
    ''' <summary>
    ''' Mode number read by the click handlers. 0 means no action, and the values 1 to 6 each pick a
    ''' dial, log or open behavior there. busca_cli, usuarios and emergentes set it from their last
    ''' argument, and the Salir item and the double-click paths put it back to 0. Other loaders
    ''' leave it unchanged, so a mode set by an earlier call on the same form instance carries over
    ''' to their lists.
    ''' </summary>
    Dim busca_val As Integer = 0

    ''' <summary>
    ''' Doubles backslashes and single quotes so a value can sit inside the quoted literals of the
    ''' SELECT strings in this form. Neither replacement inserts the other character, so the order
    ''' of the two calls does not change the result. Example: a'b\c becomes a''b\\c, and an empty
    ''' string stays empty.
    ''' </summary>
    Private Function txt_sql(ByVal valor As String) As String
        Return Replace(Replace(valor, "\", "\\"), "'", "''")
    End Function

    ''' <summary>
    ''' Keeps only letters, digits and underscores so an account value can be joined into a table
    ''' name in historia. Example: 12-A 7 gives 12A7, so the table read becomes t_12A7historia.
    ''' Nothing or an empty string gives an empty result. Char.IsLetterOrDigit also accepts
    ''' non-ASCII letters.
    ''' </summary>
    Private Function txt_tabla(ByVal valor As String) As String
        Dim limpio As String = ""
        If valor IsNot Nothing Then
            For Each ch As Char In valor
                If Char.IsLetterOrDigit(ch) Or ch = "_"c Then
                    limpio &= ch
                End If
            Next
        End If
        Return limpio
    End Function

    ''' <summary>
    ''' Fills the list from a recordset the caller has already opened, reading cuenta, nombre and
    ''' direccion from the current position until EOF. It neither rewinds nor closes the recordset,
    ''' so the caller owns it and must position it first. The detalle value becomes the busca_val
    ''' mode and also appears in the title.
    ''' </summary>
    Public Sub busca_cli(ByVal lista As ADODB.Recordset, ByVal detalle As Integer)
        busca_val = detalle
        If idioma = "English" Then
            Me.Text = "LOOKING FOR CUSTOMER - DETAILS:" & detalle
            ListView1.Columns.Clear()
            ListView1.Columns.Add("ACCONT", 60, HorizontalAlignment.Left)
            ListView1.Columns.Add("NAME", 250, HorizontalAlignment.Left)
            ListView1.Columns.Add("ADDRESS", 350, HorizontalAlignment.Left)
        Else
            Me.Text = "BUSCA CLIENTE - DETALLE : " & detalle
            ListView1.Columns.Clear()
            ListView1.Columns.Add("CUENTA", 60, HorizontalAlignment.Left)
            ListView1.Columns.Add("NOMBRE", 250, HorizontalAlignment.Left)
            ListView1.Columns.Add("DIRECCION", 350, HorizontalAlignment.Left)
        End If
        ' Ascending sorting reorders the items by their first-column text, the account, rather
        ' than keeping the order the recordset delivered. The comparison is on text, so 100 sorts
        ' before 20.
        ListView1.Sorting = SortOrder.Ascending
        ListView1.Items.Clear()
        While lista.EOF = False
            Dim it As ListViewItem = ListView1.Items.Add(lista.Fields("cuenta").Value.ToString)
            ' SubItems.Add appends at the end. The integer argument is turned into text and then
            ' replaced through .Text, so a column's position comes from the order of the calls,
            ' not from that number. Every loader below uses the same pattern.
            it.SubItems.Add(1).Text = lista.Fields("nombre").Value.ToString
            it.SubItems.Add(2).Text = lista.Fields("direccion").Value.ToString
            lista.MoveNext()
        End While
    End Sub

    ''' <summary>
    ''' Lists zone number and description for one account and partition, matching both cuenta_mst
    ''' and num_part as quoted text. It works through rst62, which est_part and usuarios also open,
    ''' so the rows are copied into the list and the recordset is closed before returning. An error
    ''' is swallowed and leaves whatever rows were already added.
    ''' </summary>
    Public Sub zonas(ByVal cuenta As String, ByVal num_part As String, ByVal nom_cuenta As String, ByVal particion As String)
        Try
            If idioma = "English" Then
                Me.Text = "ZONING - ACCOUNT: " & cuenta & " - " & nom_cuenta & " PARTITION: " & num_part & " - " & particion
                ListView1.Columns.Clear()
                ListView1.Columns.Add("ZONE", 40, HorizontalAlignment.Left)
                ListView1.Columns.Add("DESCRIPTION", 300, HorizontalAlignment.Left)
            Else
                Me.Text = "ZONIFICACION - CUENTA : " & cuenta & " - " & nom_cuenta & " PARTICION : " & num_part & " - " & particion

                ListView1.Columns.Clear()
                ListView1.Columns.Add("ZONA", 40, HorizontalAlignment.Left)
                ListView1.Columns.Add("DESCRIPCION", 300, HorizontalAlignment.Left)
            End If
            ListView1.Sorting = SortOrder.Ascending
            ListView1.Items.Clear()
            rst62 = New ADODB.Recordset
            rst62.Open("select * from zonas where cuenta_mst = '" & txt_sql(cuenta) & "' and num_part = '" & txt_sql(num_part) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            While rst62.EOF = False
                Dim it As ListViewItem = ListView1.Items.Add(rst62.Fields("zona").Value.ToString)
                it.SubItems.Add(1).Text = rst62.Fields("descripcion").Value.ToString
                rst62.MoveNext()
            End While
            rst62.Close()
            ' Leaves the refilled list with no selected row, so the context menu in
            ' ListView1_MouseClick, which requires a selection, stays hidden until the user picks
            ' a row.
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    ListView1.SelectedItems.Clear()
                End If
            End If
        Catch ex As Exception
            ' State is nonzero while the recordset is open (adStateClosed is 0), so this closes it
            ' only when the failure happened after Open. Err.Clear then discards the error, and
            ' the caller gets no sign of it.
            If rst62.State > 0 Then
                rst62.Close()
            End If
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Builds one row for each apertura record whose apertura value is positive, labelled Open, and
    ''' one for each cierre record whose cierre value is positive, labelled Closed. Both queries
    ''' cover the whole account, and num_part and particion only feed the title. A partition found
    ''' in both tables appears twice, and the ascending sort on num_part text puts those rows next
    ''' to each other.
    ''' </summary>
    Public Sub est_part(ByVal cuenta As String, ByVal num_part As String, ByVal nom_cuenta As String, ByVal particion As String)
        Try
            If idioma = "English" Then
                Me.Text = "STATE PARTITIONS - ACCOUNT:" & cuenta & " - " & nom_cuenta & " PARTITION: " & num_part & " - " & particion

                ListView1.Columns.Clear()
                ListView1.Columns.Add("PARTITION", 40, HorizontalAlignment.Left)
                ListView1.Columns.Add("NAME", 250, HorizontalAlignment.Left)
                ListView1.Columns.Add("STATE", 100, HorizontalAlignment.Left)
            Else
                Me.Text = "ESTADO DE PARTICIONES - CUENTA : " & cuenta & " - " & nom_cuenta & " PARTICION : " & num_part & " - " & particion

                ListView1.Columns.Clear()
                ListView1.Columns.Add("PARTICION", 40, HorizontalAlignment.Left)
                ListView1.Columns.Add("NOMBRE", 250, HorizontalAlignment.Left)
                ListView1.Columns.Add("ESTADO", 100, HorizontalAlignment.Left)
            End If
            ListView1.Sorting = SortOrder.Ascending
            ListView1.Items.Clear()
            rst62 = New ADODB.Recordset
            rst62.Open("select * from apertura where cuenta_mst = '" & txt_sql(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            While rst62.EOF = False
                ' And, unlike AndAlso, evaluates both sides. ToString on a DBNull value gives an
                ' empty string, so a null field fails the test without raising an error.
                If IsDBNull(rst62.Fields("apertura").Value) = False And rst62.Fields("apertura").Value.ToString <> "" Then
                    ' The field text is compared with the number 0, so VB converts the text to a
                    ' number. 1 or 2.5 pass, while 0 and -1 do not. Text that is not numeric
                    ' raises a conversion error, which ends the listing in the Catch below.
                    If rst62.Fields("apertura").Value.ToString > 0 Then
                        Dim it As ListViewItem = ListView1.Items.Add(rst62.Fields("num_part").Value.ToString)
                        it.SubItems.Add(1).Text = rst62.Fields("particion").Value.ToString
                        If idioma = "English" Then
                            it.SubItems.Add(2).Text = "Open"
                        Else
                            it.SubItems.Add(2).Text = "Abierta"
                        End If
                        it = Nothing
                    End If
                End If
                rst62.MoveNext()
            End While
            rst62.Close()
            ' Reuses the same rst62 object for the second table; it was closed just above, which
            ' Open needs before it can run again.
            rst62.Open("select * from cierre where cuenta_mst = '" & txt_sql(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            While rst62.EOF = False
                If IsDBNull(rst62.Fields("cierre").Value) = False And rst62.Fields("cierre").Value.ToString <> "" Then
                    If rst62.Fields("cierre").Value.ToString > 0 Then
                        Dim it As ListViewItem = ListView1.Items.Add(rst62.Fields("num_part").Value.ToString)
                        it.SubItems.Add(1).Text = rst62.Fields("particion").Value.ToString
                        If idioma = "English" Then
                            it.SubItems.Add(2).Text = "Closed"
                        Else
                            it.SubItems.Add(2).Text = "Cerrada"
                        End If
                        it = Nothing
                    End If
                End If
                rst62.MoveNext()
            End While
            rst62.Close()
        Catch ex As Exception
            If rst62.State > 0 Then
                rst62.Close()
            End If
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Shows a two-column label and value sheet. The first four rows come from the cliente record:
    ''' address, city, group and note. Three phone rows follow when a particiones row matches both
    ''' account and partition. Only the first matching row of each query is read. A label row is
    ''' added once its record exists, even if the value is null or empty, in which case the row has
    ''' no second column.
    ''' </summary>
    Public Sub datos_part(ByVal cuenta As String, ByVal num_part As String, ByVal nom_cuenta As String, ByVal particion As String)
        Try
            If idioma = "English" Then
                Me.Text = "ZONING - ACCOUNT: " & cuenta & " - " & nom_cuenta & " PARTITION : " & num_part & " - " & particion
                ListView1.Columns.Clear()
                ListView1.Columns.Add("DETAIL", 90, HorizontalAlignment.Left)
                ListView1.Columns.Add("DESCRIPTION", 700, HorizontalAlignment.Left)
            Else
                Me.Text = "ZONIFICACION - CUENTA : " & cuenta & " - " & nom_cuenta & " PARTICION : " & num_part & " - " & particion
                ListView1.Columns.Clear()
                ListView1.Columns.Add("DETALLE", 90, HorizontalAlignment.Left)
                ListView1.Columns.Add("DESCRIPCION", 700, HorizontalAlignment.Left)
            End If
            ' Sorting is off so the rows keep the order in which they are added; ascending sorting
            ' would reorder them by label text.
            ListView1.Sorting = SortOrder.None
            ListView1.Items.Clear()
            Dim direccion, ciudad, grupo, nota, telefono1, telefono2, telefono3 As String
            If idioma = "English" Then
                direccion = "ADDRESS: "
                ciudad = "CITY: "
                grupo = "GROUP: "
                nota = "NOTE: "
                telefono1 = "PHONE 1: "
                telefono2 = "PHONE 2: "
                telefono3 = "PHONE 3: "
            Else
                direccion = "DIRECCION: "
                ciudad = "CIUDAD: "
                grupo = "GRUPO: "
                nota = "NOTA: "
                telefono1 = "Teléfono 1:"
                telefono2 = "Teléfono 2:"
                telefono3 = "Teléfono 3:"
            End If
            rst_cliente = New ADODB.Recordset
            ' The client lookup filters on cuenta rather than cuenta_mst as the other tables here
            ' do. The partition lookup runs only inside the found branch, so an unknown account
            ' yields an empty list rather than phone rows alone.
            rst_cliente.Open("select * from cliente where cuenta ='" & txt_sql(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rst_cliente.EOF = False Then
                Dim it As ListViewItem = ListView1.Items.Add(direccion)
                If IsDBNull(rst_cliente.Fields("direccion").Value) = False AndAlso rst_cliente.Fields("direccion").Value.ToString <> "" Then
                    it.SubItems.Add(1).Text = rst_cliente.Fields("direccion").Value.ToString
                End If
                it = Nothing
                Dim it1 As ListViewItem = ListView1.Items.Add(ciudad)
                If IsDBNull(rst_cliente.Fields("ciudad").Value) = False AndAlso rst_cliente.Fields("ciudad").Value.ToString <> "" Then
                    it1.SubItems.Add(1).Text = rst_cliente.Fields("ciudad").Value.ToString
                End If
                it1 = Nothing
                Dim it2 As ListViewItem = ListView1.Items.Add(grupo)
                If IsDBNull(rst_cliente.Fields("grupo").Value) = False AndAlso rst_cliente.Fields("grupo").Value.ToString <> "" Then
                    it2.SubItems.Add(1).Text = rst_cliente.Fields("grupo").Value.ToString
                End If
                it2 = Nothing
                Dim it3 As ListViewItem = ListView1.Items.Add(nota)
                If IsDBNull(rst_cliente.Fields("nota").Value) = False AndAlso rst_cliente.Fields("nota").Value.ToString <> "" Then
                    it3.SubItems.Add(1).Text = rst_cliente.Fields("nota").Value.ToString
                End If
                it3 = Nothing
                rst_prt = New ADODB.Recordset
                rst_prt.Open("select * from particiones where cuenta_mst ='" & txt_sql(cuenta) & "' and num_part = '" & txt_sql(num_part) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If rst_prt.EOF = False Then
                    Dim it4 As ListViewItem = ListView1.Items.Add(telefono1)
                    If IsDBNull(rst_prt.Fields("telefono1").Value) = False AndAlso rst_prt.Fields("telefono1").Value.ToString <> "" Then
                        it4.SubItems.Add(1).Text = rst_prt.Fields("telefono1").Value.ToString
                    End If
                    it4 = Nothing
                    Dim it5 As ListViewItem = ListView1.Items.Add(telefono2)
                    If IsDBNull(rst_prt.Fields("telefono2").Value) = False AndAlso rst_prt.Fields("telefono2").Value.ToString <> "" Then
                        it5.SubItems.Add(1).Text = rst_prt.Fields("telefono2").Value.ToString
                    End If
                    it5 = Nothing
                    Dim it6 As ListViewItem = ListView1.Items.Add(telefono3)
                    If IsDBNull(rst_prt.Fields("telefono3").Value) = False AndAlso rst_prt.Fields("telefono3").Value.ToString <> "" Then
                        it6.SubItems.Add(1).Text = rst_prt.Fields("telefono3").Value.ToString
                    End If
                    it6 = Nothing
                End If
                rst_prt.Close()
                rst_prt = Nothing
            End If
            rst_cliente.Close()
            rst_cliente = Nothing
        Catch ex As Exception
            ' Each recordset is checked for Nothing first because the normal path sets it to
            ' Nothing after closing; State above 0 means it is still open.
            If rst_cliente IsNot Nothing AndAlso rst_cliente.State > 0 Then
                rst_cliente.Close()
                rst_cliente = Nothing
            End If
            If rst_prt IsNot Nothing AndAlso rst_prt.State > 0 Then
                rst_prt.Close()
                rst_prt = Nothing
            End If
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Lays out schedule data as a grid with Monday to Sunday columns plus an Active column. The
    ''' four rows come from the first horario row matching account and partition. The first and
    ''' third rows hold the _ap1 and _ap2 fields under the labels for schedule 1 and 2. The second
    ''' and fourth rows hold the matching _ci1 and _ci2 fields under blank labels. No matching row
    ''' leaves the list empty.
    ''' </summary>
    Public Sub horario(ByVal cuenta As String, ByVal num_part As String, ByVal nom_cuenta As String, ByVal particion As String)
        Try
            If idioma = "English" Then
                Me.Text = "SCHEDULE - ACCOUNT: " & cuenta & " - " & nom_cuenta & " PARTITION : " & num_part & " - " & particion
                ListView1.Columns.Clear()
                ListView1.Columns.Add("DETAIL", 200, HorizontalAlignment.Left)
                ListView1.Columns.Add("Monday", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("Tuesday", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("Wednesday", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("Thursday", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("Friday", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("Saturday", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("Sunday", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("Active", 100, HorizontalAlignment.Left)
            Else
                Me.Text = "HORARIOS - CUENTA : " & cuenta & " - " & nom_cuenta & " PARTICION : " & num_part & " - " & particion
                ListView1.Columns.Clear()
                ListView1.Columns.Add("DETALLE", 200, HorizontalAlignment.Left)
                ListView1.Columns.Add("Lunes", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("Martes", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("Miércoles", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("Jueves", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("Viernes", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("Sábado", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("Domingo", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("Activo", 100, HorizontalAlignment.Left)
            End If
            ' Sorting stays off because the second and fourth rows have blank labels, and an
            ' ascending sort on label text would move them away from the rows they follow.
            ListView1.Sorting = SortOrder.None
            ListView1.Items.Clear()
            Dim horario1, horario2 As String
            If idioma = "English" Then
                horario1 = "SCHEDULE 1: "
                horario2 = "SCHEDULE 2: "
            Else
                horario1 = "HORARIO 1: "
                horario2 = "HORARIO 2:"
            End If
            ' Opened with the same account and partition filter as zonas; only the first returned
            ' row is read.
            rst85 = New ADODB.Recordset
            rst85.Open("select * from horario where cuenta_mst = '" & txt_sql(cuenta) & "' and num_part = '" & txt_sql(num_part) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rst85.EOF = False Then
                Dim it As ListViewItem = ListView1.Items.Add(horario1)
                If IsDBNull(rst85.Fields("lun_ap1").Value) = False AndAlso rst85.Fields("lun_ap1").Value.ToString <> "" Then
                    it.SubItems.Add(1).Text = rst85.Fields("lun_ap1").Value.ToString
                Else
                    it.SubItems.Add(1).Text = ""
                End If
                If IsDBNull(rst85.Fields("mar_ap1").Value) = False AndAlso rst85.Fields("mar_ap1").Value.ToString <> "" Then
                    it.SubItems.Add(2).Text = rst85.Fields("mar_ap1").Value.ToString
                Else
                    it.SubItems.Add(2).Text = ""
                End If
                If IsDBNull(rst85.Fields("mie_ap1").Value) = False AndAlso rst85.Fields("mie_ap1").Value.ToString <> "" Then
                    it.SubItems.Add(3).Text = rst85.Fields("mie_ap1").Value.ToString
                Else
                    it.SubItems.Add(3).Text = ""
                End If
                If IsDBNull(rst85.Fields("jue_ap1").Value) = False AndAlso rst85.Fields("jue_ap1").Value.ToString <> "" Then
                    it.SubItems.Add(4).Text = rst85.Fields("jue_ap1").Value.ToString
                Else
                    it.SubItems.Add(4).Text = ""
                End If
                If IsDBNull(rst85.Fields("vie_ap1").Value) = False AndAlso rst85.Fields("vie_ap1").Value.ToString <> "" Then
                    it.SubItems.Add(5).Text = rst85.Fields("vie_ap1").Value.ToString
                Else
                    it.SubItems.Add(5).Text = ""
                End If
                If IsDBNull(rst85.Fields("sab_ap1").Value) = False AndAlso rst85.Fields("sab_ap1").Value.ToString <> "" Then
                    it.SubItems.Add(6).Text = rst85.Fields("sab_ap1").Value.ToString
                Else
                    it.SubItems.Add(6).Text = ""
                End If
                If IsDBNull(rst85.Fields("dom_ap1").Value) = False AndAlso rst85.Fields("dom_ap1").Value.ToString <> "" Then
                    it.SubItems.Add(7).Text = rst85.Fields("dom_ap1").Value.ToString
                Else
                    it.SubItems.Add(7).Text = ""
                End If
                ' The Active column is filled only when the field text is exactly True, which is
                ' how a Boolean value prints through ToString. Any other value, including False,
                ' leaves that subitem absent rather than empty.
                If IsDBNull(rst85.Fields("activo1").Value) = False AndAlso rst85.Fields("activo1").Value.ToString <> "" Then
                    If rst85.Fields("activo1").Value.ToString = "True" Then
                        it.SubItems.Add(8).Text = rst85.Fields("activo1").Value.ToString
                    End If
                End If
                it = Nothing
                ' This row's label is an empty string and the fourth row's label is a single
                ' space; both display as blank.
                Dim it1 As ListViewItem = ListView1.Items.Add("")
                If IsDBNull(rst85.Fields("lun_ci1").Value) = False AndAlso rst85.Fields("lun_ci1").Value.ToString <> "" Then
                    it1.SubItems.Add(1).Text = rst85.Fields("lun_ci1").Value.ToString
                Else
                    it1.SubItems.Add(1).Text = ""
                End If
                If IsDBNull(rst85.Fields("mar_ci1").Value) = False AndAlso rst85.Fields("mar_ci1").Value.ToString <> "" Then
                    it1.SubItems.Add(2).Text = rst85.Fields("mar_ci1").Value.ToString
                Else
                    it1.SubItems.Add(2).Text = ""
                End If
                If IsDBNull(rst85.Fields("mie_ci1").Value) = False AndAlso rst85.Fields("mie_ci1").Value.ToString <> "" Then
                    it1.SubItems.Add(3).Text = rst85.Fields("mie_ci1").Value.ToString
                Else
                    it1.SubItems.Add(3).Text = ""
                End If
                If IsDBNull(rst85.Fields("jue_ci1").Value) = False AndAlso rst85.Fields("jue_ci1").Value.ToString <> "" Then
                    it1.SubItems.Add(4).Text = rst85.Fields("jue_ci1").Value.ToString
                Else
                    it1.SubItems.Add(4).Text = ""
                End If
                If IsDBNull(rst85.Fields("vie_ci1").Value) = False AndAlso rst85.Fields("vie_ci1").Value.ToString <> "" Then
                    it1.SubItems.Add(5).Text = rst85.Fields("vie_ci1").Value.ToString
                Else
                    it1.SubItems.Add(5).Text = ""
                End If
                If IsDBNull(rst85.Fields("sab_ci1").Value) = False AndAlso rst85.Fields("sab_ci1").Value.ToString <> "" Then
                    it1.SubItems.Add(6).Text = rst85.Fields("sab_ci1").Value.ToString
                Else
                    it1.SubItems.Add(6).Text = ""
                End If
                If IsDBNull(rst85.Fields("dom_ci1").Value) = False AndAlso rst85.Fields("dom_ci1").Value.ToString <> "" Then
                    it1.SubItems.Add(7).Text = rst85.Fields("dom_ci1").Value.ToString
                End If
                it1 = Nothing
                Dim it2 As ListViewItem = ListView1.Items.Add(horario2)
                If IsDBNull(rst85.Fields("lun_ap2").Value) = False AndAlso rst85.Fields("lun_ap2").Value.ToString <> "" Then
                    it2.SubItems.Add(1).Text = rst85.Fields("lun_ap2").Value.ToString
                Else
                    it2.SubItems.Add(1).Text = ""
                End If
                If IsDBNull(rst85.Fields("mar_ap2").Value) = False AndAlso rst85.Fields("mar_ap2").Value.ToString <> "" Then
                    it2.SubItems.Add(2).Text = rst85.Fields("mar_ap2").Value.ToString
                Else
                    it2.SubItems.Add(2).Text = ""
                End If
                If IsDBNull(rst85.Fields("mie_ap2").Value) = False AndAlso rst85.Fields("mie_ap2").Value.ToString <> "" Then
                    it2.SubItems.Add(3).Text = rst85.Fields("mie_ap2").Value.ToString
                Else
                    it2.SubItems.Add(3).Text = ""
                End If
                If IsDBNull(rst85.Fields("jue_ap2").Value) = False AndAlso rst85.Fields("jue_ap2").Value.ToString <> "" Then
                    it2.SubItems.Add(4).Text = rst85.Fields("jue_ap2").Value.ToString
                Else
                    it2.SubItems.Add(4).Text = ""
                End If
                If IsDBNull(rst85.Fields("vie_ap2").Value) = False AndAlso rst85.Fields("vie_ap2").Value.ToString <> "" Then
                    it2.SubItems.Add(5).Text = rst85.Fields("vie_ap2").Value.ToString
                Else
                    it2.SubItems.Add(5).Text = ""
                End If
                If IsDBNull(rst85.Fields("sab_ap2").Value) = False AndAlso rst85.Fields("sab_ap2").Value.ToString <> "" Then
                    it2.SubItems.Add(6).Text = rst85.Fields("sab_ap2").Value.ToString
                Else
                    it2.SubItems.Add(6).Text = ""
                End If
                If IsDBNull(rst85.Fields("dom_ap2").Value) = False AndAlso rst85.Fields("dom_ap2").Value.ToString <> "" Then
                    it2.SubItems.Add(7).Text = rst85.Fields("dom_ap2").Value.ToString
                Else
                    it2.SubItems.Add(7).Text = ""
                End If
                If IsDBNull(rst85.Fields("activo2").Value) = False AndAlso rst85.Fields("activo2").Value.ToString <> "" Then
                    If rst85.Fields("activo2").Value.ToString = "True" Then
                        it2.SubItems.Add(8).Text = rst85.Fields("activo2").Value.ToString
                    End If
                End If
                it2 = Nothing
                Dim it3 As ListViewItem = ListView1.Items.Add(" ")
                If IsDBNull(rst85.Fields("lun_ci2").Value) = False AndAlso rst85.Fields("lun_ci2").Value.ToString <> "" Then
                    it3.SubItems.Add(1).Text = rst85.Fields("lun_ci2").Value.ToString
                Else
                    it3.SubItems.Add(1).Text = ""
                End If
                If IsDBNull(rst85.Fields("mar_ci2").Value) = False AndAlso rst85.Fields("mar_ci2").Value.ToString <> "" Then
                    it3.SubItems.Add(2).Text = rst85.Fields("mar_ci2").Value.ToString
                Else
                    it3.SubItems.Add(2).Text = ""
                End If
                If IsDBNull(rst85.Fields("mie_ci2").Value) = False AndAlso rst85.Fields("mie_ci2").Value.ToString <> "" Then
                    it3.SubItems.Add(3).Text = rst85.Fields("mie_ci2").Value.ToString
                Else
                    it3.SubItems.Add(3).Text = ""
                End If
                If IsDBNull(rst85.Fields("jue_ci2").Value) = False AndAlso rst85.Fields("jue_ci2").Value.ToString <> "" Then
                    it3.SubItems.Add(4).Text = rst85.Fields("jue_ci2").Value.ToString
                Else
                    it3.SubItems.Add(4).Text = ""
                End If
                If IsDBNull(rst85.Fields("vie_ci2").Value) = False AndAlso rst85.Fields("vie_ci2").Value.ToString <> "" Then
                    it3.SubItems.Add(5).Text = rst85.Fields("vie_ci2").Value.ToString
                Else
                    it3.SubItems.Add(5).Text = ""
                End If
                If IsDBNull(rst85.Fields("sab_ci2").Value) = False AndAlso rst85.Fields("sab_ci2").Value.ToString <> "" Then
                    it3.SubItems.Add(6).Text = rst85.Fields("sab_ci2").Value.ToString
                Else
                    it3.SubItems.Add(6).Text = ""
                End If
                If IsDBNull(rst85.Fields("dom_ci2").Value) = False AndAlso rst85.Fields("dom_ci2").Value.ToString <> "" Then
                    it3.SubItems.Add(7).Text = rst85.Fields("dom_ci2").Value.ToString
                End If
                it3 = Nothing
            End If
            rst85.Close()
        Catch ex As Exception
            If rst85.State > 0 Then
                rst85.Close()
            End If
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Lists each usuarios row for the account and partition whose usr is filled, with eight
    ''' further columns. The nivel argument becomes busca_val, which decides what right-click and
    ''' double-click do on this list. Modes 1 and 5 dial the text of subitem 4, which in this layout
    ''' is the PHONE 1 column. In mode 1, a double-click also copies the name into frm_events,
    ''' because the title starts with USERS or USUARIOS.
    ''' </summary>
    Public Sub usuarios(ByVal cuenta As String, ByVal num_part As String, ByVal nom_cuenta As String, ByVal particion As String, ByVal nivel As Integer)
        busca_val = nivel
        Try
            If idioma = "English" Then
                Me.Text = "USERS - ACCOUNT:" & cuenta & " - " & nom_cuenta & " PARTITION : " & num_part & " - " & particion

                ListView1.Columns.Clear()
                ListView1.Columns.Add("USER", 40, HorizontalAlignment.Left)
                ListView1.Columns.Add("NAME", 300, HorizontalAlignment.Left)
                ListView1.Columns.Add("CODE", 300, HorizontalAlignment.Left)
                ListView1.Columns.Add("NIC", 150, HorizontalAlignment.Left)
                ListView1.Columns.Add("PHONE 1", 120, HorizontalAlignment.Left)
                ListView1.Columns.Add("TITLE 1", 200, HorizontalAlignment.Left)
                ListView1.Columns.Add("PHONE 2", 120, HorizontalAlignment.Left)
                ListView1.Columns.Add("TITLE 2", 200, HorizontalAlignment.Left)
                ListView1.Columns.Add("KEY", 80, HorizontalAlignment.Left)
            Else
                Me.Text = "USUARIOS - CUENTA : " & cuenta & " - " & nom_cuenta & " PARTICION : " & num_part & " - " & particion
                ListView1.Columns.Clear()
                ListView1.Columns.Add("USR", 40, HorizontalAlignment.Left)
                ListView1.Columns.Add("NOMBRE", 300, HorizontalAlignment.Left)
                ListView1.Columns.Add("CODIGO", 300, HorizontalAlignment.Left)
                ListView1.Columns.Add("NIC", 150, HorizontalAlignment.Left)
                ListView1.Columns.Add("TELEFONO 1", 120, HorizontalAlignment.Left)
                ListView1.Columns.Add("TITULO 1", 200, HorizontalAlignment.Left)
                ListView1.Columns.Add("TELEFONO 2", 120, HorizontalAlignment.Left)
                ListView1.Columns.Add("TITULO 2", 200, HorizontalAlignment.Left)
                ListView1.Columns.Add("CLAVE", 80, HorizontalAlignment.Left)
            End If
            ListView1.Sorting = SortOrder.Ascending
            ListView1.Items.Clear()
            rst62 = New ADODB.Recordset
            rst62.Open("select * from usuarios where cuenta_mst = '" & txt_sql(cuenta) & "' and num_part = '" & txt_sql(num_part) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            While rst62.EOF = False
                ' Rows with a null or empty usr are skipped entirely; the item text is the user
                ' value that the ascending sort orders by.
                If IsDBNull(rst62.Fields("usr").Value) = False And rst62.Fields("usr").Value.ToString <> "" Then
                    Dim it As ListViewItem = ListView1.Items.Add(rst62.Fields("usr").Value.ToString)
                    If IsDBNull(rst62.Fields("nombre").Value) = False AndAlso rst62.Fields("nombre").Value.ToString <> "" Then
                        it.SubItems.Add(1).Text = rst62.Fields("nombre").Value.ToString
                    Else
                        it.SubItems.Add(1).Text = ""
                    End If
                    ' The column headed CODE or CODIGO is filled from the cargo field. Each of
                    ' these nested checks writes an empty subitem when the field is null or blank,
                    ' so every row keeps exactly nine columns and SubItems(4) exists for the
                    ' dialing code.
                    If IsDBNull(rst62.Fields("cargo").Value) = False Then
                        If rst62.Fields("cargo").Value.ToString <> "" Then
                            it.SubItems.Add(2).Text = rst62.Fields("cargo").Value.ToString
                        Else
                            it.SubItems.Add(2).Text = ""
                        End If
                    Else
                        it.SubItems.Add(2).Text = ""
                    End If
                    If IsDBNull(rst62.Fields("nic").Value) = False Then
                        If rst62.Fields("nic").Value.ToString <> "" Then
                            it.SubItems.Add(3).Text = rst62.Fields("nic").Value.ToString
                        Else
                            it.SubItems.Add(3).Text = ""
                        End If
                    Else
                        it.SubItems.Add(3).Text = ""
                    End If
                    If IsDBNull(rst62.Fields("telefono1").Value) = False Then
                        If rst62.Fields("telefono1").Value.ToString <> "" Then
                            it.SubItems.Add(4).Text = rst62.Fields("telefono1").Value.ToString
                        Else
                            it.SubItems.Add(4).Text = ""
                        End If
                    Else
                        it.SubItems.Add(4).Text = ""
                    End If
                    If IsDBNull(rst62.Fields("titulo1").Value) = False Then
                        If rst62.Fields("titulo1").Value.ToString <> "" Then
                            it.SubItems.Add(5).Text = rst62.Fields("titulo1").Value.ToString
                        Else
                            it.SubItems.Add(5).Text = ""
                        End If
                    Else
                        it.SubItems.Add(5).Text = ""
                    End If
                    If IsDBNull(rst62.Fields("telefono2").Value) = False Then
                        If rst62.Fields("telefono2").Value.ToString <> "" Then
                            it.SubItems.Add(6).Text = rst62.Fields("telefono2").Value.ToString
                        Else
                            it.SubItems.Add(6).Text = ""
                        End If
                    Else
                        it.SubItems.Add(6).Text = ""
                    End If
                    If IsDBNull(rst62.Fields("titulo2").Value) = False Then
                        If rst62.Fields("titulo2").Value.ToString <> "" Then
                            it.SubItems.Add(7).Text = rst62.Fields("titulo2").Value.ToString
                        Else
                            it.SubItems.Add(7).Text = ""
                        End If
                    Else
                        it.SubItems.Add(7).Text = ""
                    End If
                    If IsDBNull(rst62.Fields("clave").Value) = False Then
                        If rst62.Fields("clave").Value.ToString <> "" Then
                            it.SubItems.Add(8).Text = rst62.Fields("clave").Value.ToString
                        Else
                            it.SubItems.Add(8).Text = ""
                        End If
                    Else
                        it.SubItems.Add(8).Text = ""
                    End If
                    it = Nothing
                End If
                rst62.MoveNext()
            End While
            rst62.Close()
        Catch ex As Exception
            If rst62.State > 0 Then
                rst62.Close()
            End If
            Err.Clear()
        End Try
    End Sub


#Region "historia"
    ''' <summary>
    ''' Merges two sources into one list ordered newest first. The first source is every temporales
    ''' row in the main database for the account and partition. The second is up to 300 of the
    ''' newest rows from a per-account table t_&lt;account&gt;historia, in the database carga_db
    ''' opens under hst_Tellatra. Rows go into an in-memory ADODB recordset, which is sorted on date
    ''' and time and then copied into the ListView with dates shown as dd/MM/yyyy.
    ''' </summary>
    Public Sub historia(ByVal cuenta As String, ByVal num_part As String, ByVal nom_cuenta As String, ByVal particion As String)
        Try
            If idioma = "English" Then
                Me.Text = "HISTORY - ACCOUNT: " & cuenta & " - " & nom_cuenta & " PARTITION : " & num_part & " - " & particion
                ListView1.Columns.Clear()
                ListView1.Columns.Add("DATE", 90, HorizontalAlignment.Left)
                ListView1.Columns.Add("TIME", 90, HorizontalAlignment.Left)
                ListView1.Columns.Add("CODE", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("TYPE", 300, HorizontalAlignment.Left)
                ListView1.Columns.Add("DESCRIPTION", 300, HorizontalAlignment.Left)
                ListView1.Columns.Add("COMMENTS", 300, HorizontalAlignment.Left)
                ListView1.Columns.Add("LINE", 60, HorizontalAlignment.Left)
                ListView1.Columns.Add("RECEIVER", 60, HorizontalAlignment.Left)
            Else
                Me.Text = "HISTORIA - CUENTA : " & cuenta & " - " & nom_cuenta & " PARTICION : " & num_part & " - " & particion
                ListView1.Columns.Clear()
                ListView1.Columns.Add("FECHA", 90, HorizontalAlignment.Left)
                ListView1.Columns.Add("HORA", 90, HorizontalAlignment.Left)
                ListView1.Columns.Add("CODIGO", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("TIPO", 300, HorizontalAlignment.Left)
                ListView1.Columns.Add("DESCRIPCION", 300, HorizontalAlignment.Left)
                ListView1.Columns.Add("COMENTARIOS", 300, HorizontalAlignment.Left)
                ListView1.Columns.Add("LINEA", 60, HorizontalAlignment.Left)
                ListView1.Columns.Add("RECEPTOR", 60, HorizontalAlignment.Left)
            End If
            ListView1.Sorting = SortOrder.None
            ListView1.Items.Clear()
            ' rs_temp has no connection. Its fields are appended before Open and its rows are
            ' added locally with AddNew, so its content lives only for the length of this call.
            Dim rs_temp As New ADODB.Recordset
            With rs_temp.Fields
                ' Dates and times are kept as text, which is why the loops below rewrite them in
                ' year-first and 24-hour forms. In those formats plain text order matches time
                ' order, so sorting on these string fields puts newer events first.
                .Append("fecha", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                .Append("hora", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                .Append("tipo", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                .Append("codigo", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                .Append("descripcion", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                .Append("comentario", ADODB.DataTypeEnum.adLongVarWChar, 1000, ADODB.FieldAttributeEnum.adFldIsNullable)
                .Append("linea", ADODB.DataTypeEnum.adLongVarWChar, 10, ADODB.FieldAttributeEnum.adFldIsNullable)
                .Append("receptor", ADODB.DataTypeEnum.adLongVarWChar, 10, ADODB.FieldAttributeEnum.adFldIsNullable)
            End With

            rs_temp.Open("order by fecha desc, hora desc")
            rst84 = New ADODB.Recordset
            rst84.Open("select * from temporales where cuenta_mst = '" & txt_sql(cuenta) & "' and num_part = '" & txt_sql(num_part) & "' order by fecha desc, hora desc", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            While rst84.EOF = False
                With rs_temp
                    .AddNew()
                    ' DateTime.Parse reads the stored value with the current culture, and Format
                    ' rewrites it as yyyy-MM-dd. A value that does not parse raises an error, and
                    ' the outer Catch ends the method. Since items are added only after both
                    ' sources are read, the list is then left empty.
                    .Fields("fecha").Value = Format(DateTime.Parse(rst84.Fields("fecha").Value.ToString), "yyyy-MM-dd")
                    ' hora is parsed as a full date-time, and the HH:mm:ss format keeps only its
                    ' time part.
                    .Fields("hora").Value = Format(DateTime.Parse(rst84.Fields("hora").Value.ToString), "HH:mm:ss")
                    .Fields("codigo").Value = rst84.Fields("codigo").Value.ToString
                    .Fields("tipo").Value = rst84.Fields("tipo").Value.ToString
                    .Fields("descripcion").Value = rst84.Fields("descripcion").Value.ToString
                    ' comentario is assigned only when it has text, so empty comments stay null in
                    ' rs_temp.
                    If IsDBNull(rst84.Fields("comentario").Value) = False AndAlso rst84.Fields("comentario").Value.ToString <> "" Then
                        .Fields("comentario").Value = rst84.Fields("comentario").Value.ToString
                    End If
                    .Fields("linea").Value = rst84.Fields("linea").Value.ToString
                    .Fields("receptor").Value = rst84.Fields("receptor").Value.ToString
                End With
                rst84.MoveNext()
            End While
            rst84.Close()

            ' The history sits behind its own connection from carga_db. When carga_db does not
            ' return True, the history table is skipped and only the temporales rows are shown.
            Dim cnt_hst As New ADODB.Connection
            If carga_db(cnt_hst, "hst_Tellatra") = True Then
                Dim rst_hst As New ADODB.Recordset
                Try
                    ' The table name is built from the account after txt_tabla strips everything
                    ' except letters, digits and underscore; account 0045 reads t_0045historia.
                    ' LIMIT 300 caps this source at 300 rows after ordering newest first, while
                    ' the temporales rows above have no cap. The cursor is read-only because these
                    ' rows are only copied.
                    rst_hst.Open("select * from t_" & txt_tabla(cuenta) & "historia" & " where cuenta_mst = '" & txt_sql(cuenta) & "' and num_part = '" & txt_sql(num_part) & "' order by fecha desc, hora desc limit 300", cnt_hst, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While rst_hst.EOF = False
                        With rs_temp
                            .AddNew()
                            .Fields("fecha").Value = Format(DateTime.Parse(rst_hst.Fields("fecha").Value.ToString), "yyyy-MM-dd")
                            .Fields("hora").Value = Format(DateTime.Parse(rst_hst.Fields("hora").Value.ToString), "HH:mm:ss")
                            .Fields("codigo").Value = rst_hst.Fields("codigo").Value.ToString
                            .Fields("tipo").Value = rst_hst.Fields("tipo").Value.ToString
                            .Fields("descripcion").Value = rst_hst.Fields("descripcion").Value.ToString
                            If IsDBNull(rst_hst.Fields("comentario").Value) = False AndAlso rst_hst.Fields("comentario").Value.ToString <> "" Then
                                .Fields("comentario").Value = rst_hst.Fields("comentario").Value.ToString
                            End If
                            .Fields("linea").Value = rst_hst.Fields("linea").Value.ToString
                            .Fields("receptor").Value = rst_hst.Fields("receptor").Value.ToString
                        End With
                        rst_hst.MoveNext()
                    End While
                    rst_hst.Close()
                    rst_hst = Nothing
                Catch ex As Exception
                    ' Errors while reading the history table are shown to the operator in a
                    ' message box and then cleared. The rows already collected, including all
                    ' temporales rows, still reach the list.
                    MsgBox(ex.Message)
                    Err.Clear()
                End Try
            End If
            ' Closes the history connection whether or not carga_db succeeded; State above 0 means
            ' it is open.
            If cnt_hst.State > 0 Then cnt_hst.Close()
            cnt_hst = Nothing
            ' MoveFirst rewinds after the AddNew calls. Sort then reorders the local rows on the
            ' two text fields and puts the cursor on the first row of the new order.
            rs_temp.MoveFirst()
            If rs_temp.EOF = False Then
                rs_temp.Sort = "fecha desc, hora desc"
                While rs_temp.EOF = False
                    Dim fecha, hora As Date
                    ' The normalized text is turned back into dates with CDate so it can be
                    ' formatted again for display. The dd/MM/yyyy form is not used for ordering,
                    ' because Sorting is None and the items keep the order of rs_temp.
                    fecha = CDate(rs_temp.Fields("fecha").Value.ToString)
                    hora = CDate(rs_temp.Fields("hora").Value.ToString)
                    Dim it As ListViewItem = ListView1.Items.Add(Format(fecha, "dd/MM/yyyy"))
                    it.SubItems.Add(1).Text = Format(hora, "HH:mm:ss")
                    it.SubItems.Add(2).Text = rs_temp.Fields("codigo").Value.ToString
                    it.SubItems.Add(3).Text = rs_temp.Fields("tipo").Value.ToString
                    it.SubItems.Add(4).Text = rs_temp.Fields("descripcion").Value.ToString
                    If IsDBNull(rs_temp.Fields("comentario").Value) = False Or rs_temp.Fields("comentario").Value.ToString <> "" Then
                        it.SubItems.Add(5).Text = rs_temp.Fields("comentario").Value.ToString
                    Else
                        it.SubItems.Add(5).Text = ""
                    End If
                    it.SubItems.Add(6).Text = rs_temp.Fields("linea").Value.ToString
                    it.SubItems.Add(7).Text = rs_temp.Fields("receptor").Value.ToString

                    it = Nothing
                    rs_temp.MoveNext()
                End While
                rs_temp.Close()
                rs_temp = Nothing
            End If
        Catch ex As Exception
            ' Closes rst84 if the failure left it open. The error is then discarded, and the list
            ' keeps whatever items were already added.
            If rst84.State > 0 Then
                rst84.Close()
            End If
            If rst62.State > 0 Then
                rst62.Close()
            End If
            Err.Clear()
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Lists reminders for an account with start date, end date and message. Existe is asked first
    ''' whether the recordatorio table exists in tellatra. A missing table produces a message
    ''' instead of a query error. An existing table with no rows for the account produces the same
    ''' Spanish wording and a nearly identical English one.
    ''' </summary>
    Public Sub recordatorios(ByVal cuenta As String, ByVal nom_cuenta As String)
        Try
            If idioma = "English" Then
                Me.Text = "REMINDERS - ACCOUNT: " & cuenta & " - " & nom_cuenta
                ListView1.Columns.Clear()
                ListView1.Columns.Add("START DATE", 90, HorizontalAlignment.Left)
                ListView1.Columns.Add("FINAL DATE", 90, HorizontalAlignment.Left)
                ListView1.Columns.Add("MESSAGE", 500, HorizontalAlignment.Left)
            Else
                Me.Text = "RECORDATORIOS - CUENTA : " & cuenta & " - " & nom_cuenta
                ListView1.Columns.Clear()
                ListView1.Columns.Add("FECHA INICIO", 90, HorizontalAlignment.Left)
                ListView1.Columns.Add("FECHA FINAL", 90, HorizontalAlignment.Left)
                ListView1.Columns.Add("MENSAJE", 500, HorizontalAlignment.Left)
            End If
            ' The ascending sort orders rows by the start-date text as stored, which follows date
            ' order only when that text is year-first.
            ListView1.Sorting = SortOrder.Ascending
            ListView1.Items.Clear()
            If Existe("recordatorio", "tellatra") = True Then
                rst_rec = New ADODB.Recordset
                rst_rec.Open("select * from recordatorio where cuenta_mst = '" & txt_sql(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If rst_rec.EOF = False Then
                    While rst_rec.EOF = False
                        Dim it As ListViewItem = ListView1.Items.Add(rst_rec.Fields("fecha_ini").Value.ToString)
                        it.SubItems.Add(1).Text = rst_rec.Fields("fecha_fin").Value.ToString
                        it.SubItems.Add(2).Text = rst_rec.Fields("mensaje").Value.ToString
                        rst_rec.MoveNext()
                    End While
                Else
                    If idioma = "English" Then
                        MsgBox("There are no Reminders")
                    Else
                        MsgBox("No Existen Recordatorios")
                    End If
                End If
                rst_rec.Close()
                rst_rec = Nothing
            Else
                If idioma = "English" Then
                    MsgBox("There are not Reminders")
                Else
                    MsgBox("No Existen Recordatorios")
                End If
            End If
        Catch ex As Exception
            If rst_rec.State > 0 Then
                rst_rec.Close()
            End If
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Lists follow-up entries for an account by date, time and detail. The query orders by fecha
    ''' then hora, but the ascending ListView sort then reorders by the first column's text alone.
    ''' Dates therefore sort as strings, and rows sharing a date text can change their relative
    ''' order. No rows gives a message and an empty list.
    ''' </summary>
    Friend Sub seguimiento(ByVal cuenta As String, ByVal nom_cuenta As String)
        Try
            If idioma = "English" Then
                Me.Text = "TRACING - ACCOUNT: " & cuenta & " - " & nom_cuenta
                ListView1.Columns.Clear()
                ListView1.Columns.Add("DATE", 90, HorizontalAlignment.Left)
                ListView1.Columns.Add("TIME", 90, HorizontalAlignment.Left)
                ListView1.Columns.Add("DETAIL", 500, HorizontalAlignment.Left)
            Else
                Me.Text = "SEGUIMIENTO - CUENTA : " & cuenta & " - " & nom_cuenta
                ListView1.Columns.Clear()
                ListView1.Columns.Add("FECHA", 90, HorizontalAlignment.Left)
                ListView1.Columns.Add("HORA", 90, HorizontalAlignment.Left)
                ListView1.Columns.Add("DETALLE", 500, HorizontalAlignment.Left)
            End If
            ListView1.Sorting = SortOrder.Ascending
            ListView1.Items.Clear()
            Dim s_rst As New ADODB.Recordset
            s_rst.Open("select * from seguimiento where cuenta_mst = '" & txt_sql(cuenta) & "' order by fecha,hora asc", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If s_rst.EOF = False Then
                While s_rst.EOF = False
                    Dim it As ListViewItem = ListView1.Items.Add(s_rst.Fields("fecha").Value.ToString)
                    it.SubItems.Add(1).Text = s_rst.Fields("hora").Value.ToString
                    it.SubItems.Add(2).Text = s_rst.Fields("detalle").Value.ToString
                    s_rst.MoveNext()
                End While
            Else
                If idioma = "English" Then
                    MsgBox("There are not Tracing")
                Else
                    MsgBox("No Existe Seguimientos")
                End If
            End If
            s_rst.Close()
            s_rst = Nothing
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Lists emergency numbers for an account and sets busca_val from nivel. With mode 6, a
    ''' right-click offers to dial the focused row's number, which is the item text in this layout.
    ''' </summary>
    Friend Sub emergentes(ByVal cuenta As String, ByVal nom_cuenta As String, ByVal nivel As Integer)
        busca_val = nivel
        Try
            If idioma = "English" Then
                Me.Text = "EMERGENT NUMBERS - ACCOUNT: " & cuenta & " - " & nom_cuenta
                ListView1.Columns.Clear()
                ListView1.Columns.Add("NUMBER", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("NAME", 200, HorizontalAlignment.Left)
                ListView1.Columns.Add("RELATION", 250, HorizontalAlignment.Left)
                ListView1.Columns.Add("PRIORITY", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("OBSERVATION", 250, HorizontalAlignment.Left)
            Else
                Me.Text = "NUMEROS DE EMERGENCIA - CUENTA : " & cuenta & " - " & nom_cuenta
                ListView1.Columns.Clear()
                ListView1.Columns.Add("NUMERO", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("NOMBRE", 200, HorizontalAlignment.Left)
                ListView1.Columns.Add("RELACION", 250, HorizontalAlignment.Left)
                ListView1.Columns.Add("PRIORIDAD", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("OBSERVACIONES", 250, HorizontalAlignment.Left)
            End If
            ' This loader does not set Sorting. The prioridad order from the query shows as is
            ' only while ListView1.Sorting is None. If an earlier loader on the same form set
            ' Ascending, the rows are re-sorted by number text.
            ListView1.Items.Clear()
            Dim s_rst As New ADODB.Recordset
            s_rst.Open("select * from emergentes where cuenta_mst = '" & txt_sql(cuenta) & "' order by prioridad asc", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If s_rst.EOF = False Then
                While s_rst.EOF = False
                    Dim it As ListViewItem = ListView1.Items.Add(s_rst.Fields("numero").Value.ToString)
                    it.SubItems.Add(1).Text = s_rst.Fields("nombre").Value.ToString
                    it.SubItems.Add(2).Text = s_rst.Fields("relacion").Value.ToString
                    If IsDBNull(s_rst.Fields("prioridad").Value) = False Then
                        If s_rst.Fields("prioridad").Value.ToString <> "" Then
                            it.SubItems.Add(3).Text = s_rst.Fields("prioridad").Value.ToString
                        Else
                            it.SubItems.Add(3).Text = ""
                        End If
                    Else
                        it.SubItems.Add(3).Text = ""
                    End If
                    it.SubItems.Add(4).Text = s_rst.Fields("observacion").Value.ToString
                    it = Nothing
                    s_rst.MoveNext()
                End While
            Else
                If idioma = "English" Then
                    MsgBox("There are not Emergent Numbers")
                Else
                    MsgBox("No Existen Números de Emergencia")
                End If
            End If
            s_rst.Close()
            s_rst = Nothing
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Lists each panel row of an account with make, model, version, location, IP, main and backup
    ''' numbers, install date and observations. Each value is read straight through ToString, so
    ''' null fields show blank. No rows shows a message instead.
    ''' </summary>
    Friend Sub datos_panel(ByVal cuenta As String, ByVal nom_cuenta As String)
        Try
            If idioma = "English" Then
                Me.Text = "PANEL DATA - ACCOUNT: " & cuenta & " - " & nom_cuenta
                ListView1.Columns.Clear()
                ListView1.Columns.Add("MAKE", 150, HorizontalAlignment.Left)
                ListView1.Columns.Add("MODEL", 150, HorizontalAlignment.Left)
                ListView1.Columns.Add("VERSION", 50, HorizontalAlignment.Left)
                ListView1.Columns.Add("LOCATION", 150, HorizontalAlignment.Left)
                ListView1.Columns.Add("IP ADDRESS", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("PHONE NUMBER", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("BACKUP PHONE NUMBER", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("INTALL DATE", 90, HorizontalAlignment.Left)
                ListView1.Columns.Add("OBSERVATIONS", 500, HorizontalAlignment.Left)
            Else
                Me.Text = "DATOS DEL PANEL - CUENTA : " & cuenta & " - " & nom_cuenta
                ListView1.Columns.Clear()
                ListView1.Columns.Add("MARCA", 150, HorizontalAlignment.Left)
                ListView1.Columns.Add("MODELO", 150, HorizontalAlignment.Left)
                ListView1.Columns.Add("VERSION", 50, HorizontalAlignment.Left)
                ListView1.Columns.Add("UBICACION", 150, HorizontalAlignment.Left)
                ListView1.Columns.Add("DIRECCION IP", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("NUMBERO TELEFONICO", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("NUMERO BACKUP", 100, HorizontalAlignment.Left)
                ListView1.Columns.Add("FECHA INSTALACION", 90, HorizontalAlignment.Left)
                ListView1.Columns.Add("OBSERVACIONES", 500, HorizontalAlignment.Left)
            End If
            ListView1.Sorting = SortOrder.Ascending
            ListView1.Items.Clear()
            Dim t_rst As New ADODB.Recordset
            t_rst.Open("select * from panel where cuenta_mst = '" & txt_sql(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If t_rst.EOF = False Then
                While t_rst.EOF = False
                    Dim it As ListViewItem = ListView1.Items.Add(t_rst.Fields("marca").Value.ToString)
                    it.SubItems.Add(1).Text = t_rst.Fields("modelo").Value.ToString
                    it.SubItems.Add(2).Text = t_rst.Fields("version").Value.ToString
                    it.SubItems.Add(3).Text = t_rst.Fields("ubicacion").Value.ToString
                    it.SubItems.Add(4).Text = t_rst.Fields("direccion_ip").Value.ToString
                    it.SubItems.Add(5).Text = t_rst.Fields("numero").Value.ToString
                    it.SubItems.Add(6).Text = t_rst.Fields("bkp_numero").Value.ToString
                    it.SubItems.Add(7).Text = t_rst.Fields("fecha_inst").Value.ToString
                    it.SubItems.Add(8).Text = t_rst.Fields("observaciones").Value.ToString
                    t_rst.MoveNext()
                End While
            Else
                If idioma = "English" Then
                    MsgBox("There are not Panel Data")
                Else
                    MsgBox("No Existen Datos de Panel")
                End If
            End If
            t_rst.Close()
            t_rst = Nothing
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every activation, not only the first, so whatever lgj_frm_dat_ev applies is
    ''' reapplied each time the form regains focus.
    ''' </summary>
    Private Sub frm_dat_ev_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        lengua.lgj_frm_dat_ev()
    End Sub

    ''' <summary>
    ''' Escape closes the form without resetting busca_val, unlike the Salir menu item.
    ''' </summary>
    Private Sub frm_dat_ev_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub SalirToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        busca_val = 0
        Me.Close()
    End Sub

    Private Sub frm_dat_ev_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' Acts on the item picked from the menu that ListView1_MouseClick built, comparing the clicked
    ''' text with the same localized Dialer or Marcar and Register or Registrar strings, so both
    ''' sets of labels must match exactly. Modes 3 and 4 differ only in which form's TextBox1
    ''' receives the log line: frm_events for 3, frm_seguimiento for 4. Modes 1 and 5 dial the PHONE
    ''' 1 column of the users layout, and mode 6 dials the focused item text. Any error, including a
    ''' missing focused item, is discarded.
    ''' </summary>
    Private Sub ContextMenuStrip1_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ContextMenuStrip1.ItemClicked
        Try
            Dim marcar, registrar As String
            If idioma = "English" Then
                marcar = "Dialer"
                registrar = "Register"
            Else
                marcar = "Marcar"
                registrar = "Registrar"
            End If
            If busca_val = 3 Then
                Dim opc_servc As String = e.ClickedItem.Text.ToString
                If opc_servc = marcar Then
                    If idioma = "English" Then
                        If marcar_telef(ListView1.FocusedItem.Text, "Tellatra", "Tellatra", "Operator-Assisted Dialing") = True Then
                            ' The log line holds the local time as HH:mm:ss, the focused row's
                            ' text, its second column and a fixed marker, appended on a new line.
                            ' Trim removes the leading line break when the box was empty. The line
                            ' is written only when marcar_telef reports True.
                            frm_events.TextBox1.Text = Trim(frm_events.TextBox1.Text & vbNewLine & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " - " & ListView1.FocusedItem.Text & " - " & ListView1.FocusedItem.SubItems(1).Text & " - DIALED NUMBER")
                        End If
                    Else
                        If marcar_telef(ListView1.FocusedItem.Text, "Tellatra", "Tellatra", "Marcado Asistido por Operador") = True Then
                            frm_events.TextBox1.Text = Trim(frm_events.TextBox1.Text & vbNewLine & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " - " & ListView1.FocusedItem.Text & " - " & ListView1.FocusedItem.SubItems(1).Text & " - NUMBERO MARCADO")
                        End If
                    End If
                ElseIf opc_servc = registrar Then
                    ' Register writes the same marker line as a successful dial without calling
                    ' marcar_telef, and then closes this form.
                    If idioma = "English" Then
                        frm_events.TextBox1.Text = Trim(frm_events.TextBox1.Text & vbNewLine & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " - " & ListView1.FocusedItem.Text & " - " & ListView1.FocusedItem.SubItems(1).Text & " - DIALED NUMBER")
                    Else
                        frm_events.TextBox1.Text = Trim(frm_events.TextBox1.Text & vbNewLine & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " - " & ListView1.FocusedItem.Text & " - " & ListView1.FocusedItem.SubItems(1).Text & " - NUMBERO MARCADO")
                    End If
                    Me.Close()
                End If
            ElseIf busca_val = 4 Then
                Dim opc_servc As String = e.ClickedItem.Text.ToString
                If opc_servc = marcar Then
                    If idioma = "English" Then
                        If marcar_telef(ListView1.FocusedItem.Text, "Tellatra", "Tellatra", "Operator-Assisted Dialing") = True Then
                            frm_seguimiento.TextBox1.Text = Trim(frm_seguimiento.TextBox1.Text & vbNewLine & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " - " & ListView1.FocusedItem.Text & " - " & ListView1.FocusedItem.SubItems(1).Text & " - DIALED NUMBER")
                        End If
                    Else
                        If marcar_telef(ListView1.FocusedItem.Text, "Tellatra", "Tellatra", "Marcado Asistido por Operador") = True Then
                            frm_seguimiento.TextBox1.Text = Trim(frm_seguimiento.TextBox1.Text & vbNewLine & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " - " & ListView1.FocusedItem.Text & " - " & ListView1.FocusedItem.SubItems(1).Text & " - NUMBERO MARCADO")
                        End If
                    End If
                ElseIf opc_servc = registrar Then
                    If idioma = "English" Then
                        frm_seguimiento.TextBox1.Text = Trim(frm_seguimiento.TextBox1.Text & vbNewLine & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " - " & ListView1.FocusedItem.Text & " - " & ListView1.FocusedItem.SubItems(1).Text & " - DIALED NUMBER")
                    Else
                        frm_seguimiento.TextBox1.Text = Trim(frm_seguimiento.TextBox1.Text & vbNewLine & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " - " & ListView1.FocusedItem.Text & " - " & ListView1.FocusedItem.SubItems(1).Text & " - NUMBERO MARCADO")
                    End If
                    Me.Close()
                End If
            ElseIf busca_val = 1 Or busca_val = 5 Then
                Dim opc_servc As String = e.ClickedItem.Text.ToString
                If opc_servc = marcar Then
                    ' Subitem 4 is PHONE 1 in the usuarios layout. The Spanish comment text is
                    ' passed whatever idioma is, and the result is not used, so nothing is logged.
                    If marcar_telef(ListView1.FocusedItem.SubItems(4).Text, "Tellatra", "Tellatra", "Marcado Asistido por Operador") = True Then
                    End If
                End If
            ElseIf busca_val = 6 Then
                Dim opc_servc As String = e.ClickedItem.Text.ToString
                If opc_servc = marcar Then
                    ' Mode 6 dials the item text, which is the number column in the emergentes
                    ' layout; the result is ignored, so no log line is written.
                    marcar_telef(ListView1.FocusedItem.Text, "Tellatra", "Tellatra", "Marcado Asistido por Operador")
                End If
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Places a call to numero in one of two ways depending on telefono. When telefono is True, the
    ''' call goes through a JustRemotePhone Application named JustPhone; otherwise it goes through
    ''' TAPI3 RequestMakeCall. Both objects are created up front on either path. The function
    ''' returns True once the request is issued and False on any error. When telefono is True and
    ''' the remote application is not Disconnected, no branch returns, so the function ends with its
    ''' default value, False.
    ''' </summary>
    Private Function marcar_telef(ByVal numero As String, ByVal appname As String, ByVal callparty As String, ByVal coment As String) As Boolean
        Dim remotephone As New JustRemotePhone.RemotePhoneService.Application("JustPhone")
        Dim telefon As New TAPI3Lib.RequestMakeCall
        Try
            If telefono = True Then
                If remotephone.State = ApplicationState.Disconnected Then
                    remotephone.BeginConnect(True)
                    'timer para retraso
                    Dim iAddSecond As Double = 1 / 24 / 60 / 60
                    ' iAddSecond is one second expressed as a fraction of a day, about 0.0000116.
                    ' AddSeconds takes it as a count of seconds, so dInTime lands about 12
                    ' microseconds after the start, and with iDelay at 2 the loop waits roughly 2
                    ' seconds in all.
                    Dim iDelay As Double = 2
                    Dim dInTime, dStartTime As DateTime
                    dStartTime = Now
                    dInTime = dStartTime.AddSeconds(iAddSecond)
                    ' DoEvents keeps the form responsive during the wait and lets the connection
                    ' begun above progress before Phone.Call runs.
                    While Now <= dInTime.AddSeconds(iDelay)
                        System.Windows.Forms.Application.DoEvents()
                    End While
                    ' The call is placed after the wait, and disconnecting is started straight
                    ' away without waiting for it to complete.
                    remotephone.Phone.Call(numero)
                    remotephone.BeginDisconnect()
                    remotephone = Nothing
                    Return True
                End If
            Else
                ' The TAPI request receives the number plus the application name, called party and
                ' comment given by the caller. In this form those are Tellatra, Tellatra and an
                ' operator-assisted dialing note in either language.
                telefon.MakeCall(numero, appname, callparty, coment)
                telefon = Nothing
                Return True
            End If
        Catch
            ' A failure on either path clears both references and the error and reports False, so
            ' callers that check the result skip their log line.
            remotephone = Nothing
            telefon = Nothing
            Err.Clear()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the context menu on each right-click. Modes 3 and 4 get Dialer and Register, modes 1,
    ''' 5 and 6 get Dialer alone, and other modes get nothing. The menu is shown only when the list
    ''' has items and a row is selected, so the ItemClicked handler works on a row the user picked.
    ''' </summary>
    Private Sub ListView1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseClick
        Try
            If e.Button = Windows.Forms.MouseButtons.Right Then
                ContextMenuStrip1.Items.Clear()
                If busca_val = 3 Or busca_val = 4 Then
                    If ListView1.Items.Count > 0 Then
                        If ListView1.SelectedItems.Count > 0 Then
                            With ContextMenuStrip1.Items
                                If idioma = "English" Then
                                    .Add("Dialer")
                                    .Add("Register")
                                Else
                                    .Add("Marcar")
                                    .Add("Registrar")
                                End If
                            End With
                            ContextMenuStrip1.Show(ListView1, e.Location)
                        End If
                    End If
                ElseIf busca_val = 1 Or busca_val = 5 Or busca_val = 6 Then
                    If ListView1.Items.Count > 0 Then
                        If ListView1.SelectedItems.Count > 0 Then
                            With ContextMenuStrip1.Items
                                If idioma = "English" Then
                                    .Add("Dialer")
                                Else
                                    .Add("Marcar")
                                End If
                            End With
                            ContextMenuStrip1.Show(ListView1, e.Location)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Double-click behavior depends on the mode. In mode 1 with a users title, the user's name
    ''' from the second column is appended with the time to frm_events, and the form closes. In mode
    ''' 2, this form closes and the focused account opens in frm_client as a modal dialog. In mode
    ''' 3, the focused row's text is dialed and the form stays open. The checks run in sequence, but
    ''' each acting branch resets busca_val to 0 first, so at most one of them acts.
    ''' </summary>
    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        If busca_val = 1 AndAlso (Microsoft.VisualBasic.Left(Me.Text, 8) = "USUARIOS" Or Microsoft.VisualBasic.Left(Me.Text, 5) = "USERS") Then
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    frm_events.TextBox1.Text = Trim(frm_events.TextBox1.Text & vbNewLine & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " - " & ListView1.FocusedItem.SubItems(1).Text)
                    busca_val = 0
                    Me.Close()
                End If
            End If
        End If
        If busca_val = 2 Then
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    busca_val = 0
                    Me.Close()
                    ' carga_cta receives the first-column text, which is the account in the
                    ' busca_cli layout.
                    frm_client.carga_cta(ListView1.FocusedItem.Text)
                    frm_client.TopLevel = True
                    frm_client.ShowDialog()
                End If
            End If
        End If
        If busca_val = 3 Then
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    ' Resetting busca_val before dialing means a second double-click does nothing
                    ' until a loader sets a mode again.
                    busca_val = 0
                    If idioma = "English" Then
                        If marcar_telef(ListView1.FocusedItem.Text, "Tellatra", "Tellatra", "Operator-Assisted Dialing") = True Then
                        End If
                    Else
                        marcar_telef(ListView1.FocusedItem.Text, "Tellatra", "Tellatra", "Marcado Asistido por Operador")
                    End If
                    busca_val = 0
                End If
            End If
        End If
    End Sub

End Class

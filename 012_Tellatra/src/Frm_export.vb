' Lets the user tick accounts read from the cliente table and writes one XML file per ticked
' account, holding that account's rows from up to 27 tables. Loading the form fills the check-box
' list through act_lv1, the two menu handlers tick or clear every row, and Button1_Click checks
' that something is ticked, asks for a folder and hands its path to exportar. exportar walks the
' list by index, opens one StreamWriter per ticked row and runs one ADODB query per table over the
' connection dbs, escaping every field before it becomes an element. Three sections are filled by
' a second round of queries keyed on ids gathered from an earlier section of the same file. Any
' failed query or file operation ends the whole run with a single error message, and the language
' of the warning messages follows the idioma value.
Imports ADODB
Imports System.IO

''' <summary>
''' The export window. It lists the accounts from cliente with check boxes and writes one XML file
''' per checked account into a chosen folder.
''' </summary>
Public Class Frm_export

    ''' <summary>
    ''' The list is filled once when the form loads and is not refreshed afterwards while the form
    ''' stays open.
    ''' </summary>
    Private Sub Frm_export_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The rows added here are the only input exportar has: it reads each row's Text back as
        ' the account key and its Checked flag as the selection, so whatever act_lv1 puts in the
        ' first column is exactly what gets quoted into every export query and used as the file
        ' name.
        act_lv1()
    End Sub

    ''' <summary>
    ''' Rebuilds the account list from the cliente table. It clears the list first, so calling it
    ''' again does not duplicate rows.
    ''' </summary>
    Private Sub act_lv1()
        ' Each call builds its own recordset on dbs, the same connection every query in this form
        ' uses, so a repeated call does not share cursor position or state with an earlier one.
        Dim rec As Recordset = New Recordset
        Try
            'actualizar datos en listview
            Me.ListView1.Items.Clear()
            ' Only the account and name are loaded here. The full rows are read again at export
            ' time, one query per table per checked account.
            rec.Open("select cuenta,nombre from cliente", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' EOF becomes True once the cursor moves past the last row, and straight away when
            ' cliente has no rows; in that case the loop body never runs, the list stays empty, no
            ' message appears, and Button1_Click will later do nothing at all because it finds no
            ' items.
            While rec.EOF = False
                ' SubItems.Add(1) creates a sub-item whose temporary text "1" is replaced by the
                ' name in the same statement. A DBNull account or name shows as an empty cell. The
                ' list sorts rows ascending as text, so "100" is listed before "20".
                ListView1.Items.Add(rec.Fields("cuenta").Value.ToString).SubItems.Add(1).Text = rec.Fields("nombre").Value.ToString
                ' MoveNext is what lets the loop end; without it EOF would stay False and the same
                ' first row would be added again and again.
                rec.MoveNext()
            End While
            ' This cleanup runs only when the loop finishes normally. A State above zero means the
            ' recordset is open (ADODB's closed state is 0), so Close is called only on an open
            ' recordset and a second Close is not attempted.
            If Not rec Is Nothing Then
                If rec.State > 0 Then rec.Close()
                rec = Nothing
            End If
        Catch ex As Exception
            ' The error is only reported. Items added before the failure remain in the list.
            MsgBox(ex.Message)
            ' Err.Clear resets the Visual Basic Err object, which the runtime also fills when a
            ' Catch block takes an exception, so the error details are not left in Err after the
            ' message has been shown.
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' filename is a folder path. One XML file is written per checked item, in list order, and each
    ''' file is named after its account text.
    ''' </summary>
    Private Sub exportar(filename As String)
        ' cont indexes ListView1.Items from 0 to Count - 1. With three rows it takes 0, 1 and 2;
        ' with an empty list the For body never runs, no file is written, and the routine still
        ' goes on to reset the dialog and show the success message.
        Dim cont As Integer
        ' One writer variable serves every account: each ticked row assigns a new StreamWriter and
        ' the same iteration closes it after the root element, so on a normal run only one export
        ' file is open at a time.
        Dim myStream As StreamWriter
        ' cuenta is the account text prepared for SQL and is the value placed between single
        ' quotes in every per-account query below, whether the table's filter column is cuenta or
        ' cuenta_mst.
        Dim cuenta As String
        Try
            ' The loop runs over every item by index and skips unchecked ones. The file order
            ' follows the sorted list order.
            For cont = 0 To Me.ListView1.Items.Count - 1
                'Reconstruir xml por cada registro marcado
                If Me.ListView1.Items.Item(cont).Checked Then
                    ' The target is folder + "/" + the unescaped account text + ".xml", and False
                    ' overwrites any existing file. Two list rows with the same account text map
                    ' to the same file, so the later row replaces the earlier one. The writer uses
                    ' UTF-8 without a byte order mark, which matches the declaration written
                    ' below.
                    myStream = New StreamWriter(filename + "/" + Me.ListView1.Items.Item(cont).Text + ".xml", False)
                    ' Single quotes are doubled so the account can sit inside the SQL string
                    ' literals below. For example, O'Brien becomes O''Brien. The file name above
                    ' uses the text before this step.
                    cuenta = Me.ListView1.Items.Item(cont).Text.Replace("'", "''")
                    'creando estructura principal
                    myStream.WriteLine("<?xml version=""1.0"" encoding=""utf-8"" standalone=""yes"" ?>")
                    ' The href is relative, so XML viewers look for the stylesheet in the same
                    ' folder as the exported file. This routine writes only the XML.
                    myStream.WriteLine("<?xml-stylesheet type=""text/xsl"" href=""MachineUtil.XSL"" ?>")
                    ' tellatra is the root element; every table section below is written directly
                    ' inside it, one after another, and its closing tag is written only after the
                    ' last section, zonas.
                    myStream.WriteLine("<tellatra>")
                    'cliente
                    myStream.WriteLine("<cliente>")
                    ' Every section has the same shape, a table element wrapping Items and then
                    ' one Item per row. A table without rows still gets an empty Items element.
                    myStream.WriteLine("<Items>")
                    ' rec is declared inside the loop body with an initializer, so each ticked
                    ' account gets a fresh recordset; every numbered recordset below is declared
                    ' the same way and is local to the account being written.
                    Dim rec As Recordset = New Recordset
                    ' select * fetches every column, but only the columns named in the lines below
                    ' are written, in the order of those lines, whatever order the table itself
                    ' uses. A named column that the table does not have makes the Fields lookup
                    ' throw, which jumps to the Catch and ends the whole export, so renaming or
                    ' dropping a column means changing its line here too.
                    rec.Open("select * from cliente where cuenta = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    ' Only the first matching row is written, so this section holds at most one
                    ' Item. When the account has no cliente row, it holds an empty Items element.
                    If rec.EOF = False Then
                        ' Each field becomes one element named after its column, on a line of its
                        ' own. For example, a nombre of Tom & Jerry is written as <nombre>Tom
                        ' &amp; Jerry</nombre>, and a nombre holding <b> is written as &lt;b&gt;,
                        ' so the file stays well-formed whatever text the row holds.
                        myStream.WriteLine("<Item>")
                        ' Field values are written as their ToString text, with XML's special
                        ' characters escaped. A DBNull field produces an empty element.
                        myStream.WriteLine("<cuenta>" + Security.SecurityElement.Escape(rec.Fields("cuenta").Value.ToString) + "</cuenta>")
                        myStream.WriteLine("<nombre>" + Security.SecurityElement.Escape(rec.Fields("nombre").Value.ToString) + "</nombre>")
                        myStream.WriteLine("<direccion>" + Security.SecurityElement.Escape(rec.Fields("direccion").Value.ToString) + "</direccion>")
                        myStream.WriteLine("<ciudad>" + Security.SecurityElement.Escape(rec.Fields("ciudad").Value.ToString) + "</ciudad>")
                        ' Escape only replaces the five XML special characters (&, <, >, " and '),
                        ' so text that spans several lines, such as a long nota, keeps its line
                        ' breaks inside the element exactly as stored.
                        myStream.WriteLine("<nota>" + Security.SecurityElement.Escape(rec.Fields("nota").Value.ToString) + "</nota>")
                        myStream.WriteLine("<estacion>" + Security.SecurityElement.Escape(rec.Fields("estacion").Value.ToString) + "</estacion>")
                        myStream.WriteLine("<ruc>" + Security.SecurityElement.Escape(rec.Fields("ruc").Value.ToString) + "</ruc>")
                        myStream.WriteLine("<cid>" + Security.SecurityElement.Escape(rec.Fields("cid").Value.ToString) + "</cid>")
                        myStream.WriteLine("<num_id>" + Security.SecurityElement.Escape(rec.Fields("num_id").Value.ToString) + "</num_id>")
                        ' Date values come from ToString, so their text follows the current
                        ' culture of the machine that runs the export.
                        myStream.WriteLine("<ini_monitoreo>" + Security.SecurityElement.Escape(rec.Fields("ini_monitoreo").Value.ToString) + "</ini_monitoreo>")
                        ' A value that contains ampersands, as a web address with query parameters
                        ' usually does, is written with each & turned into &amp;; any XML reader
                        ' turns it back into the original text when the file is read.
                        myStream.WriteLine("<maps_google>" + Security.SecurityElement.Escape(rec.Fields("maps_google").Value.ToString) + "</maps_google>")
                        ' The Item is opened and closed inside the same If, so an account without
                        ' a cliente row leaves no half-written Item behind, only the empty Items
                        ' wrapper that follows.
                        myStream.WriteLine("</Item>")
                    End If
                    ' Each recordset is closed before the next table is queried. The nested tipo
                    ' lookups further down open only after their conf recordset has been closed,
                    ' so on a normal run at most one recordset for this account is open at any
                    ' moment.
                    rec.Close()
                    rec = Nothing
                    ' The closing Items and section tags are written after the If, outside it, so
                    ' they appear whether or not a cliente row was found for the account.
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</cliente>")
                    'accesso_php
                    myStream.WriteLine("<accesso_php>")
                    myStream.WriteLine("<Items>")
                    ' accesso_php is filtered by the same quoted cuenta value as cliente and, like
                    ' cliente, keeps only its first matching row.
                    Dim rec2 As Recordset = New Recordset
                    rec2.Open("select * from accesso_php where cuenta = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    ' Single row only. Any further accesso_php rows for the account are not
                    ' exported.
                    If rec2.EOF = False Then
                        ' Several element names in this Item, such as cuenta, usuario, telefono1
                        ' and cargo, also appear in other sections of the same file, so a reader
                        ' of the export has to look at the enclosing section element, not the
                        ' element name alone, to know which table a value came from.
                        myStream.WriteLine("<Item>")
                        myStream.WriteLine("<cuenta>" + Security.SecurityElement.Escape(rec2.Fields("cuenta").Value.ToString) + "</cuenta>")
                        myStream.WriteLine("<apellidos>" + Security.SecurityElement.Escape(rec2.Fields("apellidos").Value.ToString) + "</apellidos>")
                        myStream.WriteLine("<nombres>" + Security.SecurityElement.Escape(rec2.Fields("nombres").Value.ToString) + "</nombres>")
                        myStream.WriteLine("<empresa>" + Security.SecurityElement.Escape(rec2.Fields("empresa").Value.ToString) + "</empresa>")
                        myStream.WriteLine("<cargo>" + Security.SecurityElement.Escape(rec2.Fields("cargo").Value.ToString) + "</cargo>")
                        myStream.WriteLine("<correo>" + Security.SecurityElement.Escape(rec2.Fields("correo").Value.ToString) + "</correo>")
                        myStream.WriteLine("<usuario>" + Security.SecurityElement.Escape(rec2.Fields("usuario").Value.ToString) + "</usuario>")
                        myStream.WriteLine("<clave>" + Security.SecurityElement.Escape(rec2.Fields("clave").Value.ToString) + "</clave>")
                        myStream.WriteLine("<telefono1>" + Security.SecurityElement.Escape(rec2.Fields("telefono1").Value.ToString) + "</telefono1>")
                        myStream.WriteLine("<telefono2>" + Security.SecurityElement.Escape(rec2.Fields("telefono2").Value.ToString) + "</telefono2>")
                        myStream.WriteLine("<mensaje>" + Security.SecurityElement.Escape(rec2.Fields("mensaje").Value.ToString) + "</mensaje>")
                        myStream.WriteLine("<nivel>" + Security.SecurityElement.Escape(rec2.Fields("nivel").Value.ToString) + "</nivel>")
                        myStream.WriteLine("</Item>")
                    End If
                    rec2.Close()
                    rec2 = Nothing
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</accesso_php>")
                    'camaraip
                    myStream.WriteLine("<camaraip>")
                    myStream.WriteLine("<Items>")
                    ' camaraip writes every matching row, unlike the single-row sections above it.
                    ' An account with three camaraip rows gets three Item elements here, and one
                    ' with none still gets an empty Items wrapper.
                    Dim rec3 As Recordset = New Recordset
                    ' This table is keyed by cuenta_mst, while others use cuenta. The filter
                    ' column has to match each table's own key name.
                    rec3.Open("select * from camaraip where cuenta_mst = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    ' This While loop is the multi-row pattern that most sections use: write one
                    ' Item, advance, stop at EOF. Four sections (cliente, accesso_php, panel and
                    ' polling) use an If instead and keep only the first row returned.
                    While rec3.EOF = False
                        myStream.WriteLine("<Item>")
                        ' Element names are the literal tag text in each line, and XML names are
                        ' case-sensitive: this section writes direccion_IP while panel writes
                        ' direccion_ip, so a reader of the file sees two different element names
                        ' even though the text differs only in case.
                        myStream.WriteLine("<cuenta_mst>" + Security.SecurityElement.Escape(rec3.Fields("cuenta_mst").Value.ToString) + "</cuenta_mst>")
                        myStream.WriteLine("<nom_cuenta>" + Security.SecurityElement.Escape(rec3.Fields("nom_cuenta").Value.ToString) + "</nom_cuenta>")
                        myStream.WriteLine("<direccion_IP>" + Security.SecurityElement.Escape(rec3.Fields("direccion_IP").Value.ToString) + "</direccion_IP>")
                        myStream.WriteLine("<chrome>" + Security.SecurityElement.Escape(rec3.Fields("chrome").Value.ToString) + "</chrome>")
                        myStream.WriteLine("<id_cli>" + Security.SecurityElement.Escape(rec3.Fields("id_cli").Value.ToString) + "</id_cli>")
                        myStream.WriteLine("<area>" + Security.SecurityElement.Escape(rec3.Fields("area").Value.ToString) + "</area>")
                        myStream.WriteLine("<zona>" + Security.SecurityElement.Escape(rec3.Fields("zona").Value.ToString) + "</zona>")
                        myStream.WriteLine("<usuario>" + Security.SecurityElement.Escape(rec3.Fields("usuario").Value.ToString) + "</usuario>")
                        myStream.WriteLine("<password>" + Security.SecurityElement.Escape(rec3.Fields("password").Value.ToString) + "</password>")
                        myStream.WriteLine("<grabador>" + Security.SecurityElement.Escape(rec3.Fields("grabador").Value.ToString) + "</grabador>")
                        myStream.WriteLine("<vlc_player>" + Security.SecurityElement.Escape(rec3.Fields("vlc_player").Value.ToString) + "</vlc_player>")
                        myStream.WriteLine("</Item>")
                        rec3.MoveNext()
                    End While
                    rec3.Close()
                    rec3 = Nothing
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</camaraip>")
                    'correos_conf
                    myStream.WriteLine("<correos_conf>")
                    myStream.WriteLine("<Items>")
                    ' correos_conf and correos_tipo are both read by account alone. Nothing in
                    ' this routine joins the two tables, so their Items simply appear as
                    ' neighbouring sections in the file.
                    Dim rec4 As Recordset = New Recordset
                    rec4.Open("select * from correos_conf where cuenta = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    ' Every matching row is written, and an account with none still gets an empty
                    ' Items element.
                    While rec4.EOF = False
                        myStream.WriteLine("<Item>")
                        myStream.WriteLine("<cuenta>" + Security.SecurityElement.Escape(rec4.Fields("cuenta").Value.ToString) + "</cuenta>")
                        myStream.WriteLine("<referencia>" + Security.SecurityElement.Escape(rec4.Fields("referencia").Value.ToString) + "</referencia>")
                        myStream.WriteLine("<mail>" + Security.SecurityElement.Escape(rec4.Fields("mail").Value.ToString) + "</mail>")
                        ' This id is written to the file only; unlike the id in
                        ' correos_tag_gprs_conf below, it is not gathered for a later query.
                        myStream.WriteLine("<id>" + Security.SecurityElement.Escape(rec4.Fields("id").Value.ToString) + "</id>")
                        myStream.WriteLine("</Item>")
                        rec4.MoveNext()
                    End While
                    rec4.Close()
                    rec4 = Nothing
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</correos_conf>")
                    'correos_tipo
                    myStream.WriteLine("<correos_tipo>")
                    myStream.WriteLine("<Items>")
                    Dim rec5 As Recordset = New Recordset
                    ' correos_tipo rows are chosen by the account filter, and each row's id_mail
                    ' is written as stored; no lookup by id is made for this section.
                    rec5.Open("select * from correos_tipo where cuenta = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    While rec5.EOF = False
                        myStream.WriteLine("<Item>")
                        myStream.WriteLine("<cuenta>" + Security.SecurityElement.Escape(rec5.Fields("cuenta").Value.ToString) + "</cuenta>")
                        myStream.WriteLine("<tipo>" + Security.SecurityElement.Escape(rec5.Fields("tipo").Value.ToString) + "</tipo>")
                        myStream.WriteLine("<id_mail>" + Security.SecurityElement.Escape(rec5.Fields("id_mail").Value.ToString) + "</id_mail>")
                        myStream.WriteLine("</Item>")
                        rec5.MoveNext()
                    End While
                    rec5.Close()
                    rec5 = Nothing
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</correos_tipo>")
                    'correos_tag_gprs_conf
                    Dim countcorreostag As Integer = 0
                    ' This stays Nothing when the conf query returns no rows. The check before
                    ' correos_tag_gprs_tipo then leaves that whole section out of the file.
                    Dim id_corteotagg() As String = Nothing
                    ' The conf section itself is written even when its query returns no rows; only
                    ' the tipo section that follows depends on the ids gathered here.
                    myStream.WriteLine("<correos_tag_gprs_conf>")
                    myStream.WriteLine("<Items>")
                    Dim rec6 As Recordset = New Recordset
                    ' The id field of each row is both written out and gathered for the
                    ' correos_tag_gprs_tipo lookup that follows.
                    rec6.Open("select * from correos_tag_gprs_conf where cuenta = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    ' Each pass writes one Item and then appends that row's id, so the ids array
                    ' holds them in the same order as the Items written above it, and the tipo
                    ' section below is written in that order too.
                    While rec6.EOF = False
                        myStream.WriteLine("<Item>")
                        myStream.WriteLine("<cuenta>" + Security.SecurityElement.Escape(rec6.Fields("cuenta").Value.ToString) + "</cuenta>")
                        myStream.WriteLine("<tag>" + Security.SecurityElement.Escape(rec6.Fields("tag").Value.ToString) + "</tag>")
                        myStream.WriteLine("<referencia>" + Security.SecurityElement.Escape(rec6.Fields("referencia").Value.ToString) + "</referencia>")
                        ' The id column is read twice from the same row: once here to be written
                        ' as an element, and once after the Item to be stored for the tipo lookup.
                        myStream.WriteLine("<id>" + Security.SecurityElement.Escape(rec6.Fields("id").Value.ToString) + "</id>")
                        myStream.WriteLine("<mail>" + Security.SecurityElement.Escape(rec6.Fields("mail").Value.ToString) + "</mail>")
                        myStream.WriteLine("</Item>")
                        ' The array grows by one slot per row. After n rows it holds n ids at
                        ' indices 0 to n-1; with 3 rows the sizes go 1, 2, 3 and the ids sit at 0,
                        ' 1 and 2.
                        ReDim Preserve id_corteotagg(countcorreostag)
                        ' The id is stored as its ToString text. A DBNull id is stored as an empty
                        ' string rather than skipped, so the number of stored ids equals the
                        ' number of conf rows written.
                        id_corteotagg(countcorreostag) = rec6.Fields("id").Value.ToString
                        ' countcorreostag is both the next free index and, after the loop, the
                        ' number of rows read. With 2 rows it ends at 2 while the array's upper
                        ' bound is 1, and with no rows it stays 0 and the array stays Nothing.
                        countcorreostag = countcorreostag + 1
                        rec6.MoveNext()
                    End While
                    rec6.Close()
                    rec6 = Nothing
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</correos_tag_gprs_conf>")
                    'correos_tag_gprs_tipo
                    If id_corteotagg IsNot Nothing AndAlso id_corteotagg.Length > 0 Then
                        myStream.WriteLine("<correos_tag_gprs_tipo>")
                        myStream.WriteLine("<Items>")
                        ' Each gathered id runs its own query, and all matches go under one shared
                        ' Items element. If an id appears twice in the array, its tipo rows are
                        ' written twice.
                        For Each valui As String In id_corteotagg
                            ' A fresh recordset is built for each id. With gathered ids 5 and 9,
                            ' two queries run, one per id, and the rows matching 5 are all written
                            ' before any row matching 9.
                            Dim rec7 As Recordset = New Recordset
                            ' The id came from the database, so its quotes are doubled again
                            ' before it goes into the literal. A DBNull id becomes "" and matches
                            ' rows whose id_mail is an empty string.
                            rec7.Open("select * from correos_tag_gprs_tipo where id_mail = '" & Replace(valui, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            ' Rows for one id come in the order the database returns them; the
                            ' query has no ORDER BY, so that order is not fixed by this code.
                            While rec7.EOF = False
                                myStream.WriteLine("<Item>")
                                ' These Items carry no cuenta element; the account they belong to
                                ' is shown only by the file they sit in and by the conf id they
                                ' were looked up with.
                                myStream.WriteLine("<tag>" + Security.SecurityElement.Escape(rec7.Fields("tag").Value.ToString) + "</tag>")
                                myStream.WriteLine("<tipo>" + Security.SecurityElement.Escape(rec7.Fields("tipo").Value.ToString) + "</tipo>")
                                ' id_mail is written back into each Item, so every row in this
                                ' section shows which gathered conf id brought it into the file.
                                myStream.WriteLine("<id_mail>" + Security.SecurityElement.Escape(rec7.Fields("id_mail").Value.ToString) + "</id_mail>")
                                myStream.WriteLine("</Item>")
                                rec7.MoveNext()
                            End While
                            rec7.Close()
                            rec7 = Nothing
                        Next
                        ' The Items and section tags are closed once, after every id has been
                        ' processed, inside the same If that opened them, so the section is
                        ' well-formed whatever number of ids was gathered.
                        myStream.WriteLine("</Items>")
                        myStream.WriteLine("</correos_tag_gprs_tipo>")
                    End If
                    'emergentes
                    myStream.WriteLine("<emergentes>")
                    myStream.WriteLine("<Items>")
                    Dim rec8 As Recordset = New Recordset
                    ' emergentes is filtered on cuenta_mst. From here down to zonas, every section
                    ' keyed by account uses cuenta_mst except polling and the sms and whats
                    ' blocks, which use cuenta; the sms and whats tag_gprs tipo lookups use id_sms
                    ' instead.
                    rec8.Open("select * from emergentes where cuenta_mst = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    While rec8.EOF = False
                        myStream.WriteLine("<Item>")
                        ' The order of elements inside an Item is fixed by these lines, not by the
                        ' table: here numero comes first and the cuenta_mst key comes last, while
                        ' most other sections start with their key.
                        myStream.WriteLine("<numero>" + Security.SecurityElement.Escape(rec8.Fields("numero").Value.ToString) + "</numero>")
                        myStream.WriteLine("<nombre>" + Security.SecurityElement.Escape(rec8.Fields("nombre").Value.ToString) + "</nombre>")
                        myStream.WriteLine("<relacion>" + Security.SecurityElement.Escape(rec8.Fields("relacion").Value.ToString) + "</relacion>")
                        myStream.WriteLine("<prioridad>" + Security.SecurityElement.Escape(rec8.Fields("prioridad").Value.ToString) + "</prioridad>")
                        myStream.WriteLine("<observacion>" + Security.SecurityElement.Escape(rec8.Fields("observacion").Value.ToString) + "</observacion>")
                        myStream.WriteLine("<cuenta_mst>" + Security.SecurityElement.Escape(rec8.Fields("cuenta_mst").Value.ToString) + "</cuenta_mst>")
                        myStream.WriteLine("</Item>")
                        rec8.MoveNext()
                    End While
                    rec8.Close()
                    rec8 = Nothing
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</emergentes>")
                    'horarios
                    myStream.WriteLine("<horario>")
                    myStream.WriteLine("<Items>")
                    Dim rec9 As Recordset = New Recordset
                    ' One Item per horario row. The per-day columns are written in the fixed order
                    ' listed below.
                    rec9.Open("select * from horario where cuenta_mst = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    ' Each horario row yields one Item of 67 elements. Every one of those columns
                    ' has to exist in the table, because a single missing name makes the Fields
                    ' lookup throw and stops the export for this and every later ticked account.
                    While rec9.EOF = False
                        myStream.WriteLine("<Item>")
                        myStream.WriteLine("<cuenta_mst>" + Security.SecurityElement.Escape(rec9.Fields("cuenta_mst").Value.ToString) + "</cuenta_mst>")
                        myStream.WriteLine("<apertura>" + Security.SecurityElement.Escape(rec9.Fields("apertura").Value.ToString) + "</apertura>")
                        myStream.WriteLine("<cierre>" + Security.SecurityElement.Escape(rec9.Fields("cierre").Value.ToString) + "</cierre>")
                        myStream.WriteLine("<activo1>" + Security.SecurityElement.Escape(rec9.Fields("activo1").Value.ToString) + "</activo1>")
                        myStream.WriteLine("<activo2>" + Security.SecurityElement.Escape(rec9.Fields("activo2").Value.ToString) + "</activo2>")
                        ' num_part and particion here are the same column names that particiones,
                        ' usuarios and zonas also write, each section from its own table, so a
                        ' file can hold the same value several times under different sections.
                        myStream.WriteLine("<num_part>" + Security.SecurityElement.Escape(rec9.Fields("num_part").Value.ToString) + "</num_part>")
                        myStream.WriteLine("<particion>" + Security.SecurityElement.Escape(rec9.Fields("particion").Value.ToString) + "</particion>")
                        myStream.WriteLine("<nom_cuenta>" + Security.SecurityElement.Escape(rec9.Fields("nom_cuenta").Value.ToString) + "</nom_cuenta>")
                        myStream.WriteLine("<id_cli>" + Security.SecurityElement.Escape(rec9.Fields("id_cli").Value.ToString) + "</id_cli>")
                        myStream.WriteLine("<id_part>" + Security.SecurityElement.Escape(rec9.Fields("id_part").Value.ToString) + "</id_part>")
                        ' The per-day lines follow the same ap1, ap2, ci1, ci2 pattern for each of
                        ' the seven prefixes from lun to dom, four lines per prefix, 28 lines in
                        ' all; adding a column means adding its line in the matching place.
                        myStream.WriteLine("<lun_ap1>" + Security.SecurityElement.Escape(rec9.Fields("lun_ap1").Value.ToString) + "</lun_ap1>")
                        myStream.WriteLine("<lun_ap2>" + Security.SecurityElement.Escape(rec9.Fields("lun_ap2").Value.ToString) + "</lun_ap2>")
                        myStream.WriteLine("<lun_ci1>" + Security.SecurityElement.Escape(rec9.Fields("lun_ci1").Value.ToString) + "</lun_ci1>")
                        myStream.WriteLine("<lun_ci2>" + Security.SecurityElement.Escape(rec9.Fields("lun_ci2").Value.ToString) + "</lun_ci2>")
                        myStream.WriteLine("<mar_ap1>" + Security.SecurityElement.Escape(rec9.Fields("mar_ap1").Value.ToString) + "</mar_ap1>")
                        myStream.WriteLine("<mar_ap2>" + Security.SecurityElement.Escape(rec9.Fields("mar_ap2").Value.ToString) + "</mar_ap2>")
                        myStream.WriteLine("<mar_ci1>" + Security.SecurityElement.Escape(rec9.Fields("mar_ci1").Value.ToString) + "</mar_ci1>")
                        myStream.WriteLine("<mar_ci2>" + Security.SecurityElement.Escape(rec9.Fields("mar_ci2").Value.ToString) + "</mar_ci2>")
                        myStream.WriteLine("<mie_ap1>" + Security.SecurityElement.Escape(rec9.Fields("mie_ap1").Value.ToString) + "</mie_ap1>")
                        myStream.WriteLine("<mie_ap2>" + Security.SecurityElement.Escape(rec9.Fields("mie_ap2").Value.ToString) + "</mie_ap2>")
                        myStream.WriteLine("<mie_ci1>" + Security.SecurityElement.Escape(rec9.Fields("mie_ci1").Value.ToString) + "</mie_ci1>")
                        myStream.WriteLine("<mie_ci2>" + Security.SecurityElement.Escape(rec9.Fields("mie_ci2").Value.ToString) + "</mie_ci2>")
                        myStream.WriteLine("<jue_ap1>" + Security.SecurityElement.Escape(rec9.Fields("jue_ap1").Value.ToString) + "</jue_ap1>")
                        myStream.WriteLine("<jue_ap2>" + Security.SecurityElement.Escape(rec9.Fields("jue_ap2").Value.ToString) + "</jue_ap2>")
                        myStream.WriteLine("<jue_ci1>" + Security.SecurityElement.Escape(rec9.Fields("jue_ci1").Value.ToString) + "</jue_ci1>")
                        myStream.WriteLine("<jue_ci2>" + Security.SecurityElement.Escape(rec9.Fields("jue_ci2").Value.ToString) + "</jue_ci2>")
                        myStream.WriteLine("<vie_ap1>" + Security.SecurityElement.Escape(rec9.Fields("vie_ap1").Value.ToString) + "</vie_ap1>")
                        myStream.WriteLine("<vie_ap2>" + Security.SecurityElement.Escape(rec9.Fields("vie_ap2").Value.ToString) + "</vie_ap2>")
                        myStream.WriteLine("<vie_ci1>" + Security.SecurityElement.Escape(rec9.Fields("vie_ci1").Value.ToString) + "</vie_ci1>")
                        myStream.WriteLine("<vie_ci2>" + Security.SecurityElement.Escape(rec9.Fields("vie_ci2").Value.ToString) + "</vie_ci2>")
                        myStream.WriteLine("<sab_ap1>" + Security.SecurityElement.Escape(rec9.Fields("sab_ap1").Value.ToString) + "</sab_ap1>")
                        myStream.WriteLine("<sab_ap2>" + Security.SecurityElement.Escape(rec9.Fields("sab_ap2").Value.ToString) + "</sab_ap2>")
                        myStream.WriteLine("<sab_ci1>" + Security.SecurityElement.Escape(rec9.Fields("sab_ci1").Value.ToString) + "</sab_ci1>")
                        myStream.WriteLine("<sab_ci2>" + Security.SecurityElement.Escape(rec9.Fields("sab_ci2").Value.ToString) + "</sab_ci2>")
                        myStream.WriteLine("<dom_ap1>" + Security.SecurityElement.Escape(rec9.Fields("dom_ap1").Value.ToString) + "</dom_ap1>")
                        myStream.WriteLine("<dom_ap2>" + Security.SecurityElement.Escape(rec9.Fields("dom_ap2").Value.ToString) + "</dom_ap2>")
                        myStream.WriteLine("<dom_ci1>" + Security.SecurityElement.Escape(rec9.Fields("dom_ci1").Value.ToString) + "</dom_ci1>")
                        myStream.WriteLine("<dom_ci2>" + Security.SecurityElement.Escape(rec9.Fields("dom_ci2").Value.ToString) + "</dom_ci2>")
                        ' The ret_ape group lists the seven prefixes once each; the ret_ing and
                        ' ret_sal group after it alternates the two per prefix, and the ret_cie
                        ' group lists the prefixes once more before ret_cie_activo closes the
                        ' Item.
                        myStream.WriteLine("<ret_ape_lun>" + Security.SecurityElement.Escape(rec9.Fields("ret_ape_lun").Value.ToString) + "</ret_ape_lun>")
                        myStream.WriteLine("<ret_ape_mar>" + Security.SecurityElement.Escape(rec9.Fields("ret_ape_mar").Value.ToString) + "</ret_ape_mar>")
                        myStream.WriteLine("<ret_ape_mie>" + Security.SecurityElement.Escape(rec9.Fields("ret_ape_mie").Value.ToString) + "</ret_ape_mie>")
                        myStream.WriteLine("<ret_ape_jue>" + Security.SecurityElement.Escape(rec9.Fields("ret_ape_jue").Value.ToString) + "</ret_ape_jue>")
                        myStream.WriteLine("<ret_ape_vie>" + Security.SecurityElement.Escape(rec9.Fields("ret_ape_vie").Value.ToString) + "</ret_ape_vie>")
                        myStream.WriteLine("<ret_ape_sab>" + Security.SecurityElement.Escape(rec9.Fields("ret_ape_sab").Value.ToString) + "</ret_ape_sab>")
                        myStream.WriteLine("<ret_ape_dom>" + Security.SecurityElement.Escape(rec9.Fields("ret_ape_dom").Value.ToString) + "</ret_ape_dom>")
                        myStream.WriteLine("<ret_ing_lun>" + Security.SecurityElement.Escape(rec9.Fields("ret_ing_lun").Value.ToString) + "</ret_ing_lun>")
                        myStream.WriteLine("<ret_sal_lun>" + Security.SecurityElement.Escape(rec9.Fields("ret_sal_lun").Value.ToString) + "</ret_sal_lun>")
                        myStream.WriteLine("<ret_ing_mar>" + Security.SecurityElement.Escape(rec9.Fields("ret_ing_mar").Value.ToString) + "</ret_ing_mar>")
                        myStream.WriteLine("<ret_sal_mar>" + Security.SecurityElement.Escape(rec9.Fields("ret_sal_mar").Value.ToString) + "</ret_sal_mar>")
                        myStream.WriteLine("<ret_ing_mie>" + Security.SecurityElement.Escape(rec9.Fields("ret_ing_mie").Value.ToString) + "</ret_ing_mie>")
                        myStream.WriteLine("<ret_sal_mie>" + Security.SecurityElement.Escape(rec9.Fields("ret_sal_mie").Value.ToString) + "</ret_sal_mie>")
                        myStream.WriteLine("<ret_ing_jue>" + Security.SecurityElement.Escape(rec9.Fields("ret_ing_jue").Value.ToString) + "</ret_ing_jue>")
                        myStream.WriteLine("<ret_sal_jue>" + Security.SecurityElement.Escape(rec9.Fields("ret_sal_jue").Value.ToString) + "</ret_sal_jue>")
                        myStream.WriteLine("<ret_ing_vie>" + Security.SecurityElement.Escape(rec9.Fields("ret_ing_vie").Value.ToString) + "</ret_ing_vie>")
                        myStream.WriteLine("<ret_sal_vie>" + Security.SecurityElement.Escape(rec9.Fields("ret_sal_vie").Value.ToString) + "</ret_sal_vie>")
                        myStream.WriteLine("<ret_ing_sab>" + Security.SecurityElement.Escape(rec9.Fields("ret_ing_sab").Value.ToString) + "</ret_ing_sab>")
                        myStream.WriteLine("<ret_sal_sab>" + Security.SecurityElement.Escape(rec9.Fields("ret_sal_sab").Value.ToString) + "</ret_sal_sab>")
                        myStream.WriteLine("<ret_ing_dom>" + Security.SecurityElement.Escape(rec9.Fields("ret_ing_dom").Value.ToString) + "</ret_ing_dom>")
                        myStream.WriteLine("<ret_sal_dom>" + Security.SecurityElement.Escape(rec9.Fields("ret_sal_dom").Value.ToString) + "</ret_sal_dom>")
                        myStream.WriteLine("<ret_cie_lun>" + Security.SecurityElement.Escape(rec9.Fields("ret_cie_lun").Value.ToString) + "</ret_cie_lun>")
                        myStream.WriteLine("<ret_cie_mar>" + Security.SecurityElement.Escape(rec9.Fields("ret_cie_mar").Value.ToString) + "</ret_cie_mar>")
                        myStream.WriteLine("<ret_cie_mie>" + Security.SecurityElement.Escape(rec9.Fields("ret_cie_mie").Value.ToString) + "</ret_cie_mie>")
                        myStream.WriteLine("<ret_cie_jue>" + Security.SecurityElement.Escape(rec9.Fields("ret_cie_jue").Value.ToString) + "</ret_cie_jue>")
                        myStream.WriteLine("<ret_cie_vie>" + Security.SecurityElement.Escape(rec9.Fields("ret_cie_vie").Value.ToString) + "</ret_cie_vie>")
                        myStream.WriteLine("<ret_cie_sab>" + Security.SecurityElement.Escape(rec9.Fields("ret_cie_sab").Value.ToString) + "</ret_cie_sab>")
                        myStream.WriteLine("<ret_cie_dom>" + Security.SecurityElement.Escape(rec9.Fields("ret_cie_dom").Value.ToString) + "</ret_cie_dom>")
                        myStream.WriteLine("<ret_cie_activo>" + Security.SecurityElement.Escape(rec9.Fields("ret_cie_activo").Value.ToString) + "</ret_cie_activo>")
                        myStream.WriteLine("</Item>")
                        rec9.MoveNext()
                    End While
                    rec9.Close()
                    rec9 = Nothing
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</horario>")
                    'panel
                    myStream.WriteLine("<panel>")
                    myStream.WriteLine("<Items>")
                    Dim rec10 As Recordset = New Recordset
                    rec10.Open("select * from panel where cuenta_mst = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    ' Single row only, so at most one panel Item is written per account.
                    If rec10.EOF = False Then
                        ' The panel Item writes 17 elements, and its date field fecha_inst goes
                        ' through ToString like every other value; a DBNull date becomes an empty
                        ' element, not a default date.
                        myStream.WriteLine("<Item>")
                        myStream.WriteLine("<cuenta_mst>" + Security.SecurityElement.Escape(rec10.Fields("cuenta_mst").Value.ToString) + "</cuenta_mst>")
                        myStream.WriteLine("<marca>" + Security.SecurityElement.Escape(rec10.Fields("marca").Value.ToString) + "</marca>")
                        myStream.WriteLine("<modelo>" + Security.SecurityElement.Escape(rec10.Fields("modelo").Value.ToString) + "</modelo>")
                        myStream.WriteLine("<nom_cuenta>" + Security.SecurityElement.Escape(rec10.Fields("nom_cuenta").Value.ToString) + "</nom_cuenta>")
                        myStream.WriteLine("<version>" + Security.SecurityElement.Escape(rec10.Fields("version").Value.ToString) + "</version>")
                        myStream.WriteLine("<ubicacion>" + Security.SecurityElement.Escape(rec10.Fields("ubicacion").Value.ToString) + "</ubicacion>")
                        myStream.WriteLine("<direccion_ip>" + Security.SecurityElement.Escape(rec10.Fields("direccion_ip").Value.ToString) + "</direccion_ip>")
                        myStream.WriteLine("<numero>" + Security.SecurityElement.Escape(rec10.Fields("numero").Value.ToString) + "</numero>")
                        myStream.WriteLine("<bkp_numero>" + Security.SecurityElement.Escape(rec10.Fields("bkp_numero").Value.ToString) + "</bkp_numero>")
                        ' The installation date text follows the current culture, the same as the
                        ' other date fields.
                        myStream.WriteLine("<fecha_inst>" + Security.SecurityElement.Escape(rec10.Fields("fecha_inst").Value.ToString) + "</fecha_inst>")
                        myStream.WriteLine("<observaciones>" + Security.SecurityElement.Escape(rec10.Fields("observaciones").Value.ToString) + "</observaciones>")
                        myStream.WriteLine("<tecnico>" + Security.SecurityElement.Escape(rec10.Fields("tecnico").Value.ToString) + "</tecnico>")
                        myStream.WriteLine("<coaccion_cod>" + Security.SecurityElement.Escape(rec10.Fields("coaccion_cod").Value.ToString) + "</coaccion_cod>")
                        myStream.WriteLine("<master_cod>" + Security.SecurityElement.Escape(rec10.Fields("master_cod").Value.ToString) + "</master_cod>")
                        myStream.WriteLine("<install_cod>" + Security.SecurityElement.Escape(rec10.Fields("install_cod").Value.ToString) + "</install_cod>")
                        myStream.WriteLine("<dls_cod>" + Security.SecurityElement.Escape(rec10.Fields("dls_cod").Value.ToString) + "</dls_cod>")
                        myStream.WriteLine("</Item>")

                    End If
                    rec10.Close()
                    rec10 = Nothing
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</panel>")
                    'particiones
                    myStream.WriteLine("<particiones>")
                    myStream.WriteLine("<Items>")
                    Dim rec11 As Recordset = New Recordset
                    ' Every particiones row for the account is written, one Item per row.
                    rec11.Open("select * from particiones where cuenta_mst = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    ' Each particiones row becomes one Item, in the order the database returns
                    ' them, since the query has no ORDER BY; two exports of the same data may
                    ' therefore list rows in a different order.
                    While rec11.EOF = False
                        myStream.WriteLine("<Item>")
                        myStream.WriteLine("<cuenta_mst>" + Security.SecurityElement.Escape(rec11.Fields("cuenta_mst").Value.ToString) + "</cuenta_mst>")
                        myStream.WriteLine("<num_part>" + Security.SecurityElement.Escape(rec11.Fields("num_part").Value.ToString) + "</num_part>")
                        myStream.WriteLine("<nom_cuenta>" + Security.SecurityElement.Escape(rec11.Fields("nom_cuenta").Value.ToString) + "</nom_cuenta>")
                        myStream.WriteLine("<particion>" + Security.SecurityElement.Escape(rec11.Fields("particion").Value.ToString) + "</particion>")
                        myStream.WriteLine("<sia>" + Security.SecurityElement.Escape(rec11.Fields("sia").Value.ToString) + "</sia>")
                        myStream.WriteLine("<tabla>" + Security.SecurityElement.Escape(rec11.Fields("tabla").Value.ToString) + "</tabla>")
                        myStream.WriteLine("<test>" + Security.SecurityElement.Escape(rec11.Fields("test").Value.ToString) + "</test>")
                        myStream.WriteLine("<llamada>" + Security.SecurityElement.Escape(rec11.Fields("llamada").Value.ToString) + "</llamada>")
                        myStream.WriteLine("<inactividad>" + Security.SecurityElement.Escape(rec11.Fields("inactividad").Value.ToString) + "</inactividad>")
                        myStream.WriteLine("<fecha_inact>" + Security.SecurityElement.Escape(rec11.Fields("fecha_inact").Value.ToString) + "</fecha_inact>")
                        myStream.WriteLine("<fecha_inact_act>" + Security.SecurityElement.Escape(rec11.Fields("fecha_inact_act").Value.ToString) + "</fecha_inact_act>")
                        myStream.WriteLine("<id_cli>" + Security.SecurityElement.Escape(rec11.Fields("id_cli").Value.ToString) + "</id_cli>")
                        myStream.WriteLine("<intervalo>" + Security.SecurityElement.Escape(rec11.Fields("intervalo").Value.ToString) + "</intervalo>")
                        myStream.WriteLine("<telefono1>" + Security.SecurityElement.Escape(rec11.Fields("telefono1").Value.ToString) + "</telefono1>")
                        myStream.WriteLine("<telefono2>" + Security.SecurityElement.Escape(rec11.Fields("telefono2").Value.ToString) + "</telefono2>")
                        myStream.WriteLine("<telefono3>" + Security.SecurityElement.Escape(rec11.Fields("telefono3").Value.ToString) + "</telefono3>")
                        myStream.WriteLine("<sincronico>" + Security.SecurityElement.Escape(rec11.Fields("sincronico").Value.ToString) + "</sincronico>")
                        myStream.WriteLine("<ctr_apertura>" + Security.SecurityElement.Escape(rec11.Fields("ctr_apertura").Value.ToString) + "</ctr_apertura>")
                        myStream.WriteLine("</Item>")
                        rec11.MoveNext()
                    End While
                    rec11.Close()
                    rec11 = Nothing
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</particiones>")
                    'polling
                    myStream.WriteLine("<polling>")
                    myStream.WriteLine("<Items>")
                    Dim rec12 As Recordset = New Recordset
                    ' polling is keyed by cuenta even though the sections around it use
                    ' cuenta_mst; swapping the column name here would make the query fail or match
                    ' nothing for the account.
                    rec12.Open("select * from polling where cuenta = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    ' Single row only, so at most one polling Item is written per account.
                    If rec12.EOF = False Then
                        myStream.WriteLine("<Item>")
                        myStream.WriteLine("<cuenta>" + Security.SecurityElement.Escape(rec12.Fields("cuenta").Value.ToString) + "</cuenta>")
                        myStream.WriteLine("<ip1>" + Security.SecurityElement.Escape(rec12.Fields("ip1").Value.ToString) + "</ip1>")
                        myStream.WriteLine("<ip2>" + Security.SecurityElement.Escape(rec12.Fields("ip2").Value.ToString) + "</ip2>")
                        myStream.WriteLine("<ip3>" + Security.SecurityElement.Escape(rec12.Fields("ip3").Value.ToString) + "</ip3>")
                        myStream.WriteLine("<ip4>" + Security.SecurityElement.Escape(rec12.Fields("ip4").Value.ToString) + "</ip4>")
                        myStream.WriteLine("<estado>" + Security.SecurityElement.Escape(rec12.Fields("estado").Value.ToString) + "</estado>")
                        myStream.WriteLine("<intervalo>" + Security.SecurityElement.Escape(rec12.Fields("intervalo").Value.ToString) + "</intervalo>")
                        myStream.WriteLine("<activo>" + Security.SecurityElement.Escape(rec12.Fields("activo").Value.ToString) + "</activo>")
                        myStream.WriteLine("<falla>" + Security.SecurityElement.Escape(rec12.Fields("falla").Value.ToString) + "</falla>")
                        myStream.WriteLine("</Item>")
                    End If
                    rec12.Close()
                    rec12 = Nothing
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</polling>")
                    'recordatorio
                    myStream.WriteLine("<recordatorio>")
                    myStream.WriteLine("<Items>")
                    Dim rec13 As Recordset = New Recordset
                    rec13.Open("select * from recordatorio where cuenta_mst = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    ' Every recordatorio row for the account is written, including fecha_ini and
                    ' fecha_fin as text; no filtering by date is done, so past and future entries
                    ' appear side by side.
                    While rec13.EOF = False
                        myStream.WriteLine("<Item>")
                        myStream.WriteLine("<cuenta_mst>" + Security.SecurityElement.Escape(rec13.Fields("cuenta_mst").Value.ToString) + "</cuenta_mst>")
                        myStream.WriteLine("<nom_cuenta>" + Security.SecurityElement.Escape(rec13.Fields("nom_cuenta").Value.ToString) + "</nom_cuenta>")
                        myStream.WriteLine("<fecha_ini>" + Security.SecurityElement.Escape(rec13.Fields("fecha_ini").Value.ToString) + "</fecha_ini>")
                        myStream.WriteLine("<indice>" + Security.SecurityElement.Escape(rec13.Fields("indice").Value.ToString) + "</indice>")
                        myStream.WriteLine("<id_cli>" + Security.SecurityElement.Escape(rec13.Fields("id_cli").Value.ToString) + "</id_cli>")
                        myStream.WriteLine("<fecha_fin>" + Security.SecurityElement.Escape(rec13.Fields("fecha_fin").Value.ToString) + "</fecha_fin>")
                        myStream.WriteLine("<mensaje>" + Security.SecurityElement.Escape(rec13.Fields("mensaje").Value.ToString) + "</mensaje>")
                        myStream.WriteLine("</Item>")
                        rec13.MoveNext()
                    End While
                    rec13.Close()
                    rec13 = Nothing
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</recordatorio>")
                    'seguimiento
                    myStream.WriteLine("<seguimiento>")
                    myStream.WriteLine("<Items>")
                    Dim rec14 As Recordset = New Recordset
                    rec14.Open("select * from seguimiento where cuenta_mst = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    ' Every seguimiento row for the account is written and nothing limits the
                    ' count, so the size of this section grows with the number of stored rows;
                    ' fecha and hora come from separate columns and stay separate elements.
                    While rec14.EOF = False
                        myStream.WriteLine("<Item>")
                        myStream.WriteLine("<cuenta_mst>" + Security.SecurityElement.Escape(rec14.Fields("cuenta_mst").Value.ToString) + "</cuenta_mst>")
                        myStream.WriteLine("<fecha>" + Security.SecurityElement.Escape(rec14.Fields("fecha").Value.ToString) + "</fecha>")
                        myStream.WriteLine("<hora>" + Security.SecurityElement.Escape(rec14.Fields("hora").Value.ToString) + "</hora>")
                        myStream.WriteLine("<detalle>" + Security.SecurityElement.Escape(rec14.Fields("detalle").Value.ToString) + "</detalle>")
                        myStream.WriteLine("<operador>" + Security.SecurityElement.Escape(rec14.Fields("operador").Value.ToString) + "</operador>")
                        myStream.WriteLine("</Item>")
                        rec14.MoveNext()
                    End While
                    rec14.Close()
                    rec14 = Nothing
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</seguimiento>")
                    'sms_msj_conf
                    myStream.WriteLine("<sms_msj_conf>")
                    myStream.WriteLine("<Items>")
                    ' sms_msj_conf has the same shape as correos_conf, but with puerto and num_sms
                    ' in place of mail and id, and it writes every matching row.
                    Dim rec15 As Recordset = New Recordset
                    rec15.Open("select * from sms_msj_conf where cuenta = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    While rec15.EOF = False
                        myStream.WriteLine("<Item>")
                        myStream.WriteLine("<cuenta>" + Security.SecurityElement.Escape(rec15.Fields("cuenta").Value.ToString) + "</cuenta>")
                        myStream.WriteLine("<referencia>" + Security.SecurityElement.Escape(rec15.Fields("referencia").Value.ToString) + "</referencia>")
                        myStream.WriteLine("<puerto>" + Security.SecurityElement.Escape(rec15.Fields("puerto").Value.ToString) + "</puerto>")
                        myStream.WriteLine("<num_sms>" + Security.SecurityElement.Escape(rec15.Fields("num_sms").Value.ToString) + "</num_sms>")
                        myStream.WriteLine("</Item>")
                        rec15.MoveNext()
                    End While
                    rec15.Close()
                    rec15 = Nothing
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</sms_msj_conf>")
                    'sms_msj_tag_gprs_conf
                    Dim countsmstag As Integer = 0
                    ' Because this array is declared inside the loop body with Nothing as its
                    ' start value, it is reset for every ticked account, so ids gathered for one
                    ' account never carry over into the next file.
                    Dim id_smss() As String = Nothing
                    myStream.WriteLine("<sms_msj_tag_gprs_conf>")
                    myStream.WriteLine("<Items>")
                    Dim rec16 As Recordset = New Recordset
                    ' Rows are matched on cuenta. Each row's id is kept for the
                    ' sms_msj_tag_gprs_tipo lookup, which runs two sections later, after
                    ' sms_msj_tipo has been written in full.
                    rec16.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    While rec16.EOF = False
                        myStream.WriteLine("<Item>")
                        myStream.WriteLine("<cuenta>" + Security.SecurityElement.Escape(rec16.Fields("cuenta").Value.ToString) + "</cuenta>")
                        myStream.WriteLine("<tag>" + Security.SecurityElement.Escape(rec16.Fields("tag").Value.ToString) + "</tag>")
                        myStream.WriteLine("<referencia>" + Security.SecurityElement.Escape(rec16.Fields("referencia").Value.ToString) + "</referencia>")
                        myStream.WriteLine("<puerto>" + Security.SecurityElement.Escape(rec16.Fields("puerto").Value.ToString) + "</puerto>")
                        myStream.WriteLine("<num_sms>" + Security.SecurityElement.Escape(rec16.Fields("num_sms").Value.ToString) + "</num_sms>")
                        myStream.WriteLine("</Item>")
                        ' The ids collected here are the only link to sms_msj_tag_gprs_tipo below.
                        ' This section's Items do not carry an id element.
                        ReDim Preserve id_smss(countsmstag)
                        ' With two conf rows whose ids are 4 and 7, id_smss ends as {"4", "7"} and
                        ' countsmstag as 2, and the tipo lookup below then runs two queries in
                        ' that order.
                        id_smss(countsmstag) = rec16.Fields("id").Value.ToString
                        countsmstag = countsmstag + 1
                        rec16.MoveNext()
                    End While
                    rec16.Close()
                    rec16 = Nothing
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</sms_msj_tag_gprs_conf>")
                    'sms_msj_tipo
                    myStream.WriteLine("<sms_msj_tipo>")
                    myStream.WriteLine("<Items>")
                    Dim rec17 As Recordset = New Recordset
                    ' These tipo rows are filtered by account, not by the ids gathered above.
                    rec17.Open("select * from sms_msj_tipo where cuenta = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    While rec17.EOF = False
                        myStream.WriteLine("<Item>")
                        myStream.WriteLine("<cuenta>" + Security.SecurityElement.Escape(rec17.Fields("cuenta").Value.ToString) + "</cuenta>")
                        myStream.WriteLine("<tipo>" + Security.SecurityElement.Escape(rec17.Fields("tipo").Value.ToString) + "</tipo>")
                        myStream.WriteLine("<id_sms>" + Security.SecurityElement.Escape(rec17.Fields("id_sms").Value.ToString) + "</id_sms>")
                        myStream.WriteLine("</Item>")
                        rec17.MoveNext()
                    End While
                    rec17.Close()
                    rec17 = Nothing
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</sms_msj_tipo>")
                    'sms_msj_tag_gprs_tipo
                    If id_smss IsNot Nothing AndAlso id_smss.Length > 0 Then
                        myStream.WriteLine("<sms_msj_tag_gprs_tipo>")
                        myStream.WriteLine("<Items>")
                        ' valui is declared by each For Each, so the three id loops each have
                        ' their own variable and none sees another's last value.
                        For Each valui As String In id_smss
                            Dim rec17t As Recordset = New Recordset
                            ' Each id from sms_msj_tag_gprs_conf is matched against id_sms, one
                            ' query per id. Rows from every id share the single Items element.
                            rec17t.Open("select * from sms_msj_tag_gprs_tipo where id_sms = '" & Replace(valui, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            While rec17t.EOF = False
                                myStream.WriteLine("<Item>")
                                ' As with the mail tipo rows, these Items hold tag, tipo and
                                ' id_sms but no account element.
                                myStream.WriteLine("<tag>" + Security.SecurityElement.Escape(rec17t.Fields("tag").Value.ToString) + "</tag>")
                                myStream.WriteLine("<tipo>" + Security.SecurityElement.Escape(rec17t.Fields("tipo").Value.ToString) + "</tipo>")
                                myStream.WriteLine("<id_sms>" + Security.SecurityElement.Escape(rec17t.Fields("id_sms").Value.ToString) + "</id_sms>")
                                myStream.WriteLine("</Item>")
                                rec17t.MoveNext()
                            End While
                            rec17t.Close()
                            rec17t = Nothing
                        Next
                        myStream.WriteLine("</Items>")
                        myStream.WriteLine("</sms_msj_tag_gprs_tipo>")
                    End If
                    'tag_gprs
                    myStream.WriteLine("<tag_gprs>")
                    myStream.WriteLine("<Items>")
                    Dim rec18 As Recordset = New Recordset
                    ' tag_gprs is keyed by cuenta_mst and read on its own; none of the ids
                    ' gathered from the three tag_gprs conf sections are used to select its rows.
                    rec18.Open("select * from tag_gprs where cuenta_mst = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    While rec18.EOF = False
                        myStream.WriteLine("<Item>")
                        myStream.WriteLine("<cuenta_mst>" + Security.SecurityElement.Escape(rec18.Fields("cuenta_mst").Value.ToString) + "</cuenta_mst>")
                        myStream.WriteLine("<nombre>" + Security.SecurityElement.Escape(rec18.Fields("nombre").Value.ToString) + "</nombre>")
                        myStream.WriteLine("<correo>" + Security.SecurityElement.Escape(rec18.Fields("correo").Value.ToString) + "</correo>")
                        myStream.WriteLine("<sms>" + Security.SecurityElement.Escape(rec18.Fields("sms").Value.ToString) + "</sms>")
                        myStream.WriteLine("<puerto>" + Security.SecurityElement.Escape(rec18.Fields("puerto").Value.ToString) + "</puerto>")
                        myStream.WriteLine("<tag>" + Security.SecurityElement.Escape(rec18.Fields("tag").Value.ToString) + "</tag>")
                        myStream.WriteLine("</Item>")
                        rec18.MoveNext()
                    End While
                    rec18.Close()
                    rec18 = Nothing
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</tag_gprs>")
                    'usuarios
                    myStream.WriteLine("<usuarios>")
                    myStream.WriteLine("<Items>")
                    Dim rec19 As Recordset = New Recordset
                    ' usuarios shares nom_cuenta, num_part, particion, id_cli and id_part with
                    ' zonas and horario; each section writes its own copy from its own table, and
                    ' nothing here checks that the copies agree.
                    rec19.Open("select * from usuarios where cuenta_mst = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    While rec19.EOF = False
                        myStream.WriteLine("<Item>")
                        myStream.WriteLine("<cuenta_mst>" + Security.SecurityElement.Escape(rec19.Fields("cuenta_mst").Value.ToString) + "</cuenta_mst>")
                        myStream.WriteLine("<usr>" + Security.SecurityElement.Escape(rec19.Fields("usr").Value.ToString) + "</usr>")
                        myStream.WriteLine("<nombre>" + Security.SecurityElement.Escape(rec19.Fields("nombre").Value.ToString) + "</nombre>")
                        myStream.WriteLine("<num_part>" + Security.SecurityElement.Escape(rec19.Fields("num_part").Value.ToString) + "</num_part>")
                        myStream.WriteLine("<nom_cuenta>" + Security.SecurityElement.Escape(rec19.Fields("nom_cuenta").Value.ToString) + "</nom_cuenta>")
                        myStream.WriteLine("<particion>" + Security.SecurityElement.Escape(rec19.Fields("particion").Value.ToString) + "</particion>")
                        myStream.WriteLine("<direccion>" + Security.SecurityElement.Escape(rec19.Fields("direccion").Value.ToString) + "</direccion>")
                        myStream.WriteLine("<id_cli>" + Security.SecurityElement.Escape(rec19.Fields("id_cli").Value.ToString) + "</id_cli>")
                        myStream.WriteLine("<id_part>" + Security.SecurityElement.Escape(rec19.Fields("id_part").Value.ToString) + "</id_part>")
                        myStream.WriteLine("<telefono1>" + Security.SecurityElement.Escape(rec19.Fields("telefono1").Value.ToString) + "</telefono1>")
                        myStream.WriteLine("<telefono2>" + Security.SecurityElement.Escape(rec19.Fields("telefono2").Value.ToString) + "</telefono2>")
                        myStream.WriteLine("<clave>" + Security.SecurityElement.Escape(rec19.Fields("clave").Value.ToString) + "</clave>")
                        myStream.WriteLine("<titulo1>" + Security.SecurityElement.Escape(rec19.Fields("titulo1").Value.ToString) + "</titulo1>")
                        myStream.WriteLine("<titulo2>" + Security.SecurityElement.Escape(rec19.Fields("titulo2").Value.ToString) + "</titulo2>")
                        myStream.WriteLine("<cargo>" + Security.SecurityElement.Escape(rec19.Fields("cargo").Value.ToString) + "</cargo>")
                        myStream.WriteLine("</Item>")
                        rec19.MoveNext()
                    End While
                    rec19.Close()
                    rec19 = Nothing
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</usuarios>")
                    'web_conf
                    myStream.WriteLine("<web_conf>")
                    myStream.WriteLine("<Items>")
                    ' web_conf and web_tipo are both filtered by account and both write id_usr,
                    ' but this routine does not relate their rows by that value; each section
                    ' lists every row matching the account.
                    Dim rec20 As Recordset = New Recordset
                    rec20.Open("select * from web_conf where cuenta_mst = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    While rec20.EOF = False
                        myStream.WriteLine("<Item>")
                        myStream.WriteLine("<cuenta_mst>" + Security.SecurityElement.Escape(rec20.Fields("cuenta_mst").Value.ToString) + "</cuenta_mst>")
                        myStream.WriteLine("<id_usr>" + Security.SecurityElement.Escape(rec20.Fields("id_usr").Value.ToString) + "</id_usr>")
                        myStream.WriteLine("<nom_cuenta>" + Security.SecurityElement.Escape(rec20.Fields("nom_cuenta").Value.ToString) + "</nom_cuenta>")
                        myStream.WriteLine("</Item>")
                        rec20.MoveNext()
                    End While
                    rec20.Close()
                    rec20 = Nothing
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</web_conf>")
                    'web_tipo
                    myStream.WriteLine("<web_tipo>")
                    myStream.WriteLine("<Items>")
                    Dim rec21 As Recordset = New Recordset
                    rec21.Open("select * from web_tipo where cuenta_mst = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    While rec21.EOF = False
                        myStream.WriteLine("<Item>")
                        myStream.WriteLine("<cuenta_mst>" + Security.SecurityElement.Escape(rec21.Fields("cuenta_mst").Value.ToString) + "</cuenta_mst>")
                        myStream.WriteLine("<id_usr>" + Security.SecurityElement.Escape(rec21.Fields("id_usr").Value.ToString) + "</id_usr>")
                        myStream.WriteLine("<tipo>" + Security.SecurityElement.Escape(rec21.Fields("tipo").Value.ToString) + "</tipo>")
                        myStream.WriteLine("</Item>")
                        rec21.MoveNext()
                    End While
                    rec21.Close()
                    rec21 = Nothing
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</web_tipo>")
                    'whats_msj_conf
                    myStream.WriteLine("<whats_msj_conf>")
                    myStream.WriteLine("<Items>")
                    ' whats_msj_conf extends the sms_msj_conf shape with send_telegram and
                    ' send_whatsapp and has no puerto element; every matching row is written.
                    Dim rec22 As Recordset = New Recordset
                    rec22.Open("select * from whats_msj_conf where cuenta = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    While rec22.EOF = False
                        myStream.WriteLine("<Item>")
                        myStream.WriteLine("<cuenta>" + Security.SecurityElement.Escape(rec22.Fields("cuenta").Value.ToString) + "</cuenta>")
                        myStream.WriteLine("<referencia>" + Security.SecurityElement.Escape(rec22.Fields("referencia").Value.ToString) + "</referencia>")
                        myStream.WriteLine("<send_telegram>" + Security.SecurityElement.Escape(rec22.Fields("send_telegram").Value.ToString) + "</send_telegram>")
                        myStream.WriteLine("<send_whatsapp>" + Security.SecurityElement.Escape(rec22.Fields("send_whatsapp").Value.ToString) + "</send_whatsapp>")
                        myStream.WriteLine("<num_sms>" + Security.SecurityElement.Escape(rec22.Fields("num_sms").Value.ToString) + "</num_sms>")
                        myStream.WriteLine("</Item>")
                        rec22.MoveNext()
                    End While
                    rec22.Close()
                    rec22 = Nothing
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</whats_msj_conf>")
                    'whats_msj_tag_gprs_conf
                    Dim countsmstagw As Integer = 0
                    ' The trailing w keeps this array apart from id_smss, which is still in scope
                    ' in the same loop body. Collecting whats ids into id_smss would mix them with
                    ' the SMS ids and send them to the wrong tipo lookup.
                    Dim id_smssw() As String = Nothing
                    myStream.WriteLine("<whats_msj_tag_gprs_conf>")
                    myStream.WriteLine("<Items>")
                    Dim rec16w As Recordset = New Recordset
                    ' As with the SMS block, the id is gathered for the lookup but is not written
                    ' as an element of this section.
                    rec16w.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    While rec16w.EOF = False
                        myStream.WriteLine("<Item>")
                        myStream.WriteLine("<cuenta>" + Security.SecurityElement.Escape(rec16w.Fields("cuenta").Value.ToString) + "</cuenta>")
                        myStream.WriteLine("<tag>" + Security.SecurityElement.Escape(rec16w.Fields("tag").Value.ToString) + "</tag>")
                        myStream.WriteLine("<referencia>" + Security.SecurityElement.Escape(rec16w.Fields("referencia").Value.ToString) + "</referencia>")
                        myStream.WriteLine("<puerto>" + Security.SecurityElement.Escape(rec16w.Fields("puerto").Value.ToString) + "</puerto>")
                        myStream.WriteLine("<num_sms>" + Security.SecurityElement.Escape(rec16w.Fields("num_sms").Value.ToString) + "</num_sms>")
                        ' With send_telegram and send_whatsapp added, this is the widest of the
                        ' three tag_gprs conf shapes at seven elements per Item, against five for
                        ' the mail and SMS ones.
                        myStream.WriteLine("<send_telegram>" + Security.SecurityElement.Escape(rec16w.Fields("send_telegram").Value.ToString) + "</send_telegram>")
                        myStream.WriteLine("<send_whatsapp>" + Security.SecurityElement.Escape(rec16w.Fields("send_whatsapp").Value.ToString) + "</send_whatsapp>")
                        myStream.WriteLine("</Item>")
                        ' Same growth pattern as the other id arrays: one slot per row, and the
                        ' ids end up at indices 0 to n-1.
                        ReDim Preserve id_smssw(countsmstagw)
                        id_smssw(countsmstagw) = rec16w.Fields("id").Value.ToString
                        countsmstagw = countsmstagw + 1
                        rec16w.MoveNext()
                    End While
                    rec16w.Close()
                    rec16w = Nothing
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</whats_msj_tag_gprs_conf>")
                    'whats_msj_tipo
                    myStream.WriteLine("<whats_msj_tipo>")
                    myStream.WriteLine("<Items>")
                    Dim rec17w As Recordset = New Recordset
                    ' These rows are filtered by account, independently of the gathered ids.
                    rec17w.Open("select * from whats_msj_tipo where cuenta = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    While rec17w.EOF = False
                        myStream.WriteLine("<Item>")
                        myStream.WriteLine("<cuenta>" + Security.SecurityElement.Escape(rec17w.Fields("cuenta").Value.ToString) + "</cuenta>")
                        myStream.WriteLine("<tipo>" + Security.SecurityElement.Escape(rec17w.Fields("tipo").Value.ToString) + "</tipo>")
                        ' Although this is the whats tipo table, its id column is named id_sms,
                        ' the same name the SMS tables use; the element name simply follows the
                        ' column.
                        myStream.WriteLine("<id_sms>" + Security.SecurityElement.Escape(rec17w.Fields("id_sms").Value.ToString) + "</id_sms>")
                        myStream.WriteLine("</Item>")
                        rec17w.MoveNext()
                    End While
                    rec17w.Close()
                    rec17w = Nothing
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</whats_msj_tipo>")
                    ' The whats tipo rows are looked up by the ids gathered from
                    ' whats_msj_tag_gprs_conf. When that query returned nothing, the whole section
                    ' is omitted.
                    If id_smssw IsNot Nothing AndAlso id_smssw.Length > 0 Then
                        myStream.WriteLine("<whats_msj_tag_gprs_tipo>")
                        myStream.WriteLine("<Items>")
                        ' The lookup runs once per gathered id in array order, so ids {"3", "8"}
                        ' produce two queries, and every row matching 3 comes before any row
                        ' matching 8.
                        For Each valui As String In id_smssw
                            Dim rec17wt As Recordset = New Recordset
                            ' The quotes in each stored id are doubled before the lookup. The
                            ' results from all ids are written under one Items element.
                            rec17wt.Open("select * from whats_msj_tag_gprs_tipo where id_sms = '" & Replace(valui, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            While rec17wt.EOF = False
                                myStream.WriteLine("<Item>")
                                myStream.WriteLine("<tag>" + Security.SecurityElement.Escape(rec17wt.Fields("tag").Value.ToString) + "</tag>")
                                myStream.WriteLine("<tipo>" + Security.SecurityElement.Escape(rec17wt.Fields("tipo").Value.ToString) + "</tipo>")
                                myStream.WriteLine("<id_sms>" + Security.SecurityElement.Escape(rec17wt.Fields("id_sms").Value.ToString) + "</id_sms>")
                                myStream.WriteLine("</Item>")
                                rec17wt.MoveNext()
                            End While
                            rec17wt.Close()
                            rec17wt = Nothing
                        Next
                        myStream.WriteLine("</Items>")
                        myStream.WriteLine("</whats_msj_tag_gprs_tipo>")
                    End If
                    'zonas
                    myStream.WriteLine("<zonas>")
                    myStream.WriteLine("<Items>")
                    Dim rec23 As Recordset = New Recordset
                    ' The zonas section is the last one; the closing root element follows it.
                    rec23.Open("select * from zonas where cuenta_mst = '" + cuenta + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    While rec23.EOF = False
                        myStream.WriteLine("<Item>")
                        myStream.WriteLine("<cuenta_mst>" + Security.SecurityElement.Escape(rec23.Fields("cuenta_mst").Value.ToString) + "</cuenta_mst>")
                        myStream.WriteLine("<zona>" + Security.SecurityElement.Escape(rec23.Fields("zona").Value.ToString) + "</zona>")
                        myStream.WriteLine("<descripcion>" + Security.SecurityElement.Escape(rec23.Fields("descripcion").Value.ToString) + "</descripcion>")
                        myStream.WriteLine("<num_part>" + Security.SecurityElement.Escape(rec23.Fields("num_part").Value.ToString) + "</num_part>")
                        myStream.WriteLine("<id_cli>" + Security.SecurityElement.Escape(rec23.Fields("id_cli").Value.ToString) + "</id_cli>")
                        myStream.WriteLine("<id_part>" + Security.SecurityElement.Escape(rec23.Fields("id_part").Value.ToString) + "</id_part>")
                        myStream.WriteLine("<nom_cuenta>" + Security.SecurityElement.Escape(rec23.Fields("nom_cuenta").Value.ToString) + "</nom_cuenta>")
                        myStream.WriteLine("<particion>" + Security.SecurityElement.Escape(rec23.Fields("particion").Value.ToString) + "</particion>")
                        myStream.WriteLine("<inactiva>" + Security.SecurityElement.Escape(rec23.Fields("inactiva").Value.ToString) + "</inactiva>")
                        myStream.WriteLine("</Item>")
                        rec23.MoveNext()
                    End While
                    rec23.Close()
                    rec23 = Nothing
                    ' After zonas the account's file is complete: the root closing tag and the
                    ' writer's Close follow, and then the loop moves on to the next ticked row.
                    myStream.WriteLine("</Items>")
                    myStream.WriteLine("</zonas>")
                    'finalizar
                    myStream.WriteLine("</tellatra>")
                    ' Close flushes the buffered text to disk. This call is reached only when
                    ' every query for the account succeeded.
                    myStream.Close()
                End If
            Next
            ' Reset returns the dialog to its defaults and empties SelectedPath. Button1_Click
            ' sets Description and RootFolder again before each display. This line runs only after
            ' a complete export.
            FolderBrowserDialog1.Reset()
            ' This text is shown in the same wording whatever idioma holds.
            MsgBox("Exported...!!!")
        Catch ex As Exception
            ' The exception text is shown with a critical icon and an Error title, which tells it
            ' apart from the plain success message. Getting here skips the dialog reset and the
            ' success message, and the remaining ticked accounts are not exported, while files
            ' already closed for earlier accounts stay on disk.
            MsgBox(ex.Message, vbCritical, "Error")
            ' As in act_lv1, this resets the Visual Basic Err object after the message so the
            ' caught error does not stay recorded there.
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the export only when the list has rows, at least one row is ticked and a folder was
    ''' chosen. Each failed check ends the click with at most one message and writes no file; with
    ''' an empty list the click does nothing visible.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' When the list is empty, the click does nothing and shows no message.
        If Me.ListView1.Items.Count > 0 Then
            ' CheckedItems counts the ticked rows. When the list has rows but none is ticked, the
            ' folder dialog is not opened and the outer Else reports that no client was chosen.
            If Me.ListView1.CheckedItems.Count > 0 Then
                ' The prompt shown above the folder tree is set in English whatever idioma holds,
                ' unlike the warning messages below, which switch language.
                FolderBrowserDialog1.Description = "Folder Select to Export"
                ' This replaces the CommonDocuments root set at design time, so the picker opens
                ' at My Computer.
                FolderBrowserDialog1.RootFolder = System.Environment.SpecialFolder.MyComputer
                ' A cancelled dialog clears SelectedPath, which the empty check below detects.
                If FolderBrowserDialog1.ShowDialog() <> DialogResult.OK Then FolderBrowserDialog1.SelectedPath = ""

                ' An empty path means no folder was chosen, and nothing is written.
                If (FolderBrowserDialog1.SelectedPath <> "") Then
                    ' The chosen path is passed as it stands, and exportar puts a forward slash
                    ' before each file name; Windows file paths accept it next to backslashes, so
                    ' a folder C:\Out and account 100 give C:\Out/100.xml.
                    exportar(FolderBrowserDialog1.SelectedPath)
                Else
                    ' Any value of idioma other than "English" shows the Spanish text.
                    If idioma = "English" Then
                        MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                    Else
                        MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                    End If
                End If
            Else
                ' This is the same language choice as above, for the case where the list has rows
                ' but none of them is ticked.
                If idioma = "English" Then
                    MsgBox("No Client Select", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("No se Seleccionó ningún Cliente", MsgBoxStyle.Exclamation)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks every item. Items that are already checked are left as they are, and an empty list is
    ''' a no-op.
    ''' </summary>
    Private Sub MarkAllToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MarkAllToolStripMenuItem.Click
        ' Rows are changed one at a time by index. The Checked test means only rows that are still
        ' unticked get assigned, so with rows 0 and 2 already ticked out of three, only row 1 is
        ' changed.
        If Me.ListView1.Items.Count > 0 Then
            Dim cont As Integer
            For cont = 0 To Me.ListView1.Items.Count - 1
                If Not ListView1.Items(cont).Checked Then
                    ListView1.Items(cont).Checked = True
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Clears every check mark. Items that are already unchecked are left as they are, and an empty
    ''' list is a no-op.
    ''' </summary>
    Private Sub UnMarkAllToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UnMarkAllToolStripMenuItem.Click
        ' Mirrors the Mark All handler: the same index walk, assigning False only to rows that are
        ' currently ticked. With rows 0 and 2 ticked out of three, only those two are assigned.
        If Me.ListView1.Items.Count > 0 Then
            Dim cont As Integer
            For cont = 0 To Me.ListView1.Items.Count - 1
                If ListView1.Items(cont).Checked Then
                    ListView1.Items(cont).Checked = False
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The form has no control box, so this menu item is the way to close it.
    ''' </summary>
    Private Sub ArchivoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ArchivoToolStripMenuItem.Click
        ' Close ends the form without a prompt; the ticks exist only in the list, so nothing is
        ' saved, and any files written by an earlier export stay where they were written.
        Me.Close()
    End Sub
End Class

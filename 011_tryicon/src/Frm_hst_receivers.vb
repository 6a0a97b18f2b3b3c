''' <summary>
''' Shows, in a ListView, the history rows of one of several receiver databases picked by a text
''' key. A caller stores the key with carga_hst before the form loads. The Load handler then reads
''' that key, sets the window title and asks carga_db to open the matching database on a new ADODB
''' connection. It copies up to 300 rows of receiber_hst, highest id first, into date, time, message
''' and id columns. Every branch runs the same query and row loop; only the title and database name
''' differ. Any exception stops loading, closes the connection if it is open and shows the error
''' text in a message box.
''' </summary>
Public Class Frm_hst_receivers
    ''' <summary>
    ''' Holds the key chosen by the caller. It starts empty, and an empty key makes the Load handler
    ''' skip all database work, so the list stays blank.
    ''' </summary>
    Dim historia_type As String = ""
    ''' <summary>
    ''' Only stores the key; nothing is read until Load runs. It must be called before the form is
    ''' first shown, because Load fires once and a later call does not reload the rows already
    ''' listed.
    ''' </summary>
    Friend Sub carga_hst(ByVal historia As String)
        historia_type = historia
    End Sub
    ''' <summary>
    ''' Compares the stored key against the Case labels with ordinary string equality, so only exact
    ''' spellings match. For example, "ip1" falls through every case, which leaves the designer
    ''' title and an empty list. The one connection declared here is shared by whichever branch runs
    ''' and by the Catch block.
    ''' </summary>
    Private Sub Frm_hst_receivers_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim conn As ADODB.Connection = Nothing
        Try
            ' An empty key means carga_hst was never called or was given an empty string. The form
            ' then opens with no rows, and no connection object is created.
            If historia_type <> "" Then
                ' carga_db receives this connection together with a database name. The connection
                ' is used and closed here when carga_db returns True, or in Catch if still open.
                conn = New ADODB.Connection
                ' Each Case pairs a key with a window title and a database name passed to
                ' carga_db. The query text and the table receiber_hst are the same in all of them,
                ' so adding a receiver means copying one branch and changing just those two
                ' strings.
                Select Case historia_type
                    Case "IP1"
                        ' The title is set before carga_db is called, so it still names the chosen
                        ' receiver when that database cannot be opened.
                        Me.Text = "HST - DSC IP 1"
                        ' Only a True result leads to the query. On False the whole block is
                        ' skipped, the list stays empty and this method shows no message of its
                        ' own.
                        If carga_db(conn, "Receiber_IP1") Then
                            Dim rs_hst_ip_1 As New ADODB.Recordset
                            ' ORDER BY id DESC with LIMIT 300 keeps the 300 highest ids. For
                            ' example, with ids 1 to 1000 the list shows 1000 down to 701, and a
                            ' table of 12 rows gives 12 list rows. The database behind carga_db
                            ' must accept the LIMIT clause. The read-only lock fits because rows
                            ' are only displayed.
                            rs_hst_ip_1.Open("select * from receiber_hst order by id desc limit 300", conn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            ' An empty result sets EOF at once, so the loop body never runs.
                            ' Otherwise each pass adds one ListView row, in the descending id
                            ' order the query returned.
                            Do While rs_hst_ip_1.EOF = False
                                ' The first column's text goes into the item itself. ToString on a
                                ' database NULL, which arrives as DBNull, gives an empty string,
                                ' so a row with no fecha still appears with a blank first column.
                                Dim item_hst_ip1 As ListViewItem = Me.ListView1.Items.Add(rs_hst_ip_1.Fields("fecha").Value.ToString)
                                ' The number passed to SubItems.Add becomes the subitem's first
                                ' text and is overwritten at once by .Text. The column a value
                                ' lands in depends only on the order of these Add calls, so hora,
                                ' mensaje and id fill the second, third and fourth columns.
                                item_hst_ip1.SubItems.Add(1).Text = (rs_hst_ip_1.Fields("hora").Value.ToString)
                                item_hst_ip1.SubItems.Add(2).Text = (rs_hst_ip_1.Fields("mensaje").Value.ToString)
                                ' The id is stored as text, so any text comparison on this column
                                ' puts "99" after "100".
                                item_hst_ip1.SubItems.Add(3).Text = (rs_hst_ip_1.Fields("id").Value.ToString)
                                ' Without MoveNext, EOF would never become True and the loop would
                                ' keep adding the same row.
                                rs_hst_ip_1.MoveNext()
                            Loop
                            ' The recordset is closed before the connection it was opened on,
                            ' after the last row has been copied.
                            rs_hst_ip_1.Close()
                            rs_hst_ip_1 = Nothing
                            ' On the success path the connection is closed here, releasing the
                            ' database once its rows have been copied into the list.
                            conn.Close()
                            ' Clearing the reference means that, if anything failed later, the
                            ' Catch block's IsNot Nothing test would skip this already closed
                            ' connection.
                            conn = Nothing
                        End If
                    ' IP2 repeats the IP1 steps against the database named Receiber_IP2; only the
                    ' title and that name differ.
                    Case "IP2"
                        Me.Text = "HST - DSC IP 2"
                        If carga_db(conn, "Receiber_IP2") Then
                            Dim rs_hst_ip_2 As New ADODB.Recordset
                            ' Each branch declares its own recordset inside its If block, so names
                            ' never clash between branches even where they look alike.
                            rs_hst_ip_2.Open("select * from receiber_hst order by id desc limit 300", conn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            Do While rs_hst_ip_2.EOF = False
                                Dim item_hst_ip2 As ListViewItem = Me.ListView1.Items.Add(rs_hst_ip_2.Fields("fecha").Value.ToString)
                                item_hst_ip2.SubItems.Add(1).Text = (rs_hst_ip_2.Fields("hora").Value.ToString)
                                item_hst_ip2.SubItems.Add(2).Text = (rs_hst_ip_2.Fields("mensaje").Value.ToString)
                                item_hst_ip2.SubItems.Add(3).Text = (rs_hst_ip_2.Fields("id").Value.ToString)
                                rs_hst_ip_2.MoveNext()
                            Loop
                            rs_hst_ip_2.Close()
                            rs_hst_ip_2 = Nothing
                            conn.Close()
                            conn = Nothing
                        End If
                    ' The PM key opens Receiver_PM. Database names are passed exactly as written
                    ' here, so each must match a name carga_db can open.
                    Case "PM"
                        Me.Text = "HST - DSC POWER MANAGE"
                        If carga_db(conn, "Receiver_PM") Then
                            Dim rs_hst_pm As New ADODB.Recordset
                            ' The 300-row cap applies to each receiver separately; a Receiver_PM
                            ' table of 5000 rows still shows only its 300 highest ids.
                            rs_hst_pm.Open("select * from receiber_hst order by id desc limit 300", conn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            Do While rs_hst_pm.EOF = False
                                Dim item_hst_pm As ListViewItem = Me.ListView1.Items.Add(rs_hst_pm.Fields("fecha").Value.ToString)
                                item_hst_pm.SubItems.Add(1).Text = (rs_hst_pm.Fields("hora").Value.ToString)
                                item_hst_pm.SubItems.Add(2).Text = (rs_hst_pm.Fields("mensaje").Value.ToString)
                                item_hst_pm.SubItems.Add(3).Text = (rs_hst_pm.Fields("id").Value.ToString)
                                rs_hst_pm.MoveNext()
                            Loop
                            rs_hst_pm.Close()
                            rs_hst_pm = Nothing
                            conn.Close()
                            conn = Nothing
                        End If
                    ' The IP3 key opens Receiver_DSC_listen, and its title adds LISTEN to set it
                    ' apart from the IP1 and IP2 windows.
                    Case "IP3"
                        Me.Text = "HST - DSC IP 3 LISTEN"
                        If carga_db(conn, "Receiver_DSC_listen") Then
                            Dim rs_hst_ip3_listen As New ADODB.Recordset
                            rs_hst_ip3_listen.Open("select * from receiber_hst order by id desc limit 300", conn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            Do While rs_hst_ip3_listen.EOF = False
                                Dim item_hst_ip3 As ListViewItem = Me.ListView1.Items.Add(rs_hst_ip3_listen.Fields("fecha").Value.ToString)
                                item_hst_ip3.SubItems.Add(1).Text = (rs_hst_ip3_listen.Fields("hora").Value.ToString)
                                item_hst_ip3.SubItems.Add(2).Text = (rs_hst_ip3_listen.Fields("mensaje").Value.ToString)
                                item_hst_ip3.SubItems.Add(3).Text = (rs_hst_ip3_listen.Fields("id").Value.ToString)
                                rs_hst_ip3_listen.MoveNext()
                            Loop
                            rs_hst_ip3_listen.Close()
                            rs_hst_ip3_listen = Nothing
                            conn.Close()
                            conn = Nothing
                        End If
                    ' The NETIO key opens Receiver_Netio. Its row variable is item_hst_iptecno,
                    ' but it holds NETIO rows only.
                    Case "NETIO"
                        Me.Text = "HST - NETIO"
                        If carga_db(conn, "Receiver_Netio") Then
                            Dim rs_hst_netio As New ADODB.Recordset
                            rs_hst_netio.Open("select * from receiber_hst order by id desc limit 300", conn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            Do While rs_hst_netio.EOF = False
                                Dim item_hst_iptecno As ListViewItem = Me.ListView1.Items.Add(rs_hst_netio.Fields("fecha").Value.ToString)
                                item_hst_iptecno.SubItems.Add(1).Text = (rs_hst_netio.Fields("hora").Value.ToString)
                                item_hst_iptecno.SubItems.Add(2).Text = (rs_hst_netio.Fields("mensaje").Value.ToString)
                                item_hst_iptecno.SubItems.Add(3).Text = (rs_hst_netio.Fields("id").Value.ToString)
                                rs_hst_netio.MoveNext()
                            Loop
                            rs_hst_netio.Close()
                            rs_hst_netio = Nothing
                            conn.Close()
                            conn = Nothing
                        End If
                    ' The AJAX key opens Receiver_ajax and fills the same four columns as every
                    ' other branch.
                    Case "AJAX"
                        Me.Text = "HST - AJAX"
                        If carga_db(conn, "Receiver_ajax") Then
                            Dim rs_hst_ajax As New ADODB.Recordset
                            rs_hst_ajax.Open("select * from receiber_hst order by id desc limit 300", conn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            Do While rs_hst_ajax.EOF = False
                                Dim item_hst_ajax As ListViewItem = Me.ListView1.Items.Add(rs_hst_ajax.Fields("fecha").Value.ToString)
                                item_hst_ajax.SubItems.Add(1).Text = (rs_hst_ajax.Fields("hora").Value.ToString)
                                item_hst_ajax.SubItems.Add(2).Text = (rs_hst_ajax.Fields("mensaje").Value.ToString)
                                item_hst_ajax.SubItems.Add(3).Text = (rs_hst_ajax.Fields("id").Value.ToString)
                                rs_hst_ajax.MoveNext()
                            Loop
                            rs_hst_ajax.Close()
                            rs_hst_ajax = Nothing
                            conn.Close()
                            conn = Nothing
                        End If
                    ' The SIA key opens Receiver_sia under the title HST - SIA DC7.
                    Case "SIA"
                        Me.Text = "HST - SIA DC7"
                        If carga_db(conn, "Receiver_sia") Then
                            Dim rs_hst_sia As New ADODB.Recordset
                            rs_hst_sia.Open("select * from receiber_hst order by id desc limit 300", conn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            Do While rs_hst_sia.EOF = False
                                Dim item_hst_sia As ListViewItem = Me.ListView1.Items.Add(rs_hst_sia.Fields("fecha").Value.ToString)
                                item_hst_sia.SubItems.Add(1).Text = (rs_hst_sia.Fields("hora").Value.ToString)
                                item_hst_sia.SubItems.Add(2).Text = (rs_hst_sia.Fields("mensaje").Value.ToString)
                                item_hst_sia.SubItems.Add(3).Text = (rs_hst_sia.Fields("id").Value.ToString)
                                rs_hst_sia.MoveNext()
                            Loop
                            rs_hst_sia.Close()
                            rs_hst_sia = Nothing
                            conn.Close()
                            conn = Nothing
                        End If
                    ' The RISCO key opens Receiver_Risco. Its row variable itme_hst_risco is used
                    ' as spelled in all four lines below.
                    Case "RISCO"
                        Me.Text = "HST - RISCO"
                        If carga_db(conn, "Receiver_Risco") Then
                            Dim rs_hst_risco As New ADODB.Recordset
                            rs_hst_risco.Open("select * from receiber_hst order by id desc limit 300", conn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            Do While rs_hst_risco.EOF = False
                                Dim itme_hst_risco As ListViewItem = Me.ListView1.Items.Add(rs_hst_risco.Fields("fecha").Value.ToString)
                                itme_hst_risco.SubItems.Add(1).Text = (rs_hst_risco.Fields("hora").Value.ToString)
                                itme_hst_risco.SubItems.Add(2).Text = (rs_hst_risco.Fields("mensaje").Value.ToString)
                                itme_hst_risco.SubItems.Add(3).Text = (rs_hst_risco.Fields("id").Value.ToString)
                                rs_hst_risco.MoveNext()
                            Loop
                            rs_hst_risco.Close()
                            rs_hst_risco = Nothing
                            conn.Close()
                            conn = Nothing
                        End If
                    ' ADEMCO_IP1 and ADEMCO_LISTEN share a prefix but are separate exact keys,
                    ' each opening its own database. Here the database is Receiver_Ademco.
                    Case "ADEMCO_IP1"
                        Me.Text = "HST - ADEMCO IP 1"
                        If carga_db(conn, "Receiver_Ademco") Then
                            Dim rs_hst_ademco As New ADODB.Recordset
                            rs_hst_ademco.Open("select * from receiber_hst order by id desc limit 300", conn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            Do While rs_hst_ademco.EOF = False
                                Dim item_hst_ademco As ListViewItem = Me.ListView1.Items.Add(rs_hst_ademco.Fields("fecha").Value.ToString)
                                item_hst_ademco.SubItems.Add(1).Text = (rs_hst_ademco.Fields("hora").Value.ToString)
                                item_hst_ademco.SubItems.Add(2).Text = (rs_hst_ademco.Fields("mensaje").Value.ToString)
                                item_hst_ademco.SubItems.Add(3).Text = (rs_hst_ademco.Fields("id").Value.ToString)
                                rs_hst_ademco.MoveNext()
                            Loop
                            rs_hst_ademco.Close()
                            rs_hst_ademco = Nothing
                            conn.Close()
                            conn = Nothing
                        End If
                    ' This branch reuses the row variable name item_hst_ademco from the previous
                    ' case. That compiles because each Dim is scoped to its own If block.
                    Case "ADEMCO_LISTEN"
                        Me.Text = "HST - ADEMCO LISTEN"
                        If carga_db(conn, "Receiver_Ademco_listen") Then
                            Dim rs_hst_ademco_listen As New ADODB.Recordset
                            rs_hst_ademco_listen.Open("select * from receiber_hst order by id desc limit 300", conn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            Do While rs_hst_ademco_listen.EOF = False
                                ' Rows come from Receiver_Ademco_listen, so they never mix with
                                ' those of the ADEMCO_IP1 window.
                                Dim item_hst_ademco As ListViewItem = Me.ListView1.Items.Add(rs_hst_ademco_listen.Fields("fecha").Value.ToString)
                                item_hst_ademco.SubItems.Add(1).Text = (rs_hst_ademco_listen.Fields("hora").Value.ToString)
                                item_hst_ademco.SubItems.Add(2).Text = (rs_hst_ademco_listen.Fields("mensaje").Value.ToString)
                                item_hst_ademco.SubItems.Add(3).Text = (rs_hst_ademco_listen.Fields("id").Value.ToString)
                                rs_hst_ademco_listen.MoveNext()
                            Loop
                            rs_hst_ademco_listen.Close()
                            rs_hst_ademco_listen = Nothing
                            conn.Close()
                            conn = Nothing
                        End If
                    ' The SERIAL keys run from SERIAL1 to SERIAL8, and each opens Receiver_serialN
                    ' with the same digit; for example, SERIAL3 opens Receiver_serial3. A key such
                    ' as SERIAL9 matches no case.
                    Case "SERIAL1"
                        Me.Text = "HST - SERIAL 1"
                        If carga_db(conn, "Receiver_serial1") Then
                            Dim rs_hst_serial_1 As New ADODB.Recordset
                            rs_hst_serial_1.Open("select * from receiber_hst order by id desc limit 300", conn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            Do While rs_hst_serial_1.EOF = False
                                Dim item_hst_serial1 As ListViewItem = Me.ListView1.Items.Add(rs_hst_serial_1.Fields("fecha").Value.ToString)
                                item_hst_serial1.SubItems.Add(1).Text = (rs_hst_serial_1.Fields("hora").Value.ToString)
                                item_hst_serial1.SubItems.Add(2).Text = (rs_hst_serial_1.Fields("mensaje").Value.ToString)
                                item_hst_serial1.SubItems.Add(3).Text = (rs_hst_serial_1.Fields("id").Value.ToString)
                                rs_hst_serial_1.MoveNext()
                            Loop
                            rs_hst_serial_1.Close()
                            rs_hst_serial_1 = Nothing
                            conn.Close()
                            conn = Nothing
                        End If
                    ' SERIAL2 opens Receiver_serial2 and follows the same read, copy and close
                    ' order as the branches above.
                    Case "SERIAL2"
                        Me.Text = "HST - SERIAL 2"
                        If carga_db(conn, "Receiver_serial2") Then
                            Dim rs_hst_serial_2 As New ADODB.Recordset
                            rs_hst_serial_2.Open("select * from receiber_hst order by id desc limit 300", conn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            Do While rs_hst_serial_2.EOF = False
                                Dim item_hst_serial2 As ListViewItem = Me.ListView1.Items.Add(rs_hst_serial_2.Fields("fecha").Value.ToString)
                                item_hst_serial2.SubItems.Add(1).Text = (rs_hst_serial_2.Fields("hora").Value.ToString)
                                item_hst_serial2.SubItems.Add(2).Text = (rs_hst_serial_2.Fields("mensaje").Value.ToString)
                                item_hst_serial2.SubItems.Add(3).Text = (rs_hst_serial_2.Fields("id").Value.ToString)
                                rs_hst_serial_2.MoveNext()
                            Loop
                            rs_hst_serial_2.Close()
                            rs_hst_serial_2 = Nothing
                            conn.Close()
                            conn = Nothing
                        End If
                    ' SERIAL3 opens Receiver_serial3; its title is HST - SERIAL 3.
                    Case "SERIAL3"
                        Me.Text = "HST - SERIAL 3"
                        If carga_db(conn, "Receiver_serial3") Then
                            Dim rs_hst_serial_3 As New ADODB.Recordset
                            rs_hst_serial_3.Open("select * from receiber_hst order by id desc limit 300", conn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            Do While rs_hst_serial_3.EOF = False
                                Dim item_hst_serial3 As ListViewItem = Me.ListView1.Items.Add(rs_hst_serial_3.Fields("fecha").Value.ToString)
                                item_hst_serial3.SubItems.Add(1).Text = (rs_hst_serial_3.Fields("hora").Value.ToString)
                                item_hst_serial3.SubItems.Add(2).Text = (rs_hst_serial_3.Fields("mensaje").Value.ToString)
                                item_hst_serial3.SubItems.Add(3).Text = (rs_hst_serial_3.Fields("id").Value.ToString)
                                rs_hst_serial_3.MoveNext()
                            Loop
                            rs_hst_serial_3.Close()
                            rs_hst_serial_3 = Nothing
                            conn.Close()
                            conn = Nothing
                        End If
                    ' SERIAL4 opens Receiver_serial4; the recordset and connection are closed only
                    ' after its loop reaches EOF.
                    Case "SERIAL4"
                        Me.Text = "HST - SERIAL 4"
                        If carga_db(conn, "Receiver_serial4") Then
                            Dim rs_hst_serial_4 As New ADODB.Recordset
                            rs_hst_serial_4.Open("select * from receiber_hst order by id desc limit 300", conn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            Do While rs_hst_serial_4.EOF = False
                                Dim item_hst_serial4 As ListViewItem = Me.ListView1.Items.Add(rs_hst_serial_4.Fields("fecha").Value.ToString)
                                item_hst_serial4.SubItems.Add(1).Text = (rs_hst_serial_4.Fields("hora").Value.ToString)
                                item_hst_serial4.SubItems.Add(2).Text = (rs_hst_serial_4.Fields("mensaje").Value.ToString)
                                item_hst_serial4.SubItems.Add(3).Text = (rs_hst_serial_4.Fields("id").Value.ToString)
                                rs_hst_serial_4.MoveNext()
                            Loop
                            rs_hst_serial_4.Close()
                            rs_hst_serial_4 = Nothing
                            conn.Close()
                            conn = Nothing
                        End If
                    ' SERIAL5 opens Receiver_serial5; an empty table there gives an empty list,
                    ' not an error.
                    Case "SERIAL5"
                        Me.Text = "HST - SERIAL 5"
                        If carga_db(conn, "Receiver_serial5") Then
                            Dim rs_hst_serial_5 As New ADODB.Recordset
                            rs_hst_serial_5.Open("select * from receiber_hst order by id desc limit 300", conn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            Do While rs_hst_serial_5.EOF = False
                                Dim item_hst_serial5 As ListViewItem = Me.ListView1.Items.Add(rs_hst_serial_5.Fields("fecha").Value.ToString)
                                item_hst_serial5.SubItems.Add(1).Text = (rs_hst_serial_5.Fields("hora").Value.ToString)
                                item_hst_serial5.SubItems.Add(2).Text = (rs_hst_serial_5.Fields("mensaje").Value.ToString)
                                item_hst_serial5.SubItems.Add(3).Text = (rs_hst_serial_5.Fields("id").Value.ToString)
                                rs_hst_serial_5.MoveNext()
                            Loop
                            rs_hst_serial_5.Close()
                            rs_hst_serial_5 = Nothing
                            conn.Close()
                            conn = Nothing
                        End If
                    ' SERIAL6 opens Receiver_serial6 with the same 300-row, highest-id-first
                    ' query.
                    Case "SERIAL6"
                        Me.Text = "HST - SERIAL 6"
                        If carga_db(conn, "Receiver_serial6") Then
                            Dim rs_hst_serial_6 As New ADODB.Recordset
                            rs_hst_serial_6.Open("select * from receiber_hst order by id desc limit 300", conn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            Do While rs_hst_serial_6.EOF = False
                                Dim item_hst_serial6 As ListViewItem = Me.ListView1.Items.Add(rs_hst_serial_6.Fields("fecha").Value.ToString)
                                item_hst_serial6.SubItems.Add(1).Text = (rs_hst_serial_6.Fields("hora").Value.ToString)
                                item_hst_serial6.SubItems.Add(2).Text = (rs_hst_serial_6.Fields("mensaje").Value.ToString)
                                item_hst_serial6.SubItems.Add(3).Text = (rs_hst_serial_6.Fields("id").Value.ToString)
                                rs_hst_serial_6.MoveNext()
                            Loop
                            rs_hst_serial_6.Close()
                            rs_hst_serial_6 = Nothing
                            conn.Close()
                            conn = Nothing
                        End If
                    ' SERIAL7 opens Receiver_serial7; a NULL field in its rows shows as an empty
                    ' cell.
                    Case "SERIAL7"
                        Me.Text = "HST - SERIAL 7"
                        If carga_db(conn, "Receiver_serial7") Then
                            Dim rs_hst_serial_7 As New ADODB.Recordset
                            rs_hst_serial_7.Open("select * from receiber_hst order by id desc limit 300", conn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            Do While rs_hst_serial_7.EOF = False
                                Dim item_hst_serial7 As ListViewItem = Me.ListView1.Items.Add(rs_hst_serial_7.Fields("fecha").Value.ToString)
                                item_hst_serial7.SubItems.Add(1).Text = (rs_hst_serial_7.Fields("hora").Value.ToString)
                                item_hst_serial7.SubItems.Add(2).Text = (rs_hst_serial_7.Fields("mensaje").Value.ToString)
                                item_hst_serial7.SubItems.Add(3).Text = (rs_hst_serial_7.Fields("id").Value.ToString)
                                rs_hst_serial_7.MoveNext()
                            Loop
                            rs_hst_serial_7.Close()
                            rs_hst_serial_7 = Nothing
                            conn.Close()
                            conn = Nothing
                        End If
                    ' SERIAL8 is the last case. A key not listed in any case leaves the new
                    ' connection unopened, because no branch calls carga_db.
                    Case "SERIAL8"
                        Me.Text = "HST - SERIAL 8"
                        If carga_db(conn, "Receiver_serial8") Then
                            Dim rs_hst_serial_8 As New ADODB.Recordset
                            rs_hst_serial_8.Open("select * from receiber_hst order by id desc limit 300", conn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            Do While rs_hst_serial_8.EOF = False
                                Dim item_hst_serial8 As ListViewItem = Me.ListView1.Items.Add(rs_hst_serial_8.Fields("fecha").Value.ToString)
                                item_hst_serial8.SubItems.Add(1).Text = (rs_hst_serial_8.Fields("hora").Value.ToString)
                                item_hst_serial8.SubItems.Add(2).Text = (rs_hst_serial_8.Fields("mensaje").Value.ToString)
                                item_hst_serial8.SubItems.Add(3).Text = (rs_hst_serial_8.Fields("id").Value.ToString)
                                rs_hst_serial_8.MoveNext()
                            Loop
                            rs_hst_serial_8.Close()
                            rs_hst_serial_8 = Nothing
                            conn.Close()
                            conn = Nothing
                        End If
                End Select
            End If
        Catch ex As Exception
            ' Err.Clear resets the Visual Basic Err object, which the runtime fills when an
            ' exception is caught. The failure is still reported below through ex.Message.
            Err.Clear()
            ' Closing the connection also closes any recordset still open on it.
            If conn IsNot Nothing AndAlso (conn.State And ADODB.ObjectStateEnum.adStateOpen) <> 0 Then conn.Close()
            ' Dropping the reference ends this handler's hold on the connection, whether or not it
            ' had been opened.
            conn = Nothing
            ' The message box appears after cleanup, and the form still opens with any rows added
            ' before the failure. For example, if the 121st row threw, 120 rows remain listed.
            MsgBox(ex.Message)
        End Try
    End Sub
End Class

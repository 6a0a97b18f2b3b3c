' Builds a report window of the latest stored event for every partition and can export it as a
' spreadsheet. On load, revisa_datos reads each partition row, looks up client details and the
' history table, and places the row in ListView1 when its event is dated today, or in ListView2
' when it is older, unparsable or missing. The export handler then reads both lists back by column
' position into an in-memory recordset, tagging each row with a status by list, and passes it to
' Module3.reporte_excel. Both lists must keep the same twelve columns in the same order, because
' filling and exporting both depend on those indexes.
Imports Tellatra.cliente_datos
Imports ADODB
Imports System.Windows
''' <summary>
''' ListView1 holds partitions whose last event is from today. ListView2 holds partitions whose last
''' event is older or absent. The export handler depends on that split to set the status column.
''' </summary>
Public Class Frm_est_hst

    ''' <summary>
    ''' Kept for the form's lifetime. Its only use shown here is the call in the Load handler.
    ''' </summary>
    Private lengua As New lenguaje

    Private Sub ExportarAExcelToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExportarAExcelToolStripMenuItem.Click

        ' Fields are appended before Open is called with no source or connection. This makes the
        ' recordset exist only in memory, so AddNew works on it without any table behind it.
        Dim rs As New ADODB.Recordset
        Try

            With rs
                With .Fields
                    ' The field order here differs from the list column order. Values below are
                    ' assigned by field name, so reordering these appends does not change which
                    ' cell lands in which field.
                    .Append("cuenta_mst", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("fecha", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("hora", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("particion", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("nom_cuenta", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("tipo", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("codigo", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("descripcion", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("num_part", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("comentario", DataTypeEnum.adLongVarWChar, 1000, FieldAttributeEnum.adFldIsNullable)
                    .Append("direccion", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("ciudad", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("identificacion", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("estado", DataTypeEnum.adVarWChar, 100, FieldAttributeEnum.adFldIsNullable)
                End With
                .Open()
            End With
            Dim i As Integer
            If ListView1.Items.Count > 0 Then
                For i = 0 To ListView1.Items.Count - 1
                    With rs
                        .AddNew()
                        ' Item text is column 0 (account). Both branches leave the field holding
                        ' the cell's text, so an empty cell is stored as an empty string rather
                        ' than Null.
                        If ListView1.Items(i).Text <> "" Then
                            .Fields("cuenta_mst").Value = ListView1.Items(i).Text
                        Else
                            .Fields("cuenta_mst").Value = ""
                        End If
                        ' The SubItems indexes follow the column order built in revisa_datos: 1
                        ' customer, 2 partition, 3 partition number, 4 date, 5 time, 6 code, 7
                        ' type, 8 description, 9 address, 10 city, 11 ID. A row with fewer
                        ' subitems would throw here and end up in the Catch.
                        If ListView1.Items(i).SubItems(1).Text <> "" Then
                            .Fields("nom_cuenta").Value = ListView1.Items(i).SubItems(1).Text
                        Else
                            .Fields("nom_cuenta").Value = ""
                        End If
                        If ListView1.Items(i).SubItems(2).Text <> "" Then
                            .Fields("particion").Value = ListView1.Items(i).SubItems(2).Text
                        Else
                            .Fields("particion").Value = ""
                        End If
                        If ListView1.Items(i).SubItems(3).Text <> "" Then
                            .Fields("num_part").Value = ListView1.Items(i).SubItems(3).Text
                        Else
                            .Fields("num_part").Value = ""
                        End If
                        If ListView1.Items(i).SubItems(4).Text <> "" Then
                            .Fields("fecha").Value = ListView1.Items(i).SubItems(4).Text
                        Else
                            .Fields("fecha").Value = ""
                        End If
                        If ListView1.Items(i).SubItems(5).Text <> "" Then
                            .Fields("hora").Value = ListView1.Items(i).SubItems(5).Text
                        Else
                            .Fields("hora").Value = ""
                        End If
                        If ListView1.Items(i).SubItems(6).Text <> "" Then
                            .Fields("codigo").Value = ListView1.Items(i).SubItems(6).Text
                        Else
                            .Fields("codigo").Value = ""
                        End If
                        If ListView1.Items(i).SubItems(7).Text <> "" Then
                            .Fields("tipo").Value = ListView1.Items(i).SubItems(7).Text
                        Else
                            .Fields("tipo").Value = ""
                        End If
                        If ListView1.Items(i).SubItems(8).Text <> "" Then
                            .Fields("descripcion").Value = ListView1.Items(i).SubItems(8).Text
                        Else
                            .Fields("descripcion").Value = ""
                        End If
                        If ListView1.Items(i).SubItems(9).Text <> "" Then
                            .Fields("direccion").Value = ListView1.Items(i).SubItems(9).Text
                        Else
                            .Fields("direccion").Value = ""
                        End If
                        If ListView1.Items(i).SubItems(10).Text <> "" Then
                            .Fields("ciudad").Value = ListView1.Items(i).SubItems(10).Text
                        Else
                            .Fields("ciudad").Value = ""
                        End If
                        If ListView1.Items(i).SubItems(11).Text <> "" Then
                            .Fields("identificacion").Value = ListView1.Items(i).SubItems(11).Text
                        Else
                            .Fields("identificacion").Value = ""
                        End If
                        ' Every row from ListView1 (event dated today) gets the fixed status
                        ' "Normal", whatever the language.
                        .Fields("estado").Value = "Normal"

                    End With
                Next
            End If
            ' The same mapping is repeated for ListView2. These rows follow the ListView1 rows in
            ' the recordset, so the export lists today's rows first.
            If ListView2.Items.Count > 0 Then

                For i = 0 To ListView2.Items.Count - 1
                    With rs
                        .AddNew()
                        If ListView2.Items(i).Text <> "" Then
                            .Fields("cuenta_mst").Value = ListView2.Items(i).Text
                        Else
                            .Fields("cuenta_mst").Value = ""
                        End If
                        If ListView2.Items(i).SubItems(1).Text <> "" Then
                            .Fields("nom_cuenta").Value = ListView2.Items(i).SubItems(1).Text
                        Else
                            .Fields("nom_cuenta").Value = ""
                        End If
                        If ListView2.Items(i).SubItems(2).Text <> "" Then
                            .Fields("particion").Value = ListView2.Items(i).SubItems(2).Text
                        Else
                            .Fields("particion").Value = ""
                        End If
                        If ListView2.Items(i).SubItems(3).Text <> "" Then
                            .Fields("num_part").Value = ListView2.Items(i).SubItems(3).Text
                        Else
                            .Fields("num_part").Value = ""
                        End If
                        If ListView2.Items(i).SubItems(4).Text <> "" Then
                            .Fields("fecha").Value = ListView2.Items(i).SubItems(4).Text
                        Else
                            .Fields("fecha").Value = ""
                        End If
                        If ListView2.Items(i).SubItems(5).Text <> "" Then
                            .Fields("hora").Value = ListView2.Items(i).SubItems(5).Text
                        Else
                            .Fields("hora").Value = ""
                        End If
                        If ListView2.Items(i).SubItems(6).Text <> "" Then
                            .Fields("codigo").Value = ListView2.Items(i).SubItems(6).Text
                        Else
                            .Fields("codigo").Value = ""
                        End If
                        If ListView2.Items(i).SubItems(7).Text <> "" Then
                            .Fields("tipo").Value = ListView2.Items(i).SubItems(7).Text
                        Else
                            .Fields("tipo").Value = ""
                        End If
                        If ListView2.Items(i).SubItems(8).Text <> "" Then
                            .Fields("descripcion").Value = ListView2.Items(i).SubItems(8).Text
                        Else
                            .Fields("descripcion").Value = ""
                        End If
                        If ListView2.Items(i).SubItems(9).Text <> "" Then
                            .Fields("direccion").Value = ListView2.Items(i).SubItems(9).Text
                        Else
                            .Fields("direccion").Value = ""
                        End If
                        If ListView2.Items(i).SubItems(10).Text <> "" Then
                            .Fields("ciudad").Value = ListView2.Items(i).SubItems(10).Text
                        Else
                            .Fields("ciudad").Value = ""
                        End If
                        If ListView2.Items(i).SubItems(11).Text <> "" Then
                            .Fields("identificacion").Value = ListView2.Items(i).SubItems(11).Text
                        Else
                            .Fields("identificacion").Value = ""
                        End If
                        ' Every ListView2 row is marked as failed in the current language. This
                        ' includes partitions that never received an event, because revisa_datos
                        ' puts those rows in ListView2 as well.
                        If idioma = "English" Then
                            .Fields("estado").Value = "Fail"
                        Else
                            .Fields("estado").Value = "Falla"
                        End If

                    End With
                Next
            End If
            ' After AddNew the current record is the last one added, so EOF is False whenever at
            ' least one row was copied. A recordset with no rows is at EOF, which takes the "no
            ' records" branch.
            If Not rs.EOF Then
                SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                SaveFileDialog1.Title = "Guardar Como"
                ' The name is reset before the dialog is shown, so cancelling leaves it empty. The
                ' empty name, not the dialog result, is what the check below treats as "no file
                ' chosen".
                SaveFileDialog1.FileName = ""
                SaveFileDialog1.ShowDialog()
                If Not SaveFileDialog1.FileName = "" Then
                    ' The recordset is passed while still positioned on its last added record. It
                    ' is closed only after this call returns.
                    Module3.reporte_excel(rs, SaveFileDialog1.FileName)
                Else
                    If idioma = "English" Then
                        MsgBox("No file Selected", MsgBoxStyle.Exclamation)
                    Else
                        MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                    End If

                End If
            Else
                If idioma = "English" Then
                    MsgBox("There are no Records")
                Else
                    MsgBox("No Existen Registros")
                End If

            End If
            ' The recordset is closed on every normal path, including when nothing was exported.
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            ' Any failure while filling or exporting is shown as a message, and then the recordset
            ' is released.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            rs.Close()
            rs = Nothing
            Err.Clear()
        End Try

    End Sub

    Private Sub Frm_est_hst_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    Private Sub Frm_est_hst_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown


        ' Closes the form on Escape. This only fires for keys the form itself receives.
        If e.KeyValue = Keys.Escape Then

            Me.Close()

        End If

    End Sub

    Private Sub Frm_est_hst_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_est_hst()
        Me.ListView1.Items.Clear()
        Me.ListView2.Items.Clear()

        ' The title is chosen by the same language check used for the column headers and messages.
        If idioma = "English" Then
            Me.Text = "REPORT HISTORICAL EVENTS OF THE PAST PARTITIONS"
        Else
            Me.Text = "REPORTE HISTORICO DE LOS ULTIMOS EVENTOS DE LAS PARTICIONES"
        End If
        ' The wait cursor covers the whole synchronous load. Timer5 on Frmmon is off only while
        ' revisa_datos runs and is switched back on as soon as it returns.
        Me.Cursor = Cursors.WaitCursor
        Frmmon.Timer5.Enabled = False
        revisa_datos()
        Frmmon.Timer5.Enabled = True
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Rebuilds both lists from scratch. Each partition row produces exactly one list row: one from
    ''' its history record, or one with placeholder text when it has no history.
    ''' </summary>
    Private Sub revisa_datos()
        Dim rs_htsg, rs_hist As ADODB.Recordset
        Dim fec_f As Date
        Dim fec_sist As Date

        Dim cliente As New registro_cli

        Dim sin_fecha, sin_hora, sin_codigo, sin_tipo, sin_eventos As String


        ' Items and columns are both cleared, so a repeated call does not stack duplicate rows or
        ' headers. The columns are then re-created in the current language.
        Me.ListView1.Items.Clear()
        Me.ListView2.Items.Clear()

        Me.ListView1.Columns.Clear()
        Me.ListView2.Columns.Clear()
        ' Both languages add the same twelve columns in the same order. Index 0 is the item text
        ' and 1 to 11 are the subitems filled below and read back by the export.
        If idioma = "English" Then
            Me.ListView1.Columns.Add("ACCONT", 90, HorizontalAlignment.Left)
            Me.ListView1.Columns.Add("CUSTOMER", 250, HorizontalAlignment.Left)
            Me.ListView1.Columns.Add("PARTITION", 250, HorizontalAlignment.Left)
            Me.ListView1.Columns.Add("NUM PART", 50, HorizontalAlignment.Center)
            Me.ListView1.Columns.Add("DATE", 90, HorizontalAlignment.Center)
            Me.ListView1.Columns.Add("TIME", 90, HorizontalAlignment.Center)
            Me.ListView1.Columns.Add("CODE", 90, HorizontalAlignment.Center)
            Me.ListView1.Columns.Add("TYPE", 250)
            Me.ListView1.Columns.Add("DESCRIPTION", 300)
            Me.ListView1.Columns.Add("ADDRESS", 300)
            Me.ListView1.Columns.Add("CITY", 150)
            Me.ListView1.Columns.Add("ID / RUC", 100)
            Me.ListView2.Columns.Add("ACCONT", 90, HorizontalAlignment.Left)
            Me.ListView2.Columns.Add("CUSTOMER", 250, HorizontalAlignment.Left)
            Me.ListView2.Columns.Add("PARTITION", 250, HorizontalAlignment.Left)
            Me.ListView2.Columns.Add("NUM PART", 50, HorizontalAlignment.Center)
            Me.ListView2.Columns.Add("DATE", 90, HorizontalAlignment.Center)
            Me.ListView2.Columns.Add("TIME", 90, HorizontalAlignment.Center)
            Me.ListView2.Columns.Add("CODE", 90, HorizontalAlignment.Center)
            Me.ListView2.Columns.Add("TYPE", 250)
            Me.ListView2.Columns.Add("DESCRIPCION", 300)
            Me.ListView2.Columns.Add("ADDRESS", 300)
            Me.ListView2.Columns.Add("CITY", 150)
            Me.ListView2.Columns.Add("ID / RUC", 100)


        Else
            Me.ListView1.Columns.Add("CUENTA", 90, HorizontalAlignment.Left)
            Me.ListView1.Columns.Add("CLIENTE", 250, HorizontalAlignment.Left)
            Me.ListView1.Columns.Add("PARTICION", 250, HorizontalAlignment.Left)
            Me.ListView1.Columns.Add("NUM PART", 50, HorizontalAlignment.Center)
            Me.ListView1.Columns.Add("FECHA", 90, HorizontalAlignment.Center)
            Me.ListView1.Columns.Add("HORA", 90, HorizontalAlignment.Center)
            Me.ListView1.Columns.Add("CODIGO", 90, HorizontalAlignment.Center)
            Me.ListView1.Columns.Add("TIPO", 250)
            Me.ListView1.Columns.Add("DESCRIPCION", 300)
            Me.ListView1.Columns.Add("DIRECCION", 300)
            Me.ListView1.Columns.Add("CIUDAD", 150)
            Me.ListView1.Columns.Add("ID / RUC", 100)
            Me.ListView2.Columns.Add("CUENTA", 90, HorizontalAlignment.Left)
            Me.ListView2.Columns.Add("CLIENTE", 250, HorizontalAlignment.Left)
            Me.ListView2.Columns.Add("PARTICION", 250, HorizontalAlignment.Left)
            Me.ListView2.Columns.Add("NUM PART", 50, HorizontalAlignment.Center)
            Me.ListView2.Columns.Add("FECHA", 90, HorizontalAlignment.Center)
            Me.ListView2.Columns.Add("HORA", 90, HorizontalAlignment.Center)
            Me.ListView2.Columns.Add("CODIGO", 90, HorizontalAlignment.Center)
            Me.ListView2.Columns.Add("TIPO", 250)
            Me.ListView2.Columns.Add("DESCRIPCION", 300)
            Me.ListView2.Columns.Add("DIRECCION", 300)
            Me.ListView2.Columns.Add("CIUDAD", 150)
            Me.ListView2.Columns.Add("ID / RUC", 100)
        End If

        ' Ascending sorting orders rows by the item text (account) as strings, not numbers. An
        ' account "10" therefore appears before "9". The export reads rows in this displayed
        ' order.
        Me.ListView1.Sorting = SortOrder.Ascending
        Me.ListView2.Sorting = SortOrder.Ascending


        rs_htsg = New ADODB.Recordset
        ' FormatDateTime returns a date-only string, and assigning it to a Date yields midnight of
        ' the current local day. It is computed once, so every row is compared against the same
        ' day.
        fec_sist = FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortDate)

        ' dbs serves as the open connection for both this query and the history commands below.
        ' The partition rows are visited in account order.
        rs_htsg.Open("select * from particiones order by cuenta_mst", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Try
        Do While Not rs_htsg.EOF

            cliente = New registro_cli
            ' Client details are loaded per partition row from its account. Address, city and ID
            ' from the resulting record fill columns 9 to 11, whichever list the row lands in.
            Dim c As New cliente_datos(rs_htsg.Fields("cuenta_mst").Value.ToString)
            c.datos_cliente()
            cliente = c.Registro_Cliente
            rs_hist = New ADODB.Recordset

            Dim cmd_hist As New ADODB.Command
            cmd_hist.ActiveConnection = dbs
            cmd_hist.CommandText = "select * from hist_cuentas where cuenta_mst = ? and num_part = ?"
            ' Parameters bind to the two ? markers by position, so this Append must come before
            ' the num_part one. Both values are sent as text, including the partition number.
            cmd_hist.Parameters.Append(cmd_hist.CreateParameter("cuenta_mst", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, rs_htsg.Fields("cuenta_mst").Value.ToString))
            cmd_hist.Parameters.Append(cmd_hist.CreateParameter("num_part", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, rs_htsg.Fields("num_part").Value.ToString))
            ' The connection comes from the command, so the connection argument of Open is left
            ' out. A new command and recordset are built for every partition.
            rs_hist.Open(cmd_hist, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            ' Only the first row returned for the account and partition is read. Any further
            ' history rows for the same pair are ignored.
            If Not rs_hist.EOF Then

                ' The stored fecha is parsed with the current culture and cut to a date. A value
                ' that does not parse is treated as not dated today.
                Dim fec_parse As Date
                If Date.TryParse(rs_hist.Fields("fecha").Value.ToString, fec_parse) Then
                    ' As with fec_sist, the short-date string is converted back to a Date at
                    ' midnight. A fecha at 09:15 and a current time of 16:40 on the same day both
                    ' become that day's midnight and compare equal.
                    fec_f = FormatDateTime(fec_parse, DateFormat.ShortDate)
                Else
                    fec_f = Date.MinValue
                End If

                If fec_sist = fec_f Then

                    ' The Add call returns the new item, whose text is column 0. It is inserted at
                    ' its sorted position rather than at the end.
                    Dim fila As ListViewItem = Me.ListView1.Items.Add(rs_hist.Fields("cuenta_mst").Value.ToString)

                    ' The integer argument only becomes the subitem's initial text and is
                    ' overwritten at once. A subitem's column is set by the order of these Add
                    ' calls, not by the number passed.
                    fila.SubItems.Add(1).Text = rs_hist.Fields("nom_cuenta").Value.ToString
                    fila.SubItems.Add(2).Text = rs_hist.Fields("particion").Value.ToString
                    fila.SubItems.Add(3).Text = rs_hist.Fields("num_part").Value.ToString
                    fila.SubItems.Add(4).Text = rs_hist.Fields("fecha").Value.ToString
                    fila.SubItems.Add(5).Text = rs_hist.Fields("hora").Value.ToString
                    fila.SubItems.Add(6).Text = rs_hist.Fields("codigo").Value.ToString
                    fila.SubItems.Add(7).Text = rs_hist.Fields("tipo").Value.ToString
                    fila.SubItems.Add(8).Text = rs_hist.Fields("descripcion").Value.ToString
                    fila.SubItems.Add(9).Text = cliente.direccion
                    fila.SubItems.Add(10).Text = cliente.ciudad
                    fila.SubItems.Add(11).Text = cliente.identificacion

                Else


                    ' Rows whose stored date is not today, including those whose fecha failed to
                    ' parse, go to ListView2. They are filled the same way as ListView1 rows.
                    Dim fila As ListViewItem = Me.ListView2.Items.Add(rs_hist.Fields("cuenta_mst").Value.ToString)

                    fila.SubItems.Add(1).Text = rs_hist.Fields("nom_cuenta").Value.ToString
                    fila.SubItems.Add(2).Text = rs_hist.Fields("particion").Value.ToString
                    fila.SubItems.Add(3).Text = rs_hist.Fields("num_part").Value.ToString
                    fila.SubItems.Add(4).Text = rs_hist.Fields("fecha").Value.ToString
                    fila.SubItems.Add(5).Text = rs_hist.Fields("hora").Value.ToString
                    fila.SubItems.Add(6).Text = rs_hist.Fields("codigo").Value.ToString
                    fila.SubItems.Add(7).Text = rs_hist.Fields("tipo").Value.ToString
                    fila.SubItems.Add(8).Text = rs_hist.Fields("descripcion").Value.ToString
                    fila.SubItems.Add(9).Text = cliente.direccion
                    fila.SubItems.Add(10).Text = cliente.ciudad
                    fila.SubItems.Add(11).Text = cliente.identificacion


                End If
            Else
                ' Placeholder texts are chosen per language for a partition with no history row at
                ' all.
                If idioma = "English" Then
                    sin_fecha = "NOT DATE"
                    sin_hora = "NOT TIME"
                    sin_codigo = "NO CODE"
                    sin_tipo = "NOT TYPE "
                    sin_eventos = "NOT EVENTS RECEIVED"

                Else
                    sin_fecha = "SIN FECHA"
                    sin_hora = "SIN HORA"
                    sin_codigo = "SIN CODIGO"
                    sin_tipo = "SIN TIPO"
                    sin_eventos = "NO SE HA RECIVIDO EVENTOS"
                End If
                ' With no history record, the account, customer, partition and number come from
                ' the partition row itself, and the event columns carry the placeholders.
                Dim fila As ListViewItem = Me.ListView2.Items.Add(rs_htsg.Fields("cuenta_mst").Value.ToString)

                fila.SubItems.Add(1).Text = rs_htsg.Fields("nom_cuenta").Value.ToString
                fila.SubItems.Add(2).Text = rs_htsg.Fields("particion").Value.ToString
                fila.SubItems.Add(3).Text = rs_htsg.Fields("num_part").Value.ToString
                fila.SubItems.Add(4).Text = sin_fecha
                fila.SubItems.Add(5).Text = sin_hora
                fila.SubItems.Add(6).Text = sin_codigo
                fila.SubItems.Add(7).Text = sin_tipo
                fila.SubItems.Add(8).Text = sin_eventos
                fila.SubItems.Add(9).Text = cliente.direccion
                fila.SubItems.Add(10).Text = cliente.ciudad
                fila.SubItems.Add(11).Text = cliente.identificacion

            End If
            ' The history recordset is closed before moving on, so at most one is open at a time.
            rs_hist.Close()
            rs_hist = Nothing
            cliente = Nothing
            rs_htsg.MoveNext()

        Loop
        Finally
            ' This runs when an exception leaves the loop partway through. rs_hist is Nothing if
            ' the loop never ran or already released it, and the check handles both cases.
            If rs_hist IsNot Nothing AndAlso rs_hist.State <> ObjectStateEnum.adStateClosed Then rs_hist.Close()
            rs_hist = Nothing
            ' rs_htsg was opened before the Try, so it is never Nothing here. Only its state needs
            ' checking.
            If rs_htsg.State <> ObjectStateEnum.adStateClosed Then rs_htsg.Close()
            rs_htsg = Nothing
        End Try

    End Sub



    ''' <summary>
    ''' Closes the form in the same way as the Escape key.
    ''' </summary>
    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()


    End Sub
End Class

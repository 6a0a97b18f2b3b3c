' Turns the form's client and partition recordsets into an account report, either as tables inside
' a report viewer shown through Frm_reportes or as four in-memory ADODB recordsets written out by
' reporte_excel_dat. Both paths walk rst_clientes from its first record. For each client they
' requery rst_particiones, filter it to that account, read it and then clear the filter, so the
' two shared recordsets are always handled in that order. The agrega_* helpers run once per
' partition and receive the detail table or recordset to fill; in the viewer path the row counts
' of the five tables then pick one Frm_reportes loader. The idioma field chooses English or
' Spanish for the no-data and no-file messages and for the save dialog's text.
Imports System.Security.Cryptography
Imports ADODB
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.IO
Imports GMap.NET.WindowsForms
Imports GMap.NET
Imports GMap.NET.MapProviders
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.MsgBoxStyle
Imports System.IO.File
Imports System.Data


Partial Public Class frm_opclient
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the account report from rst_clientes and rst_particiones. With CheckBox5 clear it
    ''' fills the tables of a new reportviewer and shows Frm_reportes. With CheckBox5 checked it
    ''' fills four ADODB recordsets and hands them to reporte_excel_dat to save as an .xls file. All
    ''' partition detail needs RadioButton1: phones also need CheckBox1, users CheckBox2, zones
    ''' CheckBox3 and schedules CheckBox4. Any exception ends the whole run with one message box.
    ''' </summary>
    Private Sub datos_sin()

        Try
            ' CheckBox5 is read once here to choose the output; the viewer path and the Excel path
            ' each make their own full pass over the clients and partitions.
            If CheckBox5.Checked = False Then

                ' A new viewer is created on every run. Its tables rpt_cliente, rpt_part, rpt_usr,
                ' rpt_zone and rpt_horario receive every row built below.
                Dim frm As New reportviewer

                ' frm goes to carga_logo before any row is added, and the same object is later
                ' handed to the chosen Frm_reportes loader, so both work on this one viewer.
                Call carga_logo(frm)
                ' The five table references are fetched once and reused for the whole run; every
                ' row added through them lives in frm, which is what the loaders receive.
                Dim tbrpt_cliente As DataTable = frm.Tables("rpt_cliente")
                Dim tbrpt_part As DataTable = frm.Tables("rpt_part")
                Dim tbrpt_usr As DataTable = frm.Tables("rpt_usr")
                Dim tbrpt_zone As DataTable = frm.Tables("rpt_zone")
                Dim tbrpt_horario As DataTable = frm.Tables("rpt_horario")

                ' Requery reloads the clients and puts the cursor on the first record. The loop
                ' therefore covers every client the recordset holds, wherever other code left the
                ' cursor.
                rst_clientes.Requery()
                ' No path in the body leaves early, so each pass ends at the MoveNext at its
                ' bottom, and the loop stops once the cursor moves past the last client.
                While Not rst_clientes.EOF

                    ' nrow first holds the client row and is then reassigned to a fresh NewRow for
                    ' each partition, so a row already added to its table is never written again.
                    Dim nrow As DataRow

                    ' NewRow gives a row with the table's columns, but the row joins the table
                    ' only at Rows.Add, so a failure while filling it leaves no half-filled row in
                    ' the table.
                    nrow = tbrpt_cliente.NewRow

                    ' cuenta_mst is always set. The same value is written to each of this client's
                    ' partition rows, which is what ties them to this row.
                    nrow("cuenta_mst") = rst_clientes.Fields("cuenta").Value.ToString

                    ' A null column is left unset in the row. Name, address and note pass through
                    ' valida_text_rep; city, ini_monitoreo and num_id are copied as text
                    ' unchanged.
                    If IsDBNull(rst_clientes.Fields("nombre").Value) Then
                    Else
                        ' Reached only for a non-null name. Without the IsDBNull test, DBNull's
                        ' ToString would yield an empty string and the column would hold that
                        ' instead of staying unset.
                        nrow("nom_cuenta") = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                    End If

                    If IsDBNull(rst_clientes.Fields("Ciudad").Value) Then
                    Else
                        nrow("ciudad") = rst_clientes.Fields("Ciudad").Value.ToString
                    End If

                    If IsDBNull(rst_clientes.Fields("direccion").Value) Then
                    Else
                        nrow("direccion") = valida_text_rep(rst_clientes.Fields("direccion").Value.ToString)
                    End If

                    If IsDBNull(rst_clientes.Fields("nota").Value) Then

                    Else
                        nrow("nota") = valida_text_rep(rst_clientes.Fields("nota").Value.ToString)
                    End If

                    If IsDBNull(rst_clientes.Fields("ini_monitoreo").Value) Then

                    Else
                        ' If the column holds a date or a number, ToString formats it with the
                        ' current culture, so the text that reaches the report follows the
                        ' machine's regional settings.
                        nrow("ini_monitoreo") = rst_clientes.Fields("ini_monitoreo").Value.ToString
                    End If

                    If IsDBNull(rst_clientes.Fields("num_id").Value) Then

                    Else
                        nrow("num_id") = rst_clientes.Fields("num_id").Value.ToString
                    End If

                    ' The client row is added before its partitions are read, so tbrpt_cliente
                    ' counts every client, including those with no partitions, and the layout
                    ' choice later tests that count.
                    tbrpt_cliente.Rows.Add(nrow)

                    ' Requery and then Filter give only this account's partitions, compared as
                    ' quoted text. An account with no partitions is at EOF at once, so its client
                    ' row stands alone.
                    rst_particiones.Requery()
                    ' For example, for account 1001 the filter reads cuenta_mst = '1001', so
                    ' partitions are matched on the text form of the account.
                    rst_particiones.Filter = "cuenta_mst = '" & rst_clientes.Fields("cuenta").Value.ToString & "'"
                    ' The loop ends at EOF of the filtered view, so only this account's partitions
                    ' are visited, each once.
                    While Not rst_particiones.EOF

                        ' Every partition gets one rpt_part row whatever options are chosen. Only
                        ' the phones and the detail tables depend on the options.
                        nrow = tbrpt_part.NewRow

                        ' The account is taken from the client recordset rather than the
                        ' partition, giving exactly the text stored in the client row's
                        ' cuenta_mst.
                        nrow("cuenta_mst") = rst_clientes.Fields("cuenta").Value.ToString

                        ' num_part and particion have no null test: a null becomes the empty
                        ' string that DBNull's ToString returns, so these two columns are always
                        ' set.
                        nrow("num_part") = rst_particiones.Fields("num_part").Value.ToString
                        nrow("particion") = rst_particiones.Fields("particion").Value.ToString

                        ' Phones are copied only when RadioButton1 and CheckBox1 are both checked.
                        ' Otherwise telefono1 to telefono3 stay unset.
                        If RadioButton1.Checked = True And CheckBox1.Checked = True Then

                            ' Each of the three phones is tested for null on its own, so a
                            ' partition with only telefono2 fills just that column.
                            If IsDBNull(rst_particiones.Fields("telefono1").Value) Then

                            Else
                                nrow("telefono1") = rst_particiones.Fields("telefono1").Value.ToString
                            End If

                            If IsDBNull(rst_particiones.Fields("telefono2").Value) Then
                            Else
                                nrow("telefono2") = rst_particiones.Fields("telefono2").Value.ToString
                            End If

                            If IsDBNull(rst_particiones.Fields("telefono3").Value) Then
                            Else
                                nrow("telefono3") = rst_particiones.Fields("telefono3").Value.ToString
                            End If
                            ' Details are looked up by the partition's own cuenta_mst and
                            ' num_part. Under the filter these match the current client's account.
                            If RadioButton1.Checked = True And CheckBox2.Checked = True Then
                                ' Any rows this helper adds to tbrpt_usr count toward the layout
                                ' choice made after the loop.
                                agrega_usuario(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tbrpt_usr)
                            End If

                            ' Inside this branch RadioButton1 is already known to be checked, so
                            ' only CheckBox3 decides whether zones are added.
                            If RadioButton1.Checked = True And CheckBox3.Checked = True Then
                                agrega_zone_rep(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tbrpt_zone)
                            End If

                            ' As with zones, only CheckBox4 decides here; schedules are requested
                            ' after users and zones for the same partition.
                            If RadioButton1.Checked = True And CheckBox4.Checked = True Then

                                agrega_horario(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tbrpt_horario)
                            End If

                        Else

                            ' This cascade gives the same result as the branch above. With
                            ' RadioButton1 checked, CheckBox2, CheckBox3 and CheckBox4 each add
                            ' users, zones or schedules on their own, and each helper runs at most
                            ' once per partition. For example, CheckBox3 and CheckBox4 without
                            ' CheckBox1 or CheckBox2 reach the third test, which adds zones and
                            ' then schedules.
                            If RadioButton1.Checked = True And CheckBox2.Checked = True And CheckBox1.Checked = False Then
                                ' Reached with phones off and CheckBox2 checked; zones and
                                ' schedules for this case are handled inside this branch, right
                                ' after users.
                                agrega_usuario(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tbrpt_usr)
                                ' RadioButton1 is already true here, so each of these two tests
                                ' turns on its own checkbox alone.
                                If RadioButton1.Checked = True And CheckBox3.Checked = True Then
                                    agrega_zone_rep(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tbrpt_zone)
                                End If
                                If RadioButton1.Checked = True And CheckBox4.Checked = True Then
                                    agrega_horario(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tbrpt_horario)
                                End If
                            Else
                                ' When RadioButton1 is checked, reaching here already means
                                ' CheckBox1 and CheckBox2 are clear, so only CheckBox3 decides.
                                ' With RadioButton1 clear, every test in this cascade fails and
                                ' the partition gets no detail rows.
                                If RadioButton1.Checked = True And CheckBox3.Checked = True And CheckBox1.Checked = False And CheckBox2.Checked = False Then
                                    agrega_zone_rep(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tbrpt_zone)
                                    If RadioButton1.Checked = True And CheckBox4.Checked = True Then
                                        agrega_horario(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tbrpt_horario)
                                    End If
                                Else
                                    ' With RadioButton1 checked, CheckBox1, CheckBox2 and
                                    ' CheckBox3 are all known to be clear here, so this adds
                                    ' schedules alone.
                                    If RadioButton1.Checked = True And CheckBox4.Checked = True And CheckBox1.Checked = False And CheckBox2.Checked = False And CheckBox3.Checked = False Then
                                        agrega_horario(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tbrpt_horario)
                                    End If
                                End If

                            End If

                        End If

                        ' The partition row is added only after its detail rows have been written.
                        tbrpt_part.Rows.Add(nrow)

                        ' MoveNext follows the row add on every path, so each partition is read
                        ' once.
                        rst_particiones.MoveNext()
                    End While

                    ' Clearing the filter leaves rst_particiones unfiltered for the rest of the
                    ' form.
                    rst_particiones.Filter = ""

                    ' The client cursor advances only after its partition pass and filter reset,
                    ' so the next client starts with a fresh Requery of the partitions.
                    rst_clientes.MoveNext()
                End While
                ' rst_clientes is left without a filter once the report is built.
                rst_clientes.Filter = ""
                ' Picks a layout from the checked options and from which tables received rows.
                ' When nothing is picked, for example with RadioButton1 clear, Frm_reportes is
                ' not shown below: every loader sets the viewer's ReportSource.
                Frm_reportes.CrystalReportViewer1.ReportSource = Nothing
                ' With RadioButton1 clear the whole selection is skipped, even though client and
                ' partition rows were built, and no message tells the user.
                If RadioButton1.Checked = True Then
                    ' With phones (CheckBox1), the cargar_datos_* layouts are used and clients and
                    ' partitions must both have rows. Without phones, the cargar_* layouts depend
                    ' only on the detail tables.
                    Select Case CheckBox1.Checked
                        ' CheckBox1 picks between the two families of layouts; each branch below
                        ' tests the detail checkboxes first and the row counts after.
                        Case True
                            ' Select Case True runs only the first checked box in the order
                            ' CheckBox2, CheckBox3, CheckBox4. Users therefore outrank zones, and
                            ' zones outrank schedules, in choosing the branch.
                            Select Case True

                                ' Select Case True compares each Case expression with True, so
                                ' this Case matches exactly when CheckBox2 is checked.
                                Case CheckBox2.Checked
                                    ' Under users, CheckBox3 and CheckBox4 split the four
                                    ' combinations of zones and schedules.
                                    Select Case CheckBox3.Checked
                                        Case True
                                            Select Case CheckBox4.Checked

                                                Case True
                                                    ' A requested detail that came back empty drops out
                                                    ' of the layout. For example, users and schedules
                                                    ' with no zone rows gives
                                                    ' cargar_datos_usuarios_horarios, and all three
                                                    ' empty gives cargar_datos_sin_adicionales. No
                                                    ' message is shown here when clients or partitions
                                                    ' are empty.
                                                    If tbrpt_cliente.Rows.Count > 0 Then

                                                        ' Partitions are tested only inside the client test,
                                                        ' so both tables need rows before any detail count
                                                        ' is read.
                                                        If tbrpt_part.Rows.Count > 0 Then
                                                            ' From here the three detail counts form a tree in
                                                            ' the order users, zones, schedules, and each empty
                                                            ' table drops its part from the chosen loader.
                                                            If tbrpt_usr.Rows.Count > 0 Then
                                                                If tbrpt_zone.Rows.Count > 0 Then
                                                                    If tbrpt_horario.Rows.Count > 0 Then
                                                                        ' Reached only when all five tables have rows, for
                                                                        ' example three users, two zones and one schedule.
                                                                        Frm_reportes.cargar_datos_total(frm)
                                                                    Else
                                                                        ' Users and zones have rows but schedules came back
                                                                        ' empty, so the schedule part is dropped.
                                                                        Frm_reportes.cargar_datos_usuarios_zonas(frm)
                                                                    End If

                                                                Else
                                                                    If tbrpt_horario.Rows.Count > 0 Then
                                                                        Frm_reportes.cargar_datos_usuarios_horarios(frm)
                                                                    Else
                                                                        ' Zones and schedules were requested but both tables
                                                                        ' are empty, so only users remain.
                                                                        Frm_reportes.cargar_datos_usuarios(frm)
                                                                    End If

                                                                End If

                                                            Else
                                                                If tbrpt_zone.Rows.Count > 0 Then
                                                                    If tbrpt_horario.Rows.Count > 0 Then
                                                                        ' Users were requested but none were found; zones
                                                                        ' and schedules both have rows, so
                                                                        ' cargar_datos_zonas_horarios is used.
                                                                        Frm_reportes.cargar_datos_zonas_horarios(frm)
                                                                    Else
                                                                        Frm_reportes.cargar_datos_zonas(frm)
                                                                    End If
                                                                Else

                                                                    If tbrpt_horario.Rows.Count > 0 Then
                                                                        Frm_reportes.cargar_datos_horarios(frm)
                                                                    Else
                                                                        ' All three requested details came back empty, so
                                                                        ' cargar_datos_sin_adicionales is the fallback, as
                                                                        ' it is in every phone branch where no requested
                                                                        ' detail table has rows.
                                                                        Frm_reportes.cargar_datos_sin_adicionales(frm)
                                                                    End If

                                                                End If
                                                            End If

                                                        End If
                                                    End If

                                                ' Schedules were not requested, so only the user and
                                                ' zone counts decide.
                                                Case False
                                                    ' Same client-then-partition gate as the branch
                                                    ' above; without both, no loader runs.
                                                    If tbrpt_cliente.Rows.Count > 0 Then

                                                        If tbrpt_part.Rows.Count > 0 Then

                                                            If tbrpt_usr.Rows.Count > 0 Then

                                                                If tbrpt_zone.Rows.Count > 0 Then
                                                                    ' For example, two user rows and one zone row give
                                                                    ' cargar_datos_usuarios_zonas.
                                                                    Frm_reportes.cargar_datos_usuarios_zonas(frm)
                                                                Else
                                                                    ' Zones were checked but no zone rows exist, so
                                                                    ' users alone are shown.
                                                                    Frm_reportes.cargar_datos_usuarios(frm)
                                                                End If

                                                            Else

                                                                If tbrpt_zone.Rows.Count > 0 Then
                                                                    Frm_reportes.cargar_datos_zonas(frm)
                                                                Else
                                                                    ' Both users and zones were requested and both
                                                                    ' tables are empty.
                                                                    Frm_reportes.cargar_datos_sin_adicionales(frm)
                                                                End If
                                                            End If
                                                        End If
                                                    End If

                                            End Select

                                        ' Users checked, zones not: CheckBox4 alone decides
                                        ' whether schedules join the layout.
                                        Case False
                                            Select Case CheckBox4.Checked

                                                Case True
                                                    If tbrpt_cliente.Rows.Count > 0 Then

                                                        If tbrpt_part.Rows.Count > 0 Then

                                                            If tbrpt_usr.Rows.Count > 0 Then

                                                                If tbrpt_horario.Rows.Count > 0 Then
                                                                    ' Users and schedules both have rows: the same
                                                                    ' loader the all-three branch picks when zones are
                                                                    ' empty.
                                                                    Frm_reportes.cargar_datos_usuarios_horarios(frm)
                                                                Else
                                                                    Frm_reportes.cargar_datos_usuarios(frm)
                                                                End If

                                                            Else

                                                                ' With no user rows, schedule rows alone pick
                                                                ' cargar_datos_horarios; when those are empty too,
                                                                ' the fallback is used.
                                                                If tbrpt_horario.Rows.Count > 0 Then
                                                                    Frm_reportes.cargar_datos_horarios(frm)
                                                                Else
                                                                    Frm_reportes.cargar_datos_sin_adicionales(frm)
                                                                End If
                                                            End If
                                                        End If
                                                    End If

                                                ' Only users were requested, so the user count alone
                                                ' chooses between the user layout and the fallback.
                                                Case False
                                                    If tbrpt_cliente.Rows.Count > 0 Then

                                                        If tbrpt_part.Rows.Count > 0 Then

                                                            If tbrpt_usr.Rows.Count > 0 Then
                                                                Frm_reportes.cargar_datos_usuarios(frm)
                                                            Else
                                                                Frm_reportes.cargar_datos_sin_adicionales(frm)
                                                            End If
                                                        End If
                                                    End If
                                            End Select
                                    End Select

                                ' Reached only with CheckBox2 clear.
                                Case CheckBox3.Checked
                                    ' Zones are checked here and users are not; CheckBox4 still
                                    ' splits the choice.
                                    Select Case CheckBox4.Checked

                                        Case True
                                            ' Zone and schedule counts are tested in that order,
                                            ' following the users branch without the user test.
                                            If tbrpt_cliente.Rows.Count > 0 Then
                                                If tbrpt_part.Rows.Count > 0 Then
                                                    If tbrpt_zone.Rows.Count > 0 Then
                                                        If tbrpt_horario.Rows.Count > 0 Then
                                                            Frm_reportes.cargar_datos_zonas_horarios(frm)
                                                        Else
                                                            Frm_reportes.cargar_datos_zonas(frm)
                                                        End If

                                                    Else
                                                        ' No zone rows: schedules alone, or the fallback
                                                        ' when they are empty too.
                                                        If tbrpt_horario.Rows.Count > 0 Then
                                                            Frm_reportes.cargar_datos_horarios(frm)
                                                        Else
                                                            Frm_reportes.cargar_datos_sin_adicionales(frm)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        ' Zones without schedules: the zone count alone decides.
                                        Case False

                                            If tbrpt_cliente.Rows.Count > 0 Then
                                                If tbrpt_part.Rows.Count > 0 Then

                                                    If tbrpt_zone.Rows.Count > 0 Then

                                                        Frm_reportes.cargar_datos_zonas(frm)

                                                    Else

                                                        Frm_reportes.cargar_datos_sin_adicionales(frm)
                                                    End If
                                                End If
                                            End If

                                    End Select

                                ' Reached only with CheckBox2 and CheckBox3 clear.
                                Case CheckBox4.Checked
                                    ' Only schedules were requested; an empty schedule table still
                                    ' loads the fallback layout rather than showing a message.
                                    If tbrpt_cliente.Rows.Count > 0 Then
                                        If tbrpt_part.Rows.Count > 0 Then
                                            If tbrpt_horario.Rows.Count > 0 Then
                                                Frm_reportes.cargar_datos_horarios(frm)
                                            Else
                                                Frm_reportes.cargar_datos_sin_adicionales(frm)
                                            End If
                                        End If
                                    End If

                                ' Reached only when none of CheckBox2, CheckBox3 or CheckBox4 is
                                ' checked. This is the one phone branch that tells the user there
                                ' is no data.
                                Case Not CheckBox2.Checked And Not CheckBox3.Checked And Not CheckBox4.Checked
                                    ' Because every earlier Case catches a checked box, this
                                    ' expression is True whenever it is evaluated, so this Case
                                    ' works as a Case Else.
                                    If tbrpt_cliente.Rows.Count > 0 Then
                                        If tbrpt_part.Rows.Count > 0 Then

                                            ' Phones were copied but no detail was requested, so
                                            ' clients and partitions decide alone.
                                            Frm_reportes.cargar_datos_sin_adicionales(frm)
                                        Else
                                            ' Messages follow idioma; any value other than
                                            ' "English" gives the Spanish text.
                                            If idioma = "English" Then
                                                MsgBox("No Data to Display", MsgBoxStyle.OkOnly)
                                            Else
                                                MsgBox("No Existen Datos a Mostrar", MsgBoxStyle.OkOnly)
                                            End If

                                        End If
                                    Else
                                        ' Reached when no client rows were built, for example when
                                        ' rst_clientes holds no records.
                                        If idioma = "English" Then
                                            MsgBox("No Data to Display", MsgBoxStyle.OkOnly)
                                        Else
                                            MsgBox("No Existen Datos a Mostrar", MsgBoxStyle.OkOnly)
                                        End If
                                    End If

                            End Select

                        ' Without phones, the client and partition counts are not checked. An
                        ' empty detail selection gives the no-data message instead.
                        Case False
                            ' Without phones the choice rests on the detail tables' counts only;
                            ' CheckBox2, CheckBox3 and CheckBox4 each set one branch level, in
                            ' that order.
                            Select Case CheckBox2.Checked

                                Case True

                                    Select Case CheckBox3.Checked
                                        Case True
                                            Select Case CheckBox4.Checked

                                                Case True
                                                    ' Same fall-back rule as with phones, using the
                                                    ' cargar_* layouts. For example, users and zones
                                                    ' checked with only zone rows gives cargar_zonas.
                                                    If tbrpt_usr.Rows.Count > 0 Then

                                                        ' Users are present, so the zone and schedule counts
                                                        ' choose among four user layouts.
                                                        If tbrpt_zone.Rows.Count > 0 Then
                                                            If tbrpt_horario.Rows.Count > 0 Then
                                                                ' All three details were found, for example four
                                                                ' users, three zones and two schedules.
                                                                Frm_reportes.cargar_usuarios_zonas_horarios(frm)
                                                            Else
                                                                Frm_reportes.cargar_usuario_zonas(frm)
                                                            End If

                                                        Else
                                                            If tbrpt_horario.Rows.Count > 0 Then
                                                                ' Users and schedules have rows but zones do not.
                                                                Frm_reportes.cargar_usuario_horario(frm)
                                                            Else
                                                                Frm_reportes.cargar_usuarios(frm)
                                                            End If

                                                        End If
                                                    Else
                                                        ' No user rows: the same choice repeats over zones
                                                        ' and schedules.
                                                        If tbrpt_zone.Rows.Count > 0 Then
                                                            If tbrpt_horario.Rows.Count > 0 Then

                                                                Frm_reportes.cargar_zonas_horario(frm)

                                                            Else
                                                                Frm_reportes.cargar_zonas(frm)
                                                            End If
                                                        Else

                                                            If tbrpt_horario.Rows.Count > 0 Then
                                                                ' Schedules are the only detail with rows.
                                                                Frm_reportes.cargar_horario(frm)
                                                            Else
                                                                ' All three requested tables are empty, so the user
                                                                ' is told there is no data and no layout is loaded.
                                                                If idioma = "English" Then
                                                                    MsgBox("No Data to Display", MsgBoxStyle.OkOnly)
                                                                Else
                                                                    MsgBox("No Existen Datos a Mostrar", MsgBoxStyle.OkOnly)
                                                                End If
                                                            End If

                                                        End If

                                                    End If

                                                ' Users and zones checked, schedules not.
                                                Case False
                                                    If tbrpt_usr.Rows.Count > 0 Then

                                                        If tbrpt_zone.Rows.Count > 0 Then

                                                            Frm_reportes.cargar_usuario_zonas(frm)
                                                        Else

                                                            Frm_reportes.cargar_usuarios(frm)

                                                        End If

                                                    Else
                                                        ' No users; zone rows alone give cargar_zonas.
                                                        If tbrpt_zone.Rows.Count > 0 Then

                                                            Frm_reportes.cargar_zonas(frm)
                                                        Else
                                                            ' Neither users nor zones were found.
                                                            If idioma = "English" Then
                                                                MsgBox("No Data to Display", MsgBoxStyle.OkOnly)
                                                            Else
                                                                MsgBox("No Existen Datos a Mostrar", MsgBoxStyle.OkOnly)
                                                            End If

                                                        End If

                                                    End If

                                            End Select

                                        Case False
                                            ' Users checked, zones not; CheckBox4 decides on
                                            ' schedules.
                                            Select Case CheckBox4.Checked

                                                Case True
                                                    If tbrpt_usr.Rows.Count > 0 Then

                                                        If tbrpt_horario.Rows.Count > 0 Then
                                                            ' Both the user and schedule counts are positive.
                                                            Frm_reportes.cargar_usuario_horario(frm)
                                                        Else
                                                            Frm_reportes.cargar_usuarios(frm)
                                                        End If

                                                    Else

                                                        If tbrpt_horario.Rows.Count > 0 Then
                                                            Frm_reportes.cargar_horario(frm)
                                                        Else
                                                            If idioma = "English" Then
                                                                MsgBox("No Data to Display", MsgBoxStyle.OkOnly)
                                                            Else
                                                                MsgBox("No Existen Datos a Mostrar", MsgBoxStyle.OkOnly)
                                                            End If

                                                        End If

                                                    End If

                                                ' Only users were requested, so an empty user table
                                                ' means no data.
                                                Case False
                                                    If tbrpt_usr.Rows.Count > 0 Then

                                                        Frm_reportes.cargar_usuarios(frm)
                                                    Else
                                                        If idioma = "English" Then
                                                            MsgBox("No Data to Display", MsgBoxStyle.OkOnly)
                                                        Else
                                                            MsgBox("No Existen Datos a Mostrar", MsgBoxStyle.OkOnly)
                                                        End If

                                                    End If
                                            End Select
                                    End Select

                                Case False
                                    ' Users were not requested, so only zones and schedules remain
                                    ' to decide.
                                    Select Case CheckBox3.Checked
                                        Case True
                                            Select Case CheckBox4.Checked

                                                Case True

                                                    If tbrpt_zone.Rows.Count > 0 Then
                                                        If tbrpt_horario.Rows.Count > 0 Then
                                                            Frm_reportes.cargar_zonas_horario(frm)
                                                        Else
                                                            Frm_reportes.cargar_zonas(frm)
                                                        End If
                                                    Else
                                                        ' For example, no zone rows and five schedule rows
                                                        ' lead here and load cargar_horario.
                                                        If tbrpt_horario.Rows.Count > 0 Then
                                                            Frm_reportes.cargar_horario(frm)
                                                        Else
                                                            If idioma = "English" Then
                                                                MsgBox("No Data to Display", MsgBoxStyle.OkOnly)
                                                            Else
                                                                MsgBox("No Existen Datos a Mostrar", MsgBoxStyle.OkOnly)
                                                            End If

                                                        End If

                                                    End If

                                                Case False
                                                    ' Only zones were requested; an empty zone table
                                                    ' gives the no-data message.
                                                    If tbrpt_zone.Rows.Count > 0 Then

                                                        Frm_reportes.cargar_zonas(frm)
                                                    Else
                                                        If idioma = "English" Then
                                                            MsgBox("No Data to Display", MsgBoxStyle.OkOnly)
                                                        Else
                                                            MsgBox("No Existen Datos a Mostrar", MsgBoxStyle.OkOnly)
                                                        End If

                                                    End If

                                            End Select

                                        ' With CheckBox1 to CheckBox4 all clear, no Case matches
                                        ' and no layout is loaded.
                                        Case False
                                            ' Only schedules can be requested here; with CheckBox4
                                            ' checked, the schedule count alone chooses between
                                            ' cargar_horario and the message.
                                            Select Case CheckBox4.Checked

                                                Case True
                                                    If tbrpt_horario.Rows.Count > 0 Then
                                                        Frm_reportes.cargar_horario(frm)
                                                    Else
                                                        If idioma = "English" Then
                                                            MsgBox("No Data to Display", MsgBoxStyle.OkOnly)
                                                        Else
                                                            MsgBox("No Existen Datos a Mostrar", MsgBoxStyle.OkOnly)
                                                        End If

                                                    End If

                                            End Select
                                    End Select

                            End Select

                    End Select
                End If

                ' ReportSource was cleared before the layout choice, so a value here can only have
                ' been set by a loader on this run, not left from an earlier one.
                If Frm_reportes.CrystalReportViewer1.ReportSource IsNot Nothing Then
                    ' ShowDialog throws for a form that is not top-level, so TopLevel is set first.
                    Frm_reportes.TopLevel = True

                    ' Modal: this call returns only when the report window closes. Frm_reportes opens
                    ' only when a layout was loaded above.
                    Frm_reportes.ShowDialog()
                End If


            Else
                ' Always true when reached, since this Else runs only with CheckBox5 checked.
                If CheckBox5.Checked = True Then
                    ' Four in-memory recordsets, one per kind of data, all handed to
                    ' reporte_excel_dat.
                    Dim rst_cliente_p_xls As New Recordset
                    ' The user, schedule and zone recordsets are passed to agrega_usuario_xls,
                    ' agrega_horario_xls and agrega_zone_rep_xls; the client recordset is filled
                    ' in the loop below.
                    Dim rst_usr_p_xls As New Recordset
                    Dim rst_horario_p_xls As New Recordset
                    Dim rst_zone_p_xls As New Recordset

                    ' Fields must be appended before Open, because an open recordset takes no new
                    ' fields. Sizes are character limits; for example, num_id holds up to 13
                    ' characters and nota up to 1000. Every field is nullable, so unset columns
                    ' stay null.
                    With rst_cliente_p_xls
                        ' The client recordset also carries partition and phone columns because
                        ' partition rows are added to it next to the client rows.
                        .Fields.Append("cuenta_mst", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("nom_cuenta", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("direccion", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("ciudad", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("nota", DataTypeEnum.adVarWChar, 1000, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("ini_monitoreo", DataTypeEnum.adVarWChar, 100, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("num_id", DataTypeEnum.adVarWChar, 13, FieldAttributeEnum.adFldIsNullable)
                        ' num_part, particion and the three phones stay null in plain client rows
                        ' and are set only in the rows a partition adds.
                        .Fields.Append("num_part", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("particion", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("telefono1", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("telefono2", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("telefono3", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                        ' Here centro_costos takes the client's cent_cost; each detail recordset
                        ' carries a column of the same name.
                        .Fields.Append("centro_costos", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    End With

                    With rst_usr_p_xls
                        ' Each detail recordset repeats cuenta_mst, nom_cuenta, num_part and
                        ' particion, so each row can be read without the client recordset.
                        .Fields.Append("cuenta_mst", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("nom_cuenta", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)

                        .Fields.Append("num_part", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("particion", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)

                        ' The user fields follow the four shared columns, and every one is text,
                        ' whatever type the source holds.
                        .Fields.Append("usr", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("nom_usr", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("direccion_usr", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)

                        .Fields.Append("telefono1_usr", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("titulo1_usr", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("telefono2_usr", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("titulo2_usr", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("cargo", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("centro_costos", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    End With

                    With rst_horario_p_xls

                        .Fields.Append("cuenta_mst", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("nom_cuenta", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)

                        .Fields.Append("num_part", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("particion", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)

                        ' lunes allows 255 characters; the other days allow 25.
                        .Fields.Append("lunes", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("martes", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("miercoles", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("jueves", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("viernes", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("sabado", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("domingo", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("activo", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("centro_costos", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    End With

                    With rst_zone_p_xls
                        .Fields.Append("cuenta_mst", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("nom_cuenta", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)

                        .Fields.Append("num_part", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("particion", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)

                        .Fields.Append("zona", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("descripcion_zn", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("activa", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                        .Fields.Append("centro_costos", DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    End With


                    ' Opened with no connection, so the rows live only in memory.
                    rst_cliente_p_xls.Open()
                    ' Each recordset must be open before AddNew, since a closed recordset takes no
                    ' new rows from the loop or the helpers.
                    rst_usr_p_xls.Open()
                    rst_horario_p_xls.Open()

                    rst_zone_p_xls.Open()

                    ' Same full pass over the clients as the viewer path.
                    rst_clientes.Requery()
                    ' As in the viewer path, every path through this body ends with MoveNext, so
                    ' each client is processed once.
                    While Not rst_clientes.EOF

                        ' One row per client, holding client data and centro_costos but no
                        ' partition columns.
                        With rst_cliente_p_xls
                            ' AddNew starts the client row; the assignments below fill it, and the
                            ' next AddNew on this recordset stores it before starting another.
                            .AddNew()

                            ' The account is written without a null test, so a null account would
                            ' become an empty string.
                            .Fields("cuenta_mst").Value = rst_clientes.Fields("cuenta").Value.ToString

                            If IsDBNull(rst_clientes.Fields("nombre").Value) Then
                            Else
                                ' The same null test and valida_text_rep step as in the viewer
                                ' path keep the client text alike in both outputs.
                                .Fields("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                            End If

                            If IsDBNull(rst_clientes.Fields("Ciudad").Value) Then
                            Else
                                .Fields("ciudad").Value = rst_clientes.Fields("Ciudad").Value.ToString
                            End If

                            If IsDBNull(rst_clientes.Fields("direccion").Value) Then
                            Else
                                .Fields("direccion").Value = valida_text_rep(rst_clientes.Fields("direccion").Value.ToString)
                            End If

                            If IsDBNull(rst_clientes.Fields("nota").Value) Then

                            Else
                                .Fields("nota").Value = valida_text_rep(rst_clientes.Fields("nota").Value.ToString)
                            End If

                            If IsDBNull(rst_clientes.Fields("ini_monitoreo").Value) Then

                            Else
                                .Fields("ini_monitoreo").Value = rst_clientes.Fields("ini_monitoreo").Value.ToString
                            End If

                            If IsDBNull(rst_clientes.Fields("num_id").Value) Then

                            Else
                                .Fields("num_id").Value = rst_clientes.Fields("num_id").Value.ToString
                            End If

                            ' cent_cost is read only for the Excel output; the viewer path does
                            ' not copy it.
                            If IsDBNull(rst_clientes.Fields("cent_cost").Value) Then

                            Else
                                .Fields("centro_costos").Value = rst_clientes.Fields("cent_cost").Value.ToString
                            End If

                        End With

                        ' Requery comes before each Filter, as in the viewer path, so each
                        ' client's pass starts from freshly read partition data.
                        rst_particiones.Requery()
                        ' Same per-account filter as the viewer path.
                        rst_particiones.Filter = "cuenta_mst = '" & rst_clientes.Fields("cuenta").Value.ToString & "'"
                        ' Each partition is visited once; MoveNext sits after all branches.
                        While Not rst_particiones.EOF

                            ' Unlike the viewer path, a partition adds a row only when
                            ' RadioButton1 and CheckBox1 are checked. That row repeats account and
                            ' name and carries the partition and phones, but not address, city,
                            ' note or centro_costos. Without phones, no partition appears in the
                            ' client recordset.
                            If RadioButton1.Checked = True And CheckBox1.Checked = True Then
                                ' A second AddNew on the same recordset stores the client row and
                                ' starts a partition row. For example, an account with two
                                ' partitions and phones on yields three rows: the client row, then
                                ' one per partition.
                                With rst_cliente_p_xls
                                    .AddNew()
                                    .Fields("cuenta_mst").Value = rst_clientes.Fields("cuenta").Value.ToString
                                    If IsDBNull(rst_clientes.Fields("nombre").Value) Then
                                    Else
                                        ' The name here passes through valida_text_rep, as in the
                                        ' client row.
                                        .Fields("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                                    End If

                                    ' num_part and particion are written without a null test, so a
                                    ' null reads as an empty string.
                                    .Fields("num_part").Value = rst_particiones.Fields("num_part").Value.ToString
                                    .Fields("particion").Value = rst_particiones.Fields("particion").Value.ToString

                                    If IsDBNull(rst_particiones.Fields("telefono1").Value) Then
                                    Else
                                        .Fields("telefono1").Value = rst_particiones.Fields("telefono1").Value.ToString
                                    End If

                                    If IsDBNull(rst_particiones.Fields("telefono2").Value) Then
                                    Else
                                        .Fields("telefono2").Value = rst_particiones.Fields("telefono2").Value.ToString
                                    End If

                                    If IsDBNull(rst_particiones.Fields("telefono3").Value) Then
                                    Else
                                        .Fields("telefono3").Value = rst_particiones.Fields("telefono3").Value.ToString
                                    End If
                                End With
                                ' RadioButton1 is already checked here, so CheckBox2 alone
                                ' decides. Each Excel helper also receives the client and
                                ' partition names, beyond the account and partition number.
                                If RadioButton1.Checked = True And CheckBox2.Checked = True Then
                                    ' The client name is passed raw. A null name becomes an empty
                                    ' string through ToString, and valida_text_rep is not applied.
                                    agrega_usuario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rst_usr_p_xls, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                End If
                                ' Zones follow users for the same partition.
                                If RadioButton1.Checked = True And CheckBox3.Checked = True Then
                                    agrega_zone_rep_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rst_zone_p_xls, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                End If
                                ' Schedules come last, after users and zones.
                                If RadioButton1.Checked = True And CheckBox4.Checked = True Then

                                    agrega_horario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rst_horario_p_xls, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                End If

                            Else
                                ' Same net rule as the viewer path: with RadioButton1 checked,
                                ' each of CheckBox2, CheckBox3 and CheckBox4 adds its detail once
                                ' per partition.
                                If RadioButton1.Checked = True And CheckBox2.Checked = True And CheckBox1.Checked = False Then
                                    ' Reached with phones off and CheckBox2 checked; as in the
                                    ' viewer path, zones and schedules for this case are added
                                    ' inside this branch.
                                    agrega_usuario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rst_usr_p_xls, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                    If RadioButton1.Checked = True And CheckBox3.Checked = True Then
                                        agrega_zone_rep_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rst_zone_p_xls, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                    End If
                                    If RadioButton1.Checked = True And CheckBox4.Checked = True Then
                                        agrega_horario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rst_horario_p_xls, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                    End If
                                Else
                                    ' With RadioButton1 checked, CheckBox1 and CheckBox2 are
                                    ' already known to be clear here.
                                    If RadioButton1.Checked = True And CheckBox3.Checked = True And CheckBox1.Checked = False And CheckBox2.Checked = False Then
                                        agrega_zone_rep_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rst_zone_p_xls, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                        If RadioButton1.Checked = True And CheckBox4.Checked = True Then
                                            agrega_horario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rst_horario_p_xls, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                        End If
                                    Else
                                        ' Schedules alone; with RadioButton1 clear none of these
                                        ' tests pass and the partition adds nothing.
                                        If RadioButton1.Checked = True And CheckBox4.Checked = True And CheckBox1.Checked = False And CheckBox2.Checked = False And CheckBox3.Checked = False Then
                                            agrega_horario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rst_horario_p_xls, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                        End If
                                    End If

                                End If
                            End If

                            ' The partition cursor moves on after any rows are added, whichever
                            ' branch ran.
                            rst_particiones.MoveNext()
                        End While

                        rst_particiones.Filter = ""

                        rst_clientes.MoveNext()
                    End While
                    ' The save dialog is set up only after all four recordsets are filled, so even
                    ' a cancelled save costs a full pass over the data.
                    rst_clientes.Filter = ""
                    ' Only the filter text and the title change with idioma.
                    If idioma = "English" Then
                        ' The text before the bar is what the dialog shows, and the pattern after
                        ' it limits the listed files to .xls.
                        SaveFileDialog1.Filter = "Exel File xls|*.xls"
                        SaveFileDialog1.Title = "Save as"
                    Else
                        SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                        SaveFileDialog1.Title = "Guardar Como"
                    End If
                    ' A cancelled dialog clears FileName; an empty FileName is taken to mean no
                    ' file was chosen.
                    If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""
                    ' FileName keeps its last value between uses of the dialog, which is why a
                    ' cancel must clear it before this test.
                    If SaveFileDialog1.FileName <> "" Then

                        ' All four recordsets are passed, even ones that are empty or were not
                        ' requested.
                        reporte_excel_dat(rst_cliente_p_xls, rst_usr_p_xls, rst_horario_p_xls, rst_zone_p_xls, SaveFileDialog1.FileName)

                    Else
                        If idioma = "English" Then
                            ' Reached after the dialog was cancelled; the filled recordsets are
                            ' still closed below.
                            MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                        Else
                            MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                        End If
                    End If

                    ' Closed after either a save or a cancel; the recordsets live only for this
                    ' run.
                    rst_cliente_p_xls.Close()
                    rst_usr_p_xls.Close()
                    rst_horario_p_xls.Close()
                    rst_zone_p_xls.Close()
                End If
            End If
        Catch ex As Exception
            ' The shared recordsets are left unfiltered when an error cuts a pass short.
            rst_clientes.Filter = ""
            rst_particiones.Filter = ""
            ' Any failure in either path lands here. Rows already built are discarded, and in the
            ' viewer path Frm_reportes is not shown.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            ' Err.Clear resets the VB Err object, which a caught exception also fills, so later
            ' code reading Err does not see this failure.
            Err.Clear()
        End Try
    End Sub
End Class

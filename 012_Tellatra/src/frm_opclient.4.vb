' Builds a client report for one account or for several checked accounts, either shown on screen
' or exported to a file chosen by the user. datos_cliente reads the shared rst_clientes and
' rst_particiones recordsets through Requery and string Filters, and copies client and partition
' fields into DataTables held by a reportviewer object or into four in-memory ADODB recordsets.
' Per partition it calls helper routines to add users, zones and schedules to their own tables. In
' display mode it then picks one Frm_reportes loader from which tables ended up with rows, and
' shows the report form only if a loader set a source. In export mode it asks for a .xls path and
' hands the four recordsets to reporte_excel_dat, and both shared recordsets have their filters
' cleared after each pass.
Imports ADODB

Partial Public Class frm_opclient
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Takes no arguments and returns nothing; every input comes from the form. RadioButton11 or
    ''' RadioButton10 picks where accounts come from, CheckBox5 picks export over display, and
    ''' RadioButton1 enables the extras. CheckBox1 to CheckBox4 then select phones, users, zones and
    ''' schedules, in that order.
    ''' </summary>
    Private Sub datos_cliente()
        ' Single-account mode takes its partitions from the ListView2 selection, so an empty
        ' selection stops here with a warning. This check runs before the Try, when nothing has
        ' been filtered yet, so there is nothing to reset. ComboBox1 is cleared in this mode
        ' whether or not the check passes.
        If RadioButton11.Checked = True Then
            ComboBox1.Text = ""
            If ListView2.SelectedItems.Count <= 0 Then
                MsgBox("Elija una o Varias Particiones", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
        End If

        ' Everything below is inside one Try, so a failure from a recordset, a helper or a report
        ' loader ends in the Catch. The Catch shows the error text instead of letting it reach the
        ' caller.
        Try


            ' With CheckBox5 unchecked the data goes into the report's DataTables for on-screen
            ' display. With it checked the same selection logic fills in-memory recordsets for
            ' export instead.
            If CheckBox5.Checked = False Then
                ' informe_crystal is created on every call. It is the object passed to carga_logo
                ' and, later, to whichever Frm_reportes loader the option checks pick.
                Dim informe_crystal As New reportviewer
                Dim rpt_cliente As DataTable
                Dim rpt_part As DataTable
                Dim rpt_usr As DataTable
                Dim rpt_zone As DataTable
                Dim rpt_horario As DataTable
                Dim drfila As DataRow

                ' carga_logo receives the report object before any of its tables is read or
                ' filled.
                carga_logo(informe_crystal)

                ' The five tables are fetched by name from the report object's Tables collection,
                ' so each of these names must exist there. The rows added below go into these same
                ' table objects, which is how a loader receiving informe_crystal sees them.
                rpt_cliente = informe_crystal.Tables.Item("rpt_cliente")
                rpt_part = informe_crystal.Tables.Item("rpt_part")
                rpt_usr = informe_crystal.Tables.Item("rpt_usr")
                rpt_zone = informe_crystal.Tables.Item("rpt_zone")
                rpt_horario = informe_crystal.Tables.Item("rpt_horario")


                ' Single-account mode uses the last four characters of ComboBox2.Text as the
                ' account code. For example, a text of "Norte 0457" gives Right(..., 4) = "0457"
                ' and the filter cuenta = '0457'. A text shorter than four characters is used
                ' whole.
                If RadioButton11.Checked = True Then
                    ' Requery reloads rst_clientes before the filter is applied, so the pass reads
                    ' current rows and starts from the first record.
                    rst_clientes.Requery()
                    rst_clientes.Filter = "cuenta = '" & Microsoft.VisualBasic.Right(ComboBox2.Text, 4) & "'"
                    ' EOF right after filtering means no account matched. rpt_cliente and rpt_part
                    ' then stay untouched by this branch, and the selection further down finds no
                    ' client rows.
                    If Not rst_clientes.EOF Then
                        While Not (rst_clientes.EOF)
                            ' Each matching client record becomes one rpt_cliente row. Nullable
                            ' source columns are copied only when they are not DBNull; otherwise
                            ' the DataRow column is left unset. Name, address and note pass
                            ' through valida_text_rep, while city, monitoring start and id are
                            ' copied as plain strings.
                            drfila = rpt_cliente.NewRow
                            'agregar datos cliente en tabla del reporte
                            drfila.Item("cuenta_mst") = rst_clientes.Fields("cuenta").Value.ToString

                            If Not IsDBNull(rst_clientes.Fields("nombre").Value) Then
                                drfila.Item("nom_cuenta") = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                            End If
                            If Not IsDBNull(rst_clientes.Fields("Ciudad").Value) Then
                                drfila.Item("ciudad") = rst_clientes.Fields("Ciudad").Value.ToString
                            End If
                            If Not IsDBNull(rst_clientes.Fields("direccion").Value) Then
                                drfila.Item("direccion") = valida_text_rep(rst_clientes.Fields("direccion").Value.ToString)
                            End If
                            If Not IsDBNull(rst_clientes.Fields("nota").Value) Then
                                drfila.Item("nota") = valida_text_rep(rst_clientes.Fields("nota").Value.ToString)
                            End If
                            If Not IsDBNull(rst_clientes.Fields("ini_monitoreo").Value) Then
                                drfila.Item("ini_monitoreo") = rst_clientes.Fields("ini_monitoreo").Value.ToString
                            End If
                            If Not IsDBNull(rst_clientes.Fields("num_id").Value) Then
                                drfila.Item("num_id") = rst_clientes.Fields("num_id").Value.ToString
                            End If
                            ' The row is added before the partition loop. Both rpt_cliente and
                            ' rpt_part rows carry cuenta_mst, and that shared value is what pairs
                            ' a client with its partitions in the report data.
                            rpt_cliente.Rows.Add(drfila)
                            '================================================================ particiones
                            Dim cont As Integer = 0
                            ' Each partition selected in ListView2 gets its own filtered pass on
                            ' account plus partition number. For example, account 0457 with
                            ' partitions 1 and 3 selected runs cuenta_mst = '0457' and num_part =
                            ' '1', then the same with '3'. A selected number with no matching
                            ' partition row adds nothing.
                            For cont = 0 To ListView2.SelectedItems.Count - 1
                                ' Requeried once per selected partition, so every pass reads fresh
                                ' rows and begins at the first record before the new filter
                                ' narrows them.
                                rst_particiones.Requery()
                                rst_particiones.Filter = "cuenta_mst = '" & rst_clientes.Fields("cuenta").Value.ToString & "' and num_part = '" & ListView2.SelectedItems(cont).Text & "'"
                                While Not (rst_particiones.EOF)
                                    ' Every matching partition record yields one rpt_part row. The
                                    ' account comes from the current client record, and the number
                                    ' and name come from the partition record.
                                    drfila = rpt_part.NewRow
                                    drfila.Item("cuenta_mst") = rst_clientes.Fields("cuenta").Value.ToString
                                    drfila.Item("num_part") = rst_particiones.Fields("num_part").Value.ToString
                                    drfila.Item("particion") = rst_particiones.Fields("particion").Value.ToString
                                    'TELEFONOS
                                    If RadioButton1.Checked = True And CheckBox1.Checked = True Then
                                        ' Phone columns are filled only when RadioButton1 and
                                        ' CheckBox1 are both checked, and each of the three is
                                        ' skipped when DBNull.
                                        If Not IsDBNull(rst_particiones.Fields("telefono1").Value) Then
                                            drfila.Item("telefono1") = rst_particiones.Fields("telefono1").Value.ToString
                                        End If
                                        If Not IsDBNull(rst_particiones.Fields("telefono2").Value) Then
                                            drfila.Item("telefono2") = rst_particiones.Fields("telefono2").Value.ToString
                                        End If
                                        If Not IsDBNull(rst_particiones.Fields("telefono3").Value) Then
                                            drfila.Item("telefono3") = rst_particiones.Fields("telefono3").Value.ToString
                                        End If

                                        ' Taken as a whole, the If/ElseIf chain adds each extra
                                        ' exactly when RadioButton1 and that extra's own box are
                                        ' checked. Each branch starts at the first checked box and
                                        ' then tests the later ones. For example, with CheckBox1
                                        ' and CheckBox2 off and CheckBox3 and CheckBox4 on,
                                        ' control falls to the zones branch, which adds zones and
                                        ' then schedules. The helpers get the partition's account,
                                        ' its number and the target table.
                                        If RadioButton1.Checked = True And CheckBox2.Checked = True Then
                                            'USUARIOS
                                            agrega_usuario(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rpt_usr)
                                        End If
                                        If RadioButton1.Checked = True And CheckBox3.Checked = True Then
                                            'ZONAS
                                            agrega_zone_rep(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rpt_zone)
                                        End If
                                        'Horario
                                        If RadioButton1.Checked = True And CheckBox4.Checked = True Then
                                            'HORARIOS
                                            agrega_horario(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rpt_horario)
                                        End If

                                    ElseIf RadioButton1.Checked = True And CheckBox2.Checked = True And CheckBox1.Checked = False Then
                                        'USUARIOS
                                        agrega_usuario(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rpt_usr)

                                        ' Reached only with CheckBox1 off and CheckBox2 on. Zones
                                        ' and schedules are still added by their own boxes here,
                                        ' giving the same extras as the phones branch would.
                                        If RadioButton1.Checked = True And CheckBox3.Checked = True Then
                                            'ZONAS
                                            agrega_zone_rep(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rpt_zone)
                                        End If
                                        'Horario
                                        If RadioButton1.Checked = True And CheckBox4.Checked = True Then
                                            'HORARIOS
                                            agrega_horario(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rpt_horario)
                                        End If
                                    ElseIf RadioButton1.Checked = True And CheckBox3.Checked = True And CheckBox1.Checked = False And CheckBox2.Checked = False Then
                                        'ZONAS
                                        agrega_zone_rep(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rpt_zone)

                                        'Horario
                                        If RadioButton1.Checked = True And CheckBox4.Checked = True Then
                                            'HORARIOS
                                            agrega_horario(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rpt_horario)
                                        End If
                                    ElseIf RadioButton1.Checked = True And CheckBox4.Checked = True And CheckBox1.Checked = False And CheckBox2.Checked = False And CheckBox3.Checked = False Then
                                        'Horario
                                        agrega_horario(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rpt_horario)

                                    End If

                                    ' The partition row is added whatever extras are chosen. With
                                    ' RadioButton1 off it holds only account, number and name.
                                    rpt_part.Rows.Add(drfila)
                                    ' MoveNext is what ends the While. Without it the loop would
                                    ' keep rereading the same partition record.
                                    rst_particiones.MoveNext()

                                End While
                                ' The partition filter is cleared after each selected partition.
                                ' This leaves rst_particiones unfiltered for the next Requery and
                                ' for any other code that reads it.
                                rst_particiones.Filter = ""
                            Next
                            ' Advancing rst_clientes ends the outer loop. If the four-character
                            ' code matched several client records, each one gets its own client
                            ' row and repeats every partition pass.
                            rst_clientes.MoveNext()
                        End While
                    End If
                    ' Clearing the client filter restores the full rst_clientes view once
                    ' single-account collection is done.
                    rst_clientes.Filter = ""

                ElseIf RadioButton10.Checked = True And ListView3.Items.Count > 0 Then
                    ' Multi-account mode runs only with RadioButton10 checked and at least one
                    ' ListView3 item. If neither mode applies, the tables stay empty and the
                    ' selection below finds no rows. Unchecked items are skipped. In each checked
                    ' item, Text holds the account and SubItems(2).Text holds the partition
                    ' number.
                    For x As Integer = 0 To ListView3.Items.Count - 1
                        If ListView3.Items(x).Checked = True Then
                            '====================== buscamos clientes seleccionados
                            rst_clientes.Requery()
                            ' The filter matches the item's account text exactly, with no trimming
                            ' to four characters as in single-account mode.
                            rst_clientes.Filter = "cuenta = '" & ListView3.Items(x).Text & "'"
                            If Not rst_clientes.EOF Then
                                While Not (rst_clientes.EOF)
                                    ' Each checked ListView3 item adds its own client row. An
                                    ' account checked on two items, for two partitions, therefore
                                    ' appears twice in rpt_cliente, once beside each partition.
                                    drfila = rpt_cliente.NewRow
                                    'agregar datos cliente en tabla del reporte
                                    drfila.Item("cuenta_mst") = rst_clientes.Fields("cuenta").Value.ToString

                                    If Not IsDBNull(rst_clientes.Fields("nombre").Value) Then
                                        drfila.Item("nom_cuenta") = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                                    End If
                                    If Not IsDBNull(rst_clientes.Fields("Ciudad").Value) Then
                                        drfila.Item("ciudad") = rst_clientes.Fields("Ciudad").Value.ToString
                                    End If
                                    If Not IsDBNull(rst_clientes.Fields("direccion").Value) Then
                                        drfila.Item("direccion") = valida_text_rep(rst_clientes.Fields("direccion").Value.ToString)
                                    End If
                                    If Not IsDBNull(rst_clientes.Fields("nota").Value) Then
                                        drfila.Item("nota") = valida_text_rep(rst_clientes.Fields("nota").Value.ToString)
                                    End If
                                    If Not IsDBNull(rst_clientes.Fields("ini_monitoreo").Value) Then
                                        drfila.Item("ini_monitoreo") = rst_clientes.Fields("ini_monitoreo").Value.ToString
                                    End If
                                    If Not IsDBNull(rst_clientes.Fields("num_id").Value) Then
                                        drfila.Item("num_id") = rst_clientes.Fields("num_id").Value.ToString
                                    End If
                                    rpt_cliente.Rows.Add(drfila)
                                    '=====================  buscamos todas las particiones del cliente
                                    rst_particiones.Requery()
                                    ' Unlike single-account mode, there is one partition pass per
                                    ' checked item, limited to the number in that item's
                                    ' SubItems(2).
                                    rst_particiones.Filter = "cuenta_mst = '" & rst_clientes.Fields("cuenta").Value.ToString & "' and num_part = '" & ListView3.Items(x).SubItems(2).Text & "'"
                                    While Not (rst_particiones.EOF)
                                        drfila = rpt_part.NewRow
                                        drfila.Item("cuenta_mst") = rst_clientes.Fields("cuenta").Value.ToString
                                        drfila.Item("num_part") = rst_particiones.Fields("num_part").Value.ToString
                                        drfila.Item("particion") = rst_particiones.Fields("particion").Value.ToString
                                        'TELEFONOS
                                        If RadioButton1.Checked = True And CheckBox1.Checked = True Then
                                            ' Phone values follow the same RadioButton1 plus
                                            ' CheckBox1 rule and DBNull checks as in
                                            ' single-account mode.
                                            If Not IsDBNull(rst_particiones.Fields("telefono1").Value) Then
                                                drfila.Item("telefono1") = rst_particiones.Fields("telefono1").Value.ToString
                                            End If
                                            If Not IsDBNull(rst_particiones.Fields("telefono2").Value) Then
                                                drfila.Item("telefono2") = rst_particiones.Fields("telefono2").Value.ToString
                                            End If
                                            If Not IsDBNull(rst_particiones.Fields("telefono3").Value) Then
                                                drfila.Item("telefono3") = rst_particiones.Fields("telefono3").Value.ToString
                                            End If

                                            ' This chain works the same way as in single-account
                                            ' mode: users, zones and schedules are each added when
                                            ' RadioButton1 and their own box are checked, and the
                                            ' helpers get the partition's account and number.
                                            If RadioButton1.Checked = True And CheckBox2.Checked = True Then
                                                'USUARIOS
                                                agrega_usuario(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rpt_usr)
                                            End If
                                            If RadioButton1.Checked = True And CheckBox3.Checked = True Then
                                                'ZONAS
                                                agrega_zone_rep(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rpt_zone)
                                            End If
                                            'Horario
                                            If RadioButton1.Checked = True And CheckBox4.Checked = True Then
                                                'HORARIOS
                                                agrega_horario(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rpt_horario)
                                            End If

                                        ElseIf RadioButton1.Checked = True And CheckBox2.Checked = True And CheckBox1.Checked = False Then
                                            'USUARIOS
                                            agrega_usuario(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rpt_usr)

                                            If RadioButton1.Checked = True And CheckBox3.Checked = True Then
                                                'ZONAS
                                                agrega_zone_rep(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rpt_zone)
                                            End If
                                            'Horario
                                            If RadioButton1.Checked = True And CheckBox4.Checked = True Then
                                                'HORARIOS
                                                agrega_horario(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rpt_horario)
                                            End If
                                        ElseIf RadioButton1.Checked = True And CheckBox3.Checked = True And CheckBox1.Checked = False And CheckBox2.Checked = False Then
                                            'ZONAS
                                            agrega_zone_rep(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rpt_zone)

                                            'Horario
                                            If RadioButton1.Checked = True And CheckBox4.Checked = True Then
                                                'HORARIOS
                                                agrega_horario(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rpt_horario)
                                            End If
                                        ElseIf RadioButton1.Checked = True And CheckBox4.Checked = True And CheckBox1.Checked = False And CheckBox2.Checked = False And CheckBox3.Checked = False Then
                                            'Horario
                                            agrega_horario(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, rpt_horario)

                                        End If

                                        ' The partition row is stored regardless of the chosen
                                        ' extras, so rpt_part gets one row per matching partition
                                        ' record.
                                        rpt_part.Rows.Add(drfila)
                                        rst_particiones.MoveNext()

                                    End While

                                    ' Here the partition filter is cleared once per client record,
                                    ' because each checked item has a single partition pass.
                                    rst_particiones.Filter = ""
                                    rst_clientes.MoveNext()
                                End While
                                ' The client filter is cleared for each checked item before the
                                ' next item sets its own account filter.
                                rst_clientes.Filter = ""
                            End If

                        End If
                    Next
                End If

                '=========================== cargamos el informe segun los datos.
                Frm_reportes.CrystalReportViewer1.ReportSource = Nothing
                ' ReportSource was set to Nothing just above, so the test after this block can
                ' tell whether any loader ran. Loaders are chosen only with RadioButton1 checked.
                ' Otherwise no loader is called, the source stays Nothing, and neither the report
                ' form nor a message appears.
                If RadioButton1.Checked = True Then
                    ' With phones selected, each branch first requires rows in both rpt_cliente
                    ' and rpt_part. If either is empty, no loader is called, and only the case
                    ' with every other extra off shows the no-data message. These branches use the
                    ' cargar_datos_* loaders.
                    If CheckBox1.Checked = True Then 'tiene telefono
                        If CheckBox2.Checked = True Then 'tiene usuario
                            ' Within each combination of boxes, the loader depends on which extra
                            ' tables actually received rows, so a checked box whose table stayed
                            ' empty is handled as if unchecked. For example, with CheckBox2 to
                            ' CheckBox4 on, rpt_usr 3 rows, rpt_zone 0 and rpt_horario 2, this
                            ' leads to cargar_datos_usuarios_horarios.
                            If CheckBox3.Checked = True And CheckBox4.Checked = True Then
                                'imprime tabla cliente y part
                                If rpt_cliente.Rows.Count > 0 And rpt_part.Rows.Count > 0 Then
                                    If rpt_usr.Rows.Count > 0 Then 'hay usuario
                                        If rpt_zone.Rows.Count > 0 Then
                                            If rpt_horario.Rows.Count > 0 Then
                                                ' All three extra tables have rows, so the loader
                                                ' covering users, zones and schedules is used.
                                                Frm_reportes.cargar_datos_total(informe_crystal)
                                            Else
                                                Frm_reportes.cargar_datos_usuarios_zonas(informe_crystal)
                                            End If
                                        Else
                                            If rpt_horario.Rows.Count > 0 Then
                                                Frm_reportes.cargar_datos_usuarios_horarios(informe_crystal)
                                            Else
                                                Frm_reportes.cargar_datos_usuarios(informe_crystal)
                                            End If

                                        End If

                                    Else
                                        ' No user rows were found even though CheckBox2 is on, so
                                        ' the choice falls back to zones and schedules only.
                                        If rpt_zone.Rows.Count > 0 Then

                                            If rpt_horario.Rows.Count > 0 Then
                                                Frm_reportes.cargar_datos_zonas_horarios(informe_crystal)
                                            Else
                                                Frm_reportes.cargar_datos_zonas(informe_crystal)
                                            End If

                                        Else
                                            If rpt_horario.Rows.Count > 0 Then
                                                Frm_reportes.cargar_datos_horarios(informe_crystal)
                                            Else
                                                ' All three extras came back empty, so the report
                                                ' shows only client, partition and phone data
                                                ' through the loader without extras.
                                                Frm_reportes.cargar_datos_sin_adicionales(informe_crystal)
                                            End If
                                        End If
                                    End If
                                End If
                            ElseIf CheckBox3.Checked = False And CheckBox4.Checked = True Then
                                ' Users and schedules are selected without zones. rpt_zone is not
                                ' consulted here, even if an earlier call had left rows in it.
                                If rpt_cliente.Rows.Count > 0 And rpt_part.Rows.Count > 0 Then
                                    If rpt_usr.Rows.Count > 0 Then 'hay usuario
                                        If rpt_horario.Rows.Count > 0 Then
                                            Frm_reportes.cargar_datos_usuarios_horarios(informe_crystal)
                                        Else
                                            Frm_reportes.cargar_datos_usuarios(informe_crystal)
                                        End If
                                    Else

                                        If rpt_horario.Rows.Count > 0 Then
                                            Frm_reportes.cargar_datos_horarios(informe_crystal)
                                        Else
                                            Frm_reportes.cargar_datos_sin_adicionales(informe_crystal)
                                        End If
                                    End If
                                End If
                            ElseIf CheckBox3.Checked = False And CheckBox4.Checked = False Then
                                ' Phones and users only. The plain loader is used when no user
                                ' rows were found.
                                If rpt_cliente.Rows.Count > 0 And rpt_part.Rows.Count > 0 Then
                                    If rpt_usr.Rows.Count > 0 Then 'hay usuario

                                        Frm_reportes.cargar_datos_usuarios(informe_crystal)

                                    Else


                                        Frm_reportes.cargar_datos_sin_adicionales(informe_crystal)

                                    End If
                                End If

                            ElseIf CheckBox3.Checked = True And CheckBox4.Checked = False Then
                                ' Users and zones without schedules. Each missing table moves the
                                ' choice one step down, ending at the loader without extras.
                                If rpt_cliente.Rows.Count > 0 And rpt_part.Rows.Count > 0 Then
                                    If rpt_usr.Rows.Count > 0 Then 'hay usuario
                                        If rpt_zone.Rows.Count > 0 Then
                                            Frm_reportes.cargar_datos_usuarios_zonas(informe_crystal)
                                        Else
                                            Frm_reportes.cargar_datos_usuarios(informe_crystal)
                                        End If
                                    Else

                                        If rpt_zone.Rows.Count > 0 Then
                                            Frm_reportes.cargar_datos_zonas(informe_crystal)
                                        Else
                                            Frm_reportes.cargar_datos_sin_adicionales(informe_crystal)
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf CheckBox2.Checked = False Then
                            ' CheckBox2 is off, so rpt_usr is not consulted at all and only zones
                            ' and schedules decide the loader.
                            If CheckBox3.Checked = True And CheckBox4.Checked = True Then
                                'imprime tabla cliente y part
                                If rpt_cliente.Rows.Count > 0 And rpt_part.Rows.Count > 0 Then
                                    If rpt_zone.Rows.Count > 0 Then
                                        If rpt_horario.Rows.Count > 0 Then
                                            Frm_reportes.cargar_datos_zonas_horarios(informe_crystal)
                                        Else
                                            Frm_reportes.cargar_datos_zonas(informe_crystal)
                                        End If
                                    Else
                                        If rpt_horario.Rows.Count > 0 Then
                                            Frm_reportes.cargar_datos_horarios(informe_crystal)
                                        Else
                                            Frm_reportes.cargar_datos_sin_adicionales(informe_crystal)
                                        End If
                                    End If
                                End If
                            ElseIf CheckBox3.Checked = True And CheckBox4.Checked = False Then
                                If rpt_cliente.Rows.Count > 0 And rpt_part.Rows.Count > 0 Then
                                    If rpt_zone.Rows.Count > 0 Then
                                        Frm_reportes.cargar_datos_zonas(informe_crystal)
                                    Else
                                        Frm_reportes.cargar_datos_sin_adicionales(informe_crystal)
                                    End If
                                End If
                            ElseIf CheckBox3.Checked = False And CheckBox4.Checked = True Then
                                If rpt_cliente.Rows.Count > 0 And rpt_part.Rows.Count > 0 Then
                                    If rpt_horario.Rows.Count > 0 Then
                                        Frm_reportes.cargar_datos_horarios(informe_crystal)
                                    Else
                                        Frm_reportes.cargar_datos_sin_adicionales(informe_crystal)
                                    End If
                                End If

                            ElseIf CheckBox3.Checked = False And CheckBox4.Checked = False Then
                                ' Phones with no extras is the one phone branch that reports
                                ' missing data. It checks the client table and then the partition
                                ' table separately, showing the same message for either gap.
                                If rpt_cliente.Rows.Count > 0 Then
                                    If rpt_part.Rows.Count > 0 Then
                                        Frm_reportes.cargar_datos_sin_adicionales(informe_crystal)
                                    Else
                                        ' idioma is compared with the exact text "English"; any
                                        ' other value gives the Spanish wording.
                                        If idioma = "English" Then
                                            MsgBox("No Data to Display")
                                        Else
                                            MsgBox("No Existen Datos a Mostrar")
                                        End If

                                    End If
                                Else
                                    If idioma = "English" Then
                                        MsgBox("No Data to Display")
                                    Else
                                        MsgBox("No Existen Datos a Mostrar")
                                    End If


                                End If
                            End If

                        End If
                    ElseIf CheckBox1.Checked = False Then  'no tiene telefono
                        ' Without phones, the cargar_* loaders without "datos" are used, and
                        ' rpt_cliente and rpt_part are never checked. The choice rests only on the
                        ' selected extra tables, and a message appears when none of them has rows.
                        ' With all four boxes off, nothing is called and nothing is shown.
                        If CheckBox2.Checked = True Then
                            If CheckBox3.Checked = True And CheckBox4.Checked = True Then
                                If rpt_usr.Rows.Count > 0 Then
                                    If rpt_zone.Rows.Count > 0 Then
                                        If rpt_horario.Rows.Count > 0 Then
                                            Frm_reportes.cargar_usuarios_zonas_horarios(informe_crystal)
                                        Else
                                            Frm_reportes.cargar_usuario_zonas(informe_crystal)
                                        End If
                                    Else
                                        If rpt_horario.Rows.Count > 0 Then
                                            Frm_reportes.cargar_usuario_horario(informe_crystal)
                                        Else
                                            Frm_reportes.cargar_usuarios(informe_crystal)
                                        End If
                                    End If
                                Else
                                    If rpt_zone.Rows.Count > 0 Then
                                        If rpt_horario.Rows.Count > 0 Then
                                            Frm_reportes.cargar_zonas_horario(informe_crystal)
                                        Else
                                            Frm_reportes.cargar_zonas(informe_crystal)
                                        End If
                                    Else
                                        If rpt_horario.Rows.Count > 0 Then
                                            Frm_reportes.cargar_horario(informe_crystal)
                                        Else
                                            If idioma = "English" Then
                                                MsgBox("No Data to Display")
                                            Else
                                                MsgBox("No Existen Datos a Mostrar")
                                            End If
                                        End If

                                    End If
                                End If


                            ElseIf CheckBox3.Checked = True And CheckBox4.Checked = False Then
                                ' Users and zones only. When both tables are empty, the no-data
                                ' message appears instead of a loader.
                                If rpt_usr.Rows.Count > 0 Then
                                    If rpt_zone.Rows.Count > 0 Then
                                        Frm_reportes.cargar_usuario_zonas(informe_crystal)
                                    Else
                                        Frm_reportes.cargar_usuarios(informe_crystal)
                                    End If

                                Else
                                    If rpt_zone.Rows.Count > 0 Then
                                        Frm_reportes.cargar_zonas(informe_crystal)
                                    Else
                                        If idioma = "English" Then
                                            MsgBox("No Data to Display")
                                        Else
                                            MsgBox("No Existen Datos a Mostrar")
                                        End If

                                    End If
                                End If
                            ElseIf CheckBox3.Checked = False And CheckBox4.Checked = True Then
                                ' Users and schedules only. rpt_zone is ignored even if it has
                                ' rows.
                                If rpt_usr.Rows.Count > 0 Then
                                    If rpt_horario.Rows.Count > 0 Then
                                        Frm_reportes.cargar_usuario_horario(informe_crystal)
                                    Else
                                        Frm_reportes.cargar_usuarios(informe_crystal)
                                    End If
                                Else
                                    If rpt_horario.Rows.Count > 0 Then
                                        Frm_reportes.cargar_horario(informe_crystal)
                                    Else
                                        If idioma = "English" Then
                                            MsgBox("No Data to Display")
                                        Else
                                            MsgBox("No Existen Datos a Mostrar")
                                        End If

                                    End If

                                End If
                            ElseIf CheckBox3.Checked = False And CheckBox4.Checked = False Then
                                ' Users only. Its single test is whether any user row was added.
                                If rpt_usr.Rows.Count > 0 Then
                                    Frm_reportes.cargar_usuarios(informe_crystal)
                                Else
                                    If idioma = "English" Then
                                        MsgBox("No Data to Display")
                                    Else
                                        MsgBox("No Existen Datos a Mostrar")
                                    End If

                                End If
                            End If
                        ElseIf CheckBox2.Checked = False Then
                            ' Neither phones nor users are selected, so only rpt_zone and
                            ' rpt_horario decide between the zone, schedule and combined loaders.
                            If CheckBox3.Checked = True And CheckBox4.Checked = True Then
                                If rpt_zone.Rows.Count > 0 Then
                                    If rpt_horario.Rows.Count > 0 Then
                                        Frm_reportes.cargar_zonas_horario(informe_crystal)
                                    Else
                                        Frm_reportes.cargar_zonas(informe_crystal)
                                    End If
                                Else
                                    If rpt_horario.Rows.Count > 0 Then
                                        Frm_reportes.cargar_horario(informe_crystal)
                                    Else
                                        If idioma = "English" Then
                                            MsgBox("No Data to Display")
                                        Else
                                            MsgBox("No Existen Datos a Mostrar")
                                        End If

                                    End If
                                End If

                            ElseIf CheckBox3.Checked = True And CheckBox4.Checked = False Then
                                ' Zones only. An empty rpt_zone produces the no-data message.
                                If rpt_zone.Rows.Count > 0 Then
                                    Frm_reportes.cargar_zonas(informe_crystal)
                                Else
                                    If idioma = "English" Then
                                        MsgBox("No Data to Display")
                                    Else
                                        MsgBox("No Existen Datos a Mostrar")
                                    End If

                                End If
                            ElseIf CheckBox3.Checked = False And CheckBox4.Checked = True Then
                                ' Schedules only. An empty rpt_horario produces the no-data
                                ' message.
                                If rpt_horario.Rows.Count > 0 Then
                                    Frm_reportes.cargar_horario(informe_crystal)
                                Else
                                    If idioma = "English" Then
                                        MsgBox("No Data to Display")
                                    Else
                                        MsgBox("No Existen Datos a Mostrar")
                                    End If

                                End If

                            End If


                        End If
                    End If
                End If
                ' The report form is shown only when a loader above set its ReportSource.
                If Frm_reportes.CrystalReportViewer1.ReportSource IsNot Nothing Then
                    ' TopLevel is set before ShowDialog, since WinForms refuses to show a form
                    ' that is not top-level as a modal dialog. ShowDialog blocks, so datos_cliente
                    ' returns only after the report form is closed.
                    Frm_reportes.TopLevel = True
                    Frm_reportes.ShowDialog()
                End If


            ElseIf CheckBox5.Checked = True Then 'exportar a dat
                ' Export mode builds four disconnected ADODB recordsets in memory, one each for
                ' client and partitions, users, schedules and zones. Every column is a nullable
                ' adVarWChar with a fixed maximum length. All four tables start with cuenta_mst
                ' and nom_cuenta and end with centro_costos.
                Dim tabla_cliente_part As New Recordset
                Dim tabla_usuarios As New Recordset
                Dim tabla_horarios As New Recordset
                Dim tabla_zonas_rep As New Recordset

                ' Fields must be appended before Open. After Open with no source, the recordset is
                ' an empty in-memory table that AddNew can fill.
                With tabla_cliente_part.Fields
                    .Append("cuenta_mst", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Append("nom_cuenta", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("direccion", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("ciudad", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("nota", ADODB.DataTypeEnum.adVarWChar, 1000, FieldAttributeEnum.adFldIsNullable)
                    .Append("ini_monitoreo", ADODB.DataTypeEnum.adVarWChar, 100, FieldAttributeEnum.adFldIsNullable)
                    .Append("num_id", ADODB.DataTypeEnum.adVarWChar, 13, FieldAttributeEnum.adFldIsNullable)
                    .Append("num_part", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Append("particion", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("telefono1", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("telefono2", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("telefono3", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("centro_costos", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                End With

                ' The users table repeats the account and partition names alongside each user's
                ' own columns, so every exported row can be read without the client table.
                With tabla_usuarios.Fields
                    .Append("cuenta_mst", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Append("nom_cuenta", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("num_part", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Append("particion", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("usr", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Append("nom_usr", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("direccion_usr", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("telefono1_usr", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("titulo1_usr", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("telefono2_usr", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("titulo2_usr", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("cargo", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("centro_costos", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                End With
                ' The schedules table has one column per weekday plus an active flag, again
                ' prefixed with the account and partition names.
                With tabla_horarios.Fields
                    .Append("cuenta_mst", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Append("nom_cuenta", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("num_part", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Append("particion", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("lunes", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("martes", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Append("miercoles", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Append("jueves", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Append("viernes", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Append("sabado", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Append("domingo", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Append("activo", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Append("centro_costos", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                End With
                ' The zones table holds one zone per row, with its description and active flag,
                ' prefixed with the account and partition names.
                With tabla_zonas_rep.Fields
                    .Append("cuenta_mst", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Append("nom_cuenta", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("num_part", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Append("particion", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("zona", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                    .Append("descripcion_zn", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("activa", ADODB.DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                    .Append("centro_costos", ADODB.DataTypeEnum.adVarWChar, 25, FieldAttributeEnum.adFldIsNullable)
                End With

                ' All four are opened even if some stay empty, so reporte_excel_dat always
                ' receives open recordsets, empty or filled.
                tabla_cliente_part.Open()
                tabla_usuarios.Open()
                tabla_horarios.Open()
                tabla_zonas_rep.Open()

                ' Single-account export uses the same last-four-characters account code from
                ' ComboBox2.Text as the display path.
                If RadioButton11.Checked = True Then
                    ' cargar tablas con datos
                    rst_clientes.Requery()
                    rst_clientes.Filter = "cuenta = '" & Microsoft.VisualBasic.Right(ComboBox2.Text, 4) & "'"
                    If Not rst_clientes.EOF Then
                        While Not (rst_clientes.EOF)
                            'table cliente y particiones
                            With tabla_cliente_part
                                ' Each client record first adds a header row with the client
                                ' columns filled and the partition columns empty. A later AddNew
                                ' commits this pending row, because ADO saves the record being
                                ' added before starting a new one.
                                .AddNew()
                                .Fields("cuenta_mst").Value = rst_clientes.Fields("cuenta").Value.ToString
                                If Not IsDBNull(rst_clientes.Fields("nombre").Value) Then
                                    .Fields("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                                End If
                                If Not IsDBNull(rst_clientes.Fields("Ciudad").Value) Then
                                    .Fields("ciudad").Value = rst_clientes.Fields("Ciudad").Value.ToString
                                End If
                                If Not IsDBNull(rst_clientes.Fields("direccion").Value) Then
                                    .Fields("direccion").Value = valida_text_rep(rst_clientes.Fields("direccion").Value.ToString)
                                End If
                                If Not IsDBNull(rst_clientes.Fields("nota").Value) Then
                                    .Fields("nota").Value = valida_text_rep(rst_clientes.Fields("nota").Value.ToString)
                                End If
                                If Not IsDBNull(rst_clientes.Fields("ini_monitoreo").Value) Then
                                    .Fields("ini_monitoreo").Value = rst_clientes.Fields("ini_monitoreo").Value.ToString
                                End If
                                If Not IsDBNull(rst_clientes.Fields("num_id").Value) Then
                                    .Fields("num_id").Value = rst_clientes.Fields("num_id").Value.ToString
                                End If
                                ' The cost-centre column is read only in export mode; the report
                                ' tables never receive it.
                                If Not IsDBNull(rst_clientes.Fields("cent_cost").Value) Then
                                    .Fields("centro_costos").Value = rst_clientes.Fields("cent_cost").Value.ToString
                                End If
                            End With
                            Dim cont As Integer = 0
                            ' Each selected ListView2 partition gets a Requery and a filter on
                            ' account plus partition number, as in the display path.
                            For cont = 0 To ListView2.SelectedItems.Count - 1
                                rst_particiones.Requery()
                                rst_particiones.Filter = "cuenta_mst = '" & rst_clientes.Fields("cuenta").Value.ToString & "' and num_part = '" & ListView2.SelectedItems(cont).Text & "'"

                                'loop por cada particion 

                                While Not (rst_particiones.EOF)

                                    ' In export, partition rows go into tabla_cliente_part only
                                    ' when phones are selected. Without CheckBox1, only the client
                                    ' header row is written there, plus whatever the helpers add
                                    ' to the other tables. For example, one account with two
                                    ' selected partitions and CheckBox1 on gives three rows: one
                                    ' header and two partition rows.
                                    If RadioButton1.Checked = True And CheckBox1.Checked = True Then

                                        With tabla_cliente_part
                                            ' A partition row repeats the account and client name
                                            ' but leaves city, address, note, start date, id and
                                            ' cost centre unset.
                                            .AddNew()

                                            ' antes de llenar datos, validamos
                                            'agregar datos cliente en tabla de particiones
                                            .Fields("cuenta_mst").Value = rst_clientes.Fields("cuenta").Value.ToString

                                            If Not IsDBNull(rst_clientes.Fields("nombre").Value) Then
                                                .Fields("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                                            End If
                                            '===================== agregar particiones 
                                            .Fields("num_part").Value = rst_particiones.Fields("num_part").Value.ToString
                                            .Fields("particion").Value = rst_particiones.Fields("particion").Value.ToString
                                            'TELEFONOS
                                            If Not IsDBNull(rst_particiones.Fields("telefono1").Value) Then
                                                .Fields("telefono1").Value = rst_particiones.Fields("telefono1").Value.ToString
                                            End If
                                            If Not IsDBNull(rst_particiones.Fields("telefono2").Value) Then
                                                .Fields("telefono2").Value = rst_particiones.Fields("telefono2").Value.ToString
                                            End If
                                            If Not IsDBNull(rst_particiones.Fields("telefono3").Value) Then
                                                .Fields("telefono3").Value = rst_particiones.Fields("telefono3").Value.ToString
                                            End If
                                        End With

                                        ' Besides the account, partition number and target
                                        ' recordset, the _xls helpers get the client name and
                                        ' partition name as strings. These match the nom_cuenta
                                        ' and particion columns defined in each export table.
                                        If RadioButton1.Checked = True And CheckBox2.Checked = True Then
                                            'CARGAR USUAROS EN EXEL DEL SISTEMA
                                            agrega_usuario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tabla_usuarios, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                        End If
                                        If RadioButton1.Checked = True And CheckBox3.Checked = True Then
                                            'agrega zonas
                                            agrega_zone_rep_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tabla_zonas_rep, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                        End If
                                        If RadioButton1.Checked = True And CheckBox4.Checked = True Then
                                            'agregar horario
                                            agrega_horario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tabla_horarios, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                        End If
                                    ElseIf RadioButton1.Checked = True And CheckBox2.Checked = True And CheckBox1.Checked = False Then
                                        'CARGAR USUAROS EN EXEL DEL SISTEMA
                                        agrega_usuario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tabla_usuarios, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                        ' Same chain as the phones branch: with CheckBox1 off and
                                        ' CheckBox2 on, zones and schedules are still added by
                                        ' their own boxes.
                                        If RadioButton1.Checked = True And CheckBox3.Checked = True Then
                                            'agrega zonas
                                            agrega_zone_rep_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tabla_zonas_rep, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                        End If
                                        If RadioButton1.Checked = True And CheckBox4.Checked = True Then
                                            'agregar horario
                                            agrega_horario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tabla_horarios, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                        End If
                                    ElseIf RadioButton1.Checked = True And CheckBox3.Checked = True And CheckBox1.Checked = False And CheckBox2.Checked = False Then
                                        ' Reached with only CheckBox3 and possibly CheckBox4 among
                                        ' the option boxes. Zones are added, then schedules if
                                        ' their box is checked.
                                        agrega_zone_rep_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tabla_zonas_rep, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                        If RadioButton1.Checked = True And CheckBox4.Checked = True Then
                                            'agregar horario
                                            agrega_horario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tabla_horarios, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                        End If
                                    ElseIf RadioButton1.Checked = True And CheckBox4.Checked = True And CheckBox1.Checked = False And CheckBox2.Checked = False And CheckBox3.Checked = False Then
                                        'agregar horario
                                        agrega_horario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tabla_horarios, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                    End If

                                    ' MoveNext ends the partition While, whose filter is replaced,
                                    ' not cleared, when the next selected partition starts.
                                    rst_particiones.MoveNext()

                                End While

                            Next

                            ' The next client record, if the four-character code matched more than
                            ' one, repeats the header row and every partition pass.
                            rst_clientes.MoveNext()

                        End While
                        ' Both filters are cleared once after all clients. This differs from the
                        ' display path, which cleared the partition filter after each selected
                        ' partition.
                        rst_particiones.Filter = ""
                        rst_clientes.Filter = ""
                    End If


                    '=========================================================================
                ElseIf RadioButton10.Checked = True And ListView3.Items.Count > 0 Then 'todas las cuentas seleccionadas
                    ' Multi-account export walks ListView3 the same way as the display path: only
                    ' checked items, with the account in Text and the partition in SubItems(2).
                    For x As Integer = 0 To ListView3.Items.Count - 1
                        If ListView3.Items(x).Checked = True Then
                            '====================== buscamos clientes seleccionados
                            rst_clientes.Requery()
                            rst_clientes.Filter = "cuenta = '" & ListView3.Items(x).Text & "'"
                            If Not rst_clientes.EOF Then
                                While Not (rst_clientes.EOF)
                                    'table cliente y particiones
                                    With tabla_cliente_part
                                        ' One header row per checked item. An account checked on
                                        ' several items gets a header row for each.
                                        .AddNew()
                                        .Fields("cuenta_mst").Value = rst_clientes.Fields("cuenta").Value.ToString
                                        If Not IsDBNull(rst_clientes.Fields("nombre").Value) Then
                                            .Fields("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                                        End If
                                        If Not IsDBNull(rst_clientes.Fields("Ciudad").Value) Then
                                            .Fields("ciudad").Value = rst_clientes.Fields("Ciudad").Value.ToString
                                        End If
                                        If Not IsDBNull(rst_clientes.Fields("direccion").Value) Then
                                            .Fields("direccion").Value = valida_text_rep(rst_clientes.Fields("direccion").Value.ToString)
                                        End If
                                        If Not IsDBNull(rst_clientes.Fields("nota").Value) Then
                                            .Fields("nota").Value = valida_text_rep(rst_clientes.Fields("nota").Value.ToString)
                                        End If
                                        If Not IsDBNull(rst_clientes.Fields("ini_monitoreo").Value) Then
                                            .Fields("ini_monitoreo").Value = rst_clientes.Fields("ini_monitoreo").Value.ToString
                                        End If
                                        If Not IsDBNull(rst_clientes.Fields("num_id").Value) Then
                                            .Fields("num_id").Value = rst_clientes.Fields("num_id").Value.ToString
                                        End If
                                        If Not IsDBNull(rst_clientes.Fields("cent_cost").Value) Then
                                            .Fields("centro_costos").Value = rst_clientes.Fields("cent_cost").Value.ToString
                                        End If
                                    End With
                                    '=====================  buscamos todas las particiones del cliente
                                    rst_particiones.Requery()
                                    ' Only the partition named by this item is exported, so one
                                    ' item yields at most one partition pass.
                                    rst_particiones.Filter = "cuenta_mst = '" & rst_clientes.Fields("cuenta").Value.ToString & "' and num_part = '" & ListView3.Items(x).SubItems(2).Text & "'"
                                    While Not (rst_particiones.EOF)
                                        ' As in single-account export, partition rows with phones
                                        ' are written only when RadioButton1 and CheckBox1 are
                                        ' checked.
                                        If RadioButton1.Checked = True And CheckBox1.Checked = True Then

                                            With tabla_cliente_part
                                                .AddNew()

                                                ' antes de llenar datos, validamos
                                                'agregar datos cliente en tabla de particiones
                                                .Fields("cuenta_mst").Value = rst_clientes.Fields("cuenta").Value.ToString

                                                If Not IsDBNull(rst_clientes.Fields("nombre").Value) Then
                                                    .Fields("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString)
                                                End If
                                                '===================== agregar particiones 
                                                .Fields("num_part").Value = rst_particiones.Fields("num_part").Value.ToString
                                                .Fields("particion").Value = rst_particiones.Fields("particion").Value.ToString
                                                'TELEFONOS
                                                If Not IsDBNull(rst_particiones.Fields("telefono1").Value) Then
                                                    .Fields("telefono1").Value = rst_particiones.Fields("telefono1").Value.ToString
                                                End If
                                                If Not IsDBNull(rst_particiones.Fields("telefono2").Value) Then
                                                    .Fields("telefono2").Value = rst_particiones.Fields("telefono2").Value.ToString
                                                End If
                                                If Not IsDBNull(rst_particiones.Fields("telefono3").Value) Then
                                                    .Fields("telefono3").Value = rst_particiones.Fields("telefono3").Value.ToString
                                                End If
                                            End With

                                            If RadioButton1.Checked = True And CheckBox2.Checked = True Then
                                                'CARGAR USUAROS EN EXEL DEL SISTEMA
                                                agrega_usuario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tabla_usuarios, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                            End If
                                            If RadioButton1.Checked = True And CheckBox3.Checked = True Then
                                                'agrega zonas
                                                agrega_zone_rep_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tabla_zonas_rep, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                            End If
                                            If RadioButton1.Checked = True And CheckBox4.Checked = True Then
                                                'agregar horario
                                                agrega_horario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tabla_horarios, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                            End If
                                        ElseIf RadioButton1.Checked = True And CheckBox2.Checked = True And CheckBox1.Checked = False Then
                                            'CARGAR USUAROS EN EXEL DEL SISTEMA
                                            agrega_usuario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tabla_usuarios, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                            If RadioButton1.Checked = True And CheckBox3.Checked = True Then
                                                'agrega zonas
                                                agrega_zone_rep_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tabla_zonas_rep, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                            End If
                                            If RadioButton1.Checked = True And CheckBox4.Checked = True Then
                                                'agregar horario
                                                agrega_horario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tabla_horarios, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                            End If
                                        ElseIf RadioButton1.Checked = True And CheckBox3.Checked = True And CheckBox1.Checked = False And CheckBox2.Checked = False Then
                                            agrega_zone_rep_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tabla_zonas_rep, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                            If RadioButton1.Checked = True And CheckBox4.Checked = True Then
                                                'agregar horario
                                                agrega_horario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tabla_horarios, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                            End If
                                        ElseIf RadioButton1.Checked = True And CheckBox4.Checked = True And CheckBox1.Checked = False And CheckBox2.Checked = False And CheckBox3.Checked = False Then
                                            'agregar horario
                                            agrega_horario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString, rst_particiones.Fields("num_part").Value.ToString, tabla_horarios, rst_clientes.Fields("nombre").Value.ToString, rst_particiones.Fields("particion").Value.ToString)
                                        End If

                                        ' Advancing the partition record ends the inner While.
                                        rst_particiones.MoveNext()


                                    End While

                                    ' Advancing the client record ends the outer While for this
                                    ' item.
                                    rst_clientes.MoveNext()
                                End While
                                ' Both filters are cleared per checked item before the next item
                                ' filters rst_clientes again.
                                rst_particiones.Filter = ""
                                rst_clientes.Filter = ""
                            End If
                        End If
                    Next
                End If
                '=========================================================================

                If idioma = "English" Then
                    ' The dialog filter uses the "description|pattern" form, limiting the listed
                    ' files to *.xls. Title and description follow idioma.
                    SaveFileDialog1.Filter = "Exel File xls|*.xls"
                    SaveFileDialog1.Title = "Save As"
                Else
                    SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                    SaveFileDialog1.Title = "Guardar Como"
                End If
                ' SaveFileDialog keeps its FileName between uses, so a cancel would otherwise
                ' leave the previous path in place. Clearing it makes a cancelled dialog take the
                ' no-file branch.
                If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""
                ' An empty FileName, as a cancelled dialog leaves it, is treated as no choice.
                If SaveFileDialog1.FileName <> "" Then
                    ' reporte_excel_dat receives all four recordsets, filled or empty, along with
                    ' the chosen path.
                    reporte_excel_dat(tabla_cliente_part, tabla_usuarios, tabla_horarios, tabla_zonas_rep, SaveFileDialog1.FileName)
                Else
                    If idioma = "English" Then
                        MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                    Else
                        MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                    End If
                End If
                ' The recordsets are closed whether or not a file was chosen, which discards the
                ' in-memory data built for this call.
                tabla_cliente_part.Close()
                tabla_usuarios.Close()
                tabla_horarios.Close()
                tabla_zonas_rep.Close()

            End If
        Catch ex As Exception
            ' The shared recordsets are left unfiltered when an error cuts a pass short.
            rst_clientes.Filter = ""
            ' This reset matters because both recordsets are shared with other code and a filter
            ' left in place would hide their other rows.
            rst_particiones.Filter = ""
            ' The exception text is shown as is, without the idioma check used for the other
            ' messages.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            ' Err.Clear resets Visual Basic's Err object, which the Catch also fills, so the
            ' handled error does not linger there for later code.
            Err.Clear()
        End Try

    End Sub

End Class

' Builds a listing of the accounts in the group named in ComboBox1, then either shows it in the
' Frm_reportes viewer or exports it to an .xls file, as CheckBox5 decides. For each member
' account, the shared recordsets rst_clientes and rst_particiones are requeried and filtered to
' that account. They are then walked to collect account rows, partition rows and, for each checked
' box, the user, zone and schedule sections. In report mode the rows go into DataTables of a new
' reportviewer object, and one Frm_reportes loader is picked from the boxes and from which tables
' received rows. In export mode the rows go into four in-memory ADO recordsets that are passed
' with a chosen path to reporte_excel_dat. Both modes clear the filters on the shared recordsets,
' on success and on error.
Partial Public Class frm_opclient
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Takes no arguments and reads every choice from the form: CheckBox5 picks report or export,
    ''' RadioButton1 enables any per-partition detail, CheckBox1 adds partition phones, and
    ''' CheckBox2, CheckBox3 and CheckBox4 switch on the agrega_usuario, agrega_zone_rep and
    ''' agrega_horario sections. Nothing is returned; the result is a modal viewer, a saved file or
    ''' a message box.
    ''' </summary>
    Private Sub datos_grupo()
        Try
            ' Report mode. Any exception raised in either mode jumps to the Catch at the end,
            ' which also ends the method.
            If CheckBox5.Checked = False Then
                ' carga_logo is given the report object before its tables are read. The same
                ' object collects the rows below and is then passed to whichever Frm_reportes
                ' loader is chosen.
                Dim report As New reportviewer
                carga_logo(report)
                ' These five tables receive the rows. The loader choice further down looks only at
                ' whether each one has at least one row, not at how many.
                Dim client As DataTable = report.Tables("rpt_cliente")
                Dim partic As DataTable = report.Tables("rpt_part")
                Dim usr As DataTable = report.Tables("rpt_usr")
                Dim zon As DataTable = report.Tables("rpt_zone")
                Dim horario As DataTable = report.Tables("rpt_horario")
                Dim nuevarow As DataRow
                ' One row comes back per member account of every group whose name equals the combo
                ' text. If no group matches, the loop body never runs, all five tables stay empty,
                ' and the outcome depends on the boxes as traced in the loader choice.
                Dim rst_group As New ADODB.Recordset
                ' Each single quote in the typed name is doubled, so a name such as A'B becomes
                ' the SQL literal 'A''B' and the match stays exact.
                rst_group.Open("select grupos1.cuenta_mst,grupos1.id_grupo,grupos.id, grupos.nombre " & _
              " from grupos1, grupos " & _
              " where grupos.nombre = '" & Replace(ComboBox1.Text, "'", "''") & "' and grupos.id = grupos1.id_grupo", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' Outer loop over member accounts. An account listed twice in the group is walked
                ' twice and gives duplicate rows in every table.
                Do While rst_group.EOF = False
                    ' The requery makes each account see current database rows. Setting Filter
                    ' afterwards moves the cursor to the first matching client, or to EOF when
                    ' none matches. In that case the account adds no client or partition rows.
                    rst_clientes.Requery()
                    rst_clientes.Filter = "cuenta = '" & rst_group.Fields("cuenta_mst").Value.ToString() & "'"
                    Do While rst_clientes.EOF = False
                        ' One client row per matching client. Columns whose source value is DBNull
                        ' are left unset, so they stay null in the table instead of becoming empty
                        ' strings.
                        nuevarow = client.NewRow
                        nuevarow("cuenta_mst") = rst_clientes.Fields("cuenta").Value.ToString()
                        If IsDBNull(rst_clientes.Fields("nombre").Value) = False Then
                            ' Name, address and note pass through valida_text_rep before storage.
                            ' City, monitoring start and id are copied as plain strings.
                            nuevarow("nom_cuenta") = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString())
                        End If
                        If IsDBNull(rst_clientes.Fields("Ciudad").Value) = False Then
                            nuevarow("ciudad") = rst_clientes.Fields("Ciudad").Value.ToString()
                        End If
                        If IsDBNull(rst_clientes.Fields("direccion").Value) = False Then
                            nuevarow("direccion") = valida_text_rep(rst_clientes.Fields("direccion").Value.ToString())
                        End If
                        If IsDBNull(rst_clientes.Fields("nota").Value) = False Then
                            nuevarow("nota") = valida_text_rep(rst_clientes.Fields("nota").Value.ToString())
                        End If
                        If IsDBNull(rst_clientes.Fields("ini_monitoreo").Value) = False Then
                            nuevarow("ini_monitoreo") = rst_clientes.Fields("ini_monitoreo").Value.ToString()
                        End If
                        If IsDBNull(rst_clientes.Fields("num_id").Value) = False Then
                            nuevarow("num_id") = rst_clientes.Fields("num_id").Value.ToString()
                        End If
                        ' The client row is added before its partitions are read, so an account
                        ' with no partitions still appears in the client table.
                        client.Rows.Add(nuevarow)
                        ' Uses the same requery-then-filter pattern as for clients, keyed on the
                        ' partition's cuenta_mst matching this client's account.
                        rst_particiones.Requery()
                        rst_particiones.Filter = "cuenta_mst = '" & rst_clientes.Fields("cuenta").Value.ToString() & "'"
                        Do While rst_particiones.EOF = False
                            ' A partition row is built for every partition, whatever the boxes
                            ' say. Only the phone columns depend on RadioButton1 and CheckBox1.
                            nuevarow = partic.NewRow
                            nuevarow("cuenta_mst") = rst_clientes.Fields("cuenta").Value.ToString()
                            nuevarow("num_part") = rst_particiones.Fields("num_part").Value.ToString()
                            nuevarow("particion") = rst_particiones.Fields("particion").Value.ToString()
                            ' With RadioButton1 checked, this If/ElseIf chain adds every section
                            ' whose box is checked, regardless of CheckBox1. For example, with
                            ' CheckBox1 and CheckBox2 off and CheckBox3 and CheckBox4 on, the
                            ' third branch runs and calls agrega_zone_rep and then agrega_horario.
                            ' With RadioButton1 off, no branch runs and only client and partition
                            ' rows are collected.
                            If RadioButton1.Checked = True And CheckBox1.Checked = True Then
                                If IsDBNull(rst_particiones.Fields("telefono1").Value) = False Then
                                    nuevarow("telefono1") = rst_particiones.Fields("telefono1").Value.ToString()
                                End If
                                If IsDBNull(rst_particiones.Fields("telefono2").Value) = False Then
                                    nuevarow("telefono2") = rst_particiones.Fields("telefono2").Value.ToString()
                                End If
                                If IsDBNull(rst_particiones.Fields("telefono3").Value) = False Then
                                    nuevarow("telefono3") = rst_particiones.Fields("telefono3").Value.ToString()
                                End If
                                If RadioButton1.Checked = True And CheckBox2.Checked = True Then
                                    ' The account passed is the partition's cuenta_mst, which
                                    ' equals the client's account because of the filter. Each
                                    ' helper receives the table to append into as its last
                                    ' argument.
                                    agrega_usuario(rst_particiones.Fields("cuenta_mst").Value.ToString(), rst_particiones.Fields("num_part").Value.ToString(), usr)
                                End If
                                If RadioButton1.Checked = True And CheckBox3.Checked = True Then
                                    agrega_zone_rep(rst_particiones.Fields("cuenta_mst").Value.ToString(), rst_particiones.Fields("num_part").Value.ToString(), zon)
                                End If
                                If RadioButton1.Checked = True And CheckBox4.Checked = True Then
                                    agrega_horario(rst_particiones.Fields("cuenta_mst").Value.ToString(), rst_particiones.Fields("num_part").Value.ToString(), horario)
                                End If
                            ElseIf RadioButton1.Checked = True And CheckBox2.Checked = True And CheckBox1.Checked = False Then
                                agrega_usuario(rst_particiones.Fields("cuenta_mst").Value.ToString(), rst_particiones.Fields("num_part").Value.ToString(), usr)
                                If RadioButton1.Checked = True And CheckBox3.Checked = True Then
                                    agrega_zone_rep(rst_particiones.Fields("cuenta_mst").Value.ToString(), rst_particiones.Fields("num_part").Value.ToString(), zon)
                                End If
                                If RadioButton1.Checked = True And CheckBox4.Checked = True Then
                                    agrega_horario(rst_particiones.Fields("cuenta_mst").Value.ToString(), rst_particiones.Fields("num_part").Value.ToString(), horario)
                                End If
                            ElseIf RadioButton1.Checked = True And CheckBox3.Checked = True And CheckBox1.Checked = False And CheckBox2.Checked = False Then
                                agrega_zone_rep(rst_particiones.Fields("cuenta_mst").Value.ToString(), rst_particiones.Fields("num_part").Value.ToString(), zon)
                                If RadioButton1.Checked = True And CheckBox4.Checked = True Then
                                    agrega_horario(rst_particiones.Fields("cuenta_mst").Value.ToString(), rst_particiones.Fields("num_part").Value.ToString(), horario)
                                End If
                            ElseIf RadioButton1.Checked = True And CheckBox4.Checked = True And CheckBox1.Checked = False And CheckBox2.Checked = False And CheckBox3.Checked = False Then
                                agrega_horario(rst_particiones.Fields("cuenta_mst").Value.ToString(), rst_particiones.Fields("num_part").Value.ToString(), horario)
                            End If

                            ' The partition row is added after the helper calls for it. Those
                            ' calls write only to the users, zones and schedules tables.
                            partic.Rows.Add(nuevarow)
                            rst_particiones.MoveNext()
                        Loop
                        ' Clearing the filter after each pass means the shared partition recordset
                        ' is not left narrowed to this account when the client loop moves on.
                        rst_particiones.Filter = ""
                        rst_clientes.MoveNext()
                    Loop
                    ' The shared client recordset gets the same treatment, once per group member.
                    rst_clientes.Filter = ""
                    rst_group.MoveNext()
                Loop
                ' All member accounts have been walked. From here on, report mode uses only the
                ' five tables and the form's boxes.
                rst_group.Close()
                ' The loader chosen depends on the checked boxes and on which tables received
                ' rows. Each loader's name lists the sections it shows. When RadioButton1 is
                ' unchecked no loader runs, and the viewer, whose ReportSource every loader sets,
                ' does not open below.
                Frm_reportes.CrystalReportViewer1.ReportSource = Nothing
                ' With RadioButton1 off nothing is loaded and no message appears, even when the
                ' tables hold client and partition rows.
                If RadioButton1.Checked = True Then
                    ' Select Case True runs the first Case whose expression is True. With
                    ' CheckBox1 on, the cargar_datos_* loaders are used and client and partition
                    ' counts are checked. With it off, the cargar_* loaders are used and only the
                    ' user, zone and schedule counts matter.
                    Select Case True
                        Case CheckBox1.Checked
                            ' This picks the first checked box in the order CheckBox2, CheckBox3,
                            ' CheckBox4. A checked CheckBox2 takes the first Case even when the
                            ' other two are also on; its sub-branches then deal with CheckBox3 and
                            ' CheckBox4.
                            Select Case True
                                Case CheckBox2.Checked
                                    ' All three sections were requested. The loader chosen names
                                    ' exactly the non-empty tables among usr, zon and horario. For
                                    ' example, usr with 4 rows, zon with 0 and horario with 2 goes
                                    ' through the ElseIf under the usr test to
                                    ' cargar_datos_usuarios_horarios. All three empty gives
                                    ' cargar_datos_sin_adicionales.
                                    If CheckBox3.Checked = True And CheckBox4.Checked = True Then
                                        ' If the client or partition table is empty in this branch
                                        ' or in its sibling branches, no loader runs and no
                                        ' message is shown, so the viewer stays closed.
                                        If client.Rows.Count > 0 Then
                                            If partic.Rows.Count > 0 Then
                                                If usr.Rows.Count > 0 Then
                                                    If zon.Rows.Count > 0 Then
                                                        If horario.Rows.Count > 0 Then
                                                            Frm_reportes.cargar_datos_total(report)
                                                        Else
                                                            Frm_reportes.cargar_datos_usuarios_zonas(report)
                                                        End If
                                                    ElseIf horario.Rows.Count > 0 Then
                                                        Frm_reportes.cargar_datos_usuarios_horarios(report)
                                                    Else
                                                        Frm_reportes.cargar_datos_usuarios(report)
                                                    End If
                                                ElseIf zon.Rows.Count > 0 Then
                                                    If horario.Rows.Count > 0 Then
                                                        Frm_reportes.cargar_datos_zonas_horarios(report)
                                                    Else
                                                        Frm_reportes.cargar_datos_zonas(report)
                                                    End If
                                                ElseIf horario.Rows.Count > 0 Then
                                                    Frm_reportes.cargar_datos_horarios(report)
                                                Else
                                                    Frm_reportes.cargar_datos_sin_adicionales(report)
                                                End If
                                            End If
                                        End If
                                    ElseIf CheckBox3.Checked = False And CheckBox4.Checked = True Then
                                        If client.Rows.Count > 0 Then
                                            If partic.Rows.Count > 0 Then
                                                If usr.Rows.Count > 0 Then
                                                    ' Example: usr with rows but horario empty falls to
                                                    ' cargar_datos_usuarios, so the listing still shows
                                                    ' users.
                                                    If horario.Rows.Count > 0 Then
                                                        Frm_reportes.cargar_datos_usuarios_horarios(report)
                                                    Else
                                                        Frm_reportes.cargar_datos_usuarios(report)
                                                    End If
                                                ElseIf horario.Rows.Count > 0 Then
                                                    Frm_reportes.cargar_datos_horarios(report)
                                                Else
                                                    Frm_reportes.cargar_datos_sin_adicionales(report)
                                                End If
                                            End If
                                        End If
                                    ElseIf CheckBox3.Checked = False And CheckBox4.Checked = False Then
                                        If client.Rows.Count > 0 Then
                                            If partic.Rows.Count > 0 Then
                                                If usr.Rows.Count > 0 Then
                                                    Frm_reportes.cargar_datos_usuarios(report)
                                                Else
                                                    Frm_reportes.cargar_datos_sin_adicionales(report)
                                                End If
                                            End If
                                        End If
                                    ElseIf CheckBox3.Checked = True And CheckBox4.Checked = False Then
                                        If client.Rows.Count > 0 Then
                                            If partic.Rows.Count > 0 Then
                                                If usr.Rows.Count > 0 Then
                                                    If zon.Rows.Count > 0 Then
                                                        Frm_reportes.cargar_datos_usuarios_zonas(report)
                                                    Else
                                                        Frm_reportes.cargar_datos_usuarios(report)
                                                    End If
                                                ElseIf zon.Rows.Count > 0 Then
                                                    Frm_reportes.cargar_datos_zonas(report)
                                                Else
                                                    Frm_reportes.cargar_datos_sin_adicionales(report)
                                                End If
                                            End If
                                        End If
                                    End If
                                ' Reached when CheckBox2 is off and CheckBox3 is on, with or
                                ' without CheckBox4. usr is empty here, so only zone and schedule
                                ' counts decide the loader.
                                Case CheckBox3.Checked
                                    If CheckBox4.Checked = True Then
                                        If client.Rows.Count > 0 Then
                                            If partic.Rows.Count > 0 Then
                                                ' Example: zon empty and horario with 3 rows gives
                                                ' cargar_datos_horarios. Both empty gives
                                                ' cargar_datos_sin_adicionales.
                                                If zon.Rows.Count > 0 Then
                                                    If horario.Rows.Count > 0 Then
                                                        Frm_reportes.cargar_datos_zonas_horarios(report)
                                                    Else
                                                        Frm_reportes.cargar_datos_zonas(report)
                                                    End If
                                                ElseIf horario.Rows.Count > 0 Then
                                                    Frm_reportes.cargar_datos_horarios(report)
                                                Else
                                                    Frm_reportes.cargar_datos_sin_adicionales(report)
                                                End If
                                            End If
                                        End If
                                    Else
                                        ' CheckBox4 is off, so the only choice is between the
                                        ' zones layout and the plain layout.
                                        If client.Rows.Count > 0 Then
                                            If partic.Rows.Count > 0 Then
                                                If zon.Rows.Count > 0 Then
                                                    Frm_reportes.cargar_datos_zonas(report)
                                                Else
                                                    Frm_reportes.cargar_datos_sin_adicionales(report)
                                                End If
                                            End If
                                        End If
                                    End If
                                ' Reached when CheckBox4 is the only extra box checked.
                                Case CheckBox4.Checked
                                    If client.Rows.Count > 0 Then
                                        If partic.Rows.Count > 0 Then
                                            If horario.Rows.Count > 0 Then
                                                Frm_reportes.cargar_datos_horarios(report)
                                            Else
                                                Frm_reportes.cargar_datos_sin_adicionales(report)
                                            End If
                                        End If
                                    End If
                                ' Reached only when CheckBox2, CheckBox3 and CheckBox4 are all
                                ' off, so this expression is always True here. It is the only
                                ' CheckBox1 branch that reports missing data.
                                Case CheckBox2.Checked = False And CheckBox3.Checked = False And CheckBox4.Checked = False
                                    If client.Rows.Count > 0 Then
                                        If partic.Rows.Count > 0 Then
                                            ' Only client and partition rows were requested, so
                                            ' the plain account listing with phones is loaded.
                                            Frm_reportes.cargar_datos_sin_adicionales(report)
                                        Else
                                            ' The message language follows idioma. Any value other
                                            ' than "English" gives the Spanish text.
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
                            End Select
                        ' This Case is True exactly when CheckBox1 is off. When CheckBox2,
                        ' CheckBox3 and CheckBox4 are also all off, no inner Case matches, so
                        ' nothing loads and no message appears.
                        Case CheckBox1.Checked = False
                            Select Case True
                                Case CheckBox2.Checked
                                    ' This is the same count-driven choice as in the phones arm,
                                    ' but with the cargar_* loaders and no client or partition
                                    ' checks. When all three detail tables are empty, the no-data
                                    ' message replaces a bare listing.
                                    If CheckBox3.Checked = True And CheckBox4.Checked = True Then
                                        If usr.Rows.Count > 0 Then
                                            If zon.Rows.Count > 0 Then
                                                If horario.Rows.Count > 0 Then
                                                    ' Example: usr, zon and horario each with at least
                                                    ' one row give cargar_usuarios_zonas_horarios. If
                                                    ' zon is empty but horario is not, the ElseIf under
                                                    ' the zone test gives cargar_usuario_horario.
                                                    Frm_reportes.cargar_usuarios_zonas_horarios(report)
                                                Else
                                                    Frm_reportes.cargar_usuario_zonas(report)
                                                End If
                                            ElseIf horario.Rows.Count > 0 Then
                                                Frm_reportes.cargar_usuario_horario(report)
                                            Else
                                                Frm_reportes.cargar_usuarios(report)
                                            End If
                                        ElseIf zon.Rows.Count > 0 Then
                                            If horario.Rows.Count > 0 Then
                                                Frm_reportes.cargar_zonas_horario(report)
                                            Else
                                                Frm_reportes.cargar_zonas(report)
                                            End If
                                        ElseIf horario.Rows.Count > 0 Then
                                            Frm_reportes.cargar_horario(report)
                                        Else
                                            If idioma = "English" Then
                                                MsgBox("No Data to Display")
                                            Else
                                                MsgBox("No Existen Datos a Mostrar")
                                            End If

                                        End If

                                    ElseIf CheckBox3.Checked = True And CheckBox4.Checked = False Then
                                        If usr.Rows.Count > 0 Then
                                            If zon.Rows.Count > 0 Then
                                                Frm_reportes.cargar_usuario_zonas(report)
                                            Else
                                                Frm_reportes.cargar_usuarios(report)
                                            End If

                                        ElseIf zon.Rows.Count > 0 Then
                                            Frm_reportes.cargar_zonas(report)
                                        Else
                                            If idioma = "English" Then
                                                MsgBox("No Data to Display")
                                            Else
                                                MsgBox("No Existen Datos a Mostrar")
                                            End If

                                        End If

                                    ElseIf CheckBox3.Checked = False And CheckBox4.Checked = True Then
                                        If usr.Rows.Count > 0 Then
                                            If horario.Rows.Count > 0 Then
                                                Frm_reportes.cargar_usuario_horario(report)
                                            Else
                                                Frm_reportes.cargar_usuarios(report)
                                            End If

                                        ElseIf horario.Rows.Count > 0 Then
                                            Frm_reportes.cargar_horario(report)
                                        Else
                                            If idioma = "English" Then
                                                MsgBox("No Data to Display")
                                            Else
                                                MsgBox("No Existen Datos a Mostrar")
                                            End If

                                        End If
                                    ElseIf CheckBox3.Checked = False And CheckBox4.Checked = False Then
                                        If usr.Rows.Count > 0 Then
                                            Frm_reportes.cargar_usuarios(report)
                                        Else
                                            If idioma = "English" Then
                                                MsgBox("No Data to Display")
                                            Else
                                                MsgBox("No Existen Datos a Mostrar")
                                            End If

                                        End If

                                    End If
                                ' Reached when CheckBox2 is off and CheckBox3 is on. usr is always
                                ' empty here.
                                Case CheckBox3.Checked
                                    If CheckBox4.Checked = True Then
                                        ' Example: zon with 5 rows and horario with 0 gives
                                        ' cargar_zonas. Both empty gives the message.
                                        If zon.Rows.Count > 0 Then
                                            If horario.Rows.Count > 0 Then
                                                Frm_reportes.cargar_zonas_horario(report)
                                            Else
                                                Frm_reportes.cargar_zonas(report)
                                            End If
                                        ElseIf horario.Rows.Count > 0 Then
                                            Frm_reportes.cargar_horario(report)
                                        Else
                                            If idioma = "English" Then
                                                MsgBox("No Data to Display")
                                            Else
                                                MsgBox("No Existen Datos a Mostrar")
                                            End If

                                        End If
                                    Else
                                        If zon.Rows.Count > 0 Then
                                            Frm_reportes.cargar_zonas(report)
                                        Else
                                            If idioma = "English" Then
                                                MsgBox("No Data to Display")
                                            Else
                                                MsgBox("No Existen Datos a Mostrar")
                                            End If

                                        End If
                                    End If
                                ' Schedules are the only section requested, so horario alone
                                ' decides between the loader and the message.
                                Case CheckBox4.Checked
                                    If horario.Rows.Count > 0 Then
                                        Frm_reportes.cargar_horario(report)
                                    Else
                                        If idioma = "English" Then
                                            MsgBox("No Data to Display")
                                        Else
                                            MsgBox("No Existen Datos a Mostrar")
                                        End If

                                    End If
                            End Select
                    End Select
                End If
                ' ShowDialog throws for a form that is not top-level, so this is set first. The
                ' viewer opens modally only when a loader ran above.
                If Frm_reportes.CrystalReportViewer1.ReportSource IsNot Nothing Then
                    ' TopLevel is set just before the modal show, as the existing comment above
                    ' explains.
                    Frm_reportes.TopLevel = True
                    Frm_reportes.ShowDialog()
                End If
            ElseIf CheckBox5.Checked = True Then
                ' These four recordsets have no source or connection. Their columns are appended
                ' below while they are closed, which ADO requires before Open.
                Dim rst_clientes_mst As New ADODB.Recordset
                Dim rst_usr As New ADODB.Recordset
                Dim rst_horario As New ADODB.Recordset
                Dim rst_zonas As New ADODB.Recordset
                With rst_clientes_mst.Fields
                    ' Every column is nullable wide text, so unset columns stay null and numeric
                    ' values arrive as strings.
                    .Append("cuenta_mst", ADODB.DataTypeEnum.adVarWChar, 25, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("nom_cuenta", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("direccion", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("ciudad", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("nota", ADODB.DataTypeEnum.adVarWChar, 1000, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("ini_monitoreo", ADODB.DataTypeEnum.adVarWChar, 100, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("num_id", ADODB.DataTypeEnum.adVarWChar, 13, ADODB.FieldAttributeEnum.adFldIsNullable)
                    ' The account rows leave the partition and phone columns empty. The
                    ' per-partition rows fill them but leave the city, address, note, start, id
                    ' and centro_costos columns empty.
                    .Append("num_part", ADODB.DataTypeEnum.adVarWChar, 25, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("particion", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("telefono1", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("telefono2", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("telefono3", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("centro_costos", ADODB.DataTypeEnum.adVarWChar, 25, ADODB.FieldAttributeEnum.adFldIsNullable)
                End With
                With rst_usr.Fields
                    ' Each detail recordset begins with account and partition columns and ends
                    ' with centro_costos. Its own detail columns sit in between.
                    .Append("cuenta_mst", ADODB.DataTypeEnum.adVarWChar, 25, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("nom_cuenta", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("num_part", ADODB.DataTypeEnum.adVarWChar, 25, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("particion", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("usr", ADODB.DataTypeEnum.adVarWChar, 25, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("nom_usr", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("direccion_usr", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("telefono1_usr", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("titulo1_usr", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("telefono2_usr", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("titulo2_usr", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("cargo", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("centro_costos", ADODB.DataTypeEnum.adVarWChar, 25, ADODB.FieldAttributeEnum.adFldIsNullable)
                End With
                With rst_horario.Fields
                    .Append("cuenta_mst", ADODB.DataTypeEnum.adVarWChar, 25, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("nom_cuenta", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("num_part", ADODB.DataTypeEnum.adVarWChar, 25, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("particion", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("lunes", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("martes", ADODB.DataTypeEnum.adVarWChar, 25, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("miercoles", ADODB.DataTypeEnum.adVarWChar, 25, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("jueves", ADODB.DataTypeEnum.adVarWChar, 25, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("viernes", ADODB.DataTypeEnum.adVarWChar, 25, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("sabado", ADODB.DataTypeEnum.adVarWChar, 25, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("domingo", ADODB.DataTypeEnum.adVarWChar, 25, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("activo", ADODB.DataTypeEnum.adVarWChar, 25, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("centro_costos", ADODB.DataTypeEnum.adVarWChar, 25, ADODB.FieldAttributeEnum.adFldIsNullable)
                End With
                With rst_zonas.Fields
                    .Append("cuenta_mst", ADODB.DataTypeEnum.adVarWChar, 25, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("nom_cuenta", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("num_part", ADODB.DataTypeEnum.adVarWChar, 25, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("particion", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("zona", ADODB.DataTypeEnum.adVarWChar, 25, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("descripcion_zn", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("activa", ADODB.DataTypeEnum.adVarWChar, 255, ADODB.FieldAttributeEnum.adFldIsNullable)
                    .Append("centro_costos", ADODB.DataTypeEnum.adVarWChar, 25, ADODB.FieldAttributeEnum.adFldIsNullable)
                End With
                ' Open with no source gives an empty recordset that accepts AddNew. This must come
                ' after all Append calls.
                rst_clientes_mst.Open()
                rst_usr.Open()
                rst_horario.Open()
                rst_zonas.Open()
                ' The group lookup is the same as in report mode, with the same quote doubling on
                ' the combo text.
                Dim rst_group As New ADODB.Recordset
                rst_group.Open("select grupos1.cuenta_mst,grupos1.id_grupo,grupos.id, grupos.nombre " & _
              " from grupos1, grupos " & _
              " where grupos.nombre = '" & Replace(ComboBox1.Text, "'", "''") & "' and grupos.id = grupos1.id_grupo", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                Do While rst_group.EOF = False
                    rst_clientes.Requery()
                    rst_clientes.Filter = "cuenta = '" & rst_group.Fields("cuenta_mst").Value.ToString() & "'"
                    Do While rst_clientes.EOF = False
                        ' One header row per account, with its descriptive fields and cent_cost
                        ' copied into centro_costos. Only this mode reads cent_cost.
                        With rst_clientes_mst
                            .AddNew()
                            .Fields("cuenta_mst").Value = rst_clientes.Fields("cuenta").Value.ToString()
                            If IsDBNull(rst_clientes.Fields("nombre").Value) = False Then
                                .Fields("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString())
                            End If
                            If IsDBNull(rst_clientes.Fields("Ciudad").Value) = False Then
                                .Fields("ciudad").Value = rst_clientes.Fields("Ciudad").Value.ToString()
                            End If
                            If IsDBNull(rst_clientes.Fields("direccion").Value) = False Then
                                .Fields("direccion").Value = valida_text_rep(rst_clientes.Fields("direccion").Value.ToString())
                            End If
                            If IsDBNull(rst_clientes.Fields("nota").Value) = False Then
                                .Fields("nota").Value = valida_text_rep(rst_clientes.Fields("nota").Value.ToString())
                            End If
                            If IsDBNull(rst_clientes.Fields("ini_monitoreo").Value) = False Then
                                .Fields("ini_monitoreo").Value = rst_clientes.Fields("ini_monitoreo").Value.ToString()
                            End If
                            If IsDBNull(rst_clientes.Fields("num_id").Value) = False Then
                                .Fields("num_id").Value = rst_clientes.Fields("num_id").Value.ToString()
                            End If
                            If IsDBNull(rst_clientes.Fields("cent_cost").Value) = False Then
                                .Fields("centro_costos").Value = rst_clientes.Fields("cent_cost").Value.ToString()
                            End If
                        End With
                        ' Same requery-then-filter walk as in report mode, keyed on the client's
                        ' account.
                        rst_particiones.Requery()
                        rst_particiones.Filter = "cuenta_mst = '" & rst_clientes.Fields("cuenta").Value.ToString() & "'"
                        Do While rst_particiones.EOF = False
                            ' With RadioButton1 and CheckBox1 on, each partition gets its own row
                            ' in the same recordset, right after the account's header row. An
                            ' account with partitions 1 and 2 therefore gives three rows: header,
                            ' partition 1, partition 2. Without CheckBox1, partitions add no rows
                            ' here, unlike report mode, which always adds a partition row.
                            If RadioButton1.Checked = True And CheckBox1.Checked = True Then
                                With rst_clientes_mst
                                    .AddNew()
                                    .Fields("cuenta_mst").Value = rst_clientes.Fields("cuenta").Value.ToString()
                                    ' The account name is repeated on each partition row. The
                                    ' other account fields are not repeated.
                                    If IsDBNull(rst_clientes.Fields("nombre").Value) = False Then
                                        .Fields("nom_cuenta").Value = valida_text_rep(rst_clientes.Fields("nombre").Value.ToString())
                                    End If
                                    .Fields("num_part").Value = rst_particiones.Fields("num_part").Value.ToString()
                                    .Fields("particion").Value = rst_particiones.Fields("particion").Value.ToString()
                                    If IsDBNull(rst_particiones.Fields("telefono1").Value) = False Then
                                        .Fields("telefono1").Value = rst_particiones.Fields("telefono1").Value.ToString()
                                    End If
                                    If IsDBNull(rst_particiones.Fields("telefono2").Value) = False Then
                                        .Fields("telefono2").Value = rst_particiones.Fields("telefono2").Value.ToString()
                                    End If
                                    If IsDBNull(rst_particiones.Fields("telefono3").Value) = False Then
                                        .Fields("telefono3").Value = rst_particiones.Fields("telefono3").Value.ToString()
                                    End If
                                End With
                                If RadioButton1.Checked = True And CheckBox2.Checked = True Then
                                    ' The _xls helpers also receive the account and partition
                                    ' names. Calling ToString on a DBNull name yields an empty
                                    ' string, so an unnamed client passes "".
                                    agrega_usuario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString(), rst_particiones.Fields("num_part").Value.ToString(), rst_usr, rst_clientes.Fields("nombre").Value.ToString(), rst_particiones.Fields("particion").Value.ToString())
                                End If
                                If RadioButton1.Checked = True And CheckBox3.Checked = True Then
                                    agrega_zone_rep_xls(rst_particiones.Fields("cuenta_mst").Value.ToString(), rst_particiones.Fields("num_part").Value.ToString(), rst_zonas, rst_clientes.Fields("nombre").Value.ToString(), rst_particiones.Fields("particion").Value.ToString())
                                End If
                                If RadioButton1.Checked = True And CheckBox4.Checked = True Then
                                    agrega_horario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString(), rst_particiones.Fields("num_part").Value.ToString(), rst_horario, rst_clientes.Fields("nombre").Value.ToString(), rst_particiones.Fields("particion").Value.ToString())
                                End If
                            ElseIf RadioButton1.Checked = True And CheckBox2.Checked = True And CheckBox1.Checked = False Then
                                agrega_usuario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString(), rst_particiones.Fields("num_part").Value.ToString(), rst_usr, rst_clientes.Fields("nombre").Value.ToString(), rst_particiones.Fields("particion").Value.ToString())
                                If RadioButton1.Checked = True And CheckBox3.Checked = True Then
                                    agrega_zone_rep_xls(rst_particiones.Fields("cuenta_mst").Value.ToString(), rst_particiones.Fields("num_part").Value.ToString(), rst_zonas, rst_clientes.Fields("nombre").Value.ToString(), rst_particiones.Fields("particion").Value.ToString())
                                End If
                                If RadioButton1.Checked = True And CheckBox4.Checked = True Then
                                    agrega_horario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString(), rst_particiones.Fields("num_part").Value.ToString(), rst_horario, rst_clientes.Fields("nombre").Value.ToString(), rst_particiones.Fields("particion").Value.ToString())
                                End If
                            ElseIf RadioButton1.Checked = True And CheckBox3.Checked = True And CheckBox1.Checked = False And CheckBox2.Checked = False Then
                                agrega_zone_rep_xls(rst_particiones.Fields("cuenta_mst").Value.ToString(), rst_particiones.Fields("num_part").Value.ToString(), rst_zonas, rst_clientes.Fields("nombre").Value.ToString(), rst_particiones.Fields("particion").Value.ToString())
                                If RadioButton1.Checked = True And CheckBox4.Checked = True Then
                                    agrega_horario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString(), rst_particiones.Fields("num_part").Value.ToString(), rst_horario, rst_clientes.Fields("nombre").Value.ToString(), rst_particiones.Fields("particion").Value.ToString())
                                End If
                            ElseIf RadioButton1.Checked = True And CheckBox4.Checked = True And CheckBox1.Checked = False And CheckBox2.Checked = False And CheckBox3.Checked = False Then
                                agrega_horario_xls(rst_particiones.Fields("cuenta_mst").Value.ToString(), rst_particiones.Fields("num_part").Value.ToString(), rst_horario, rst_clientes.Fields("nombre").Value.ToString(), rst_particiones.Fields("particion").Value.ToString())
                            End If
                            rst_particiones.MoveNext()
                        Loop
                        ' The filters are cleared after each pass, as in report mode, so the
                        ' shared recordsets end up unfiltered.
                        rst_particiones.Filter = ""
                        rst_clientes.MoveNext()
                    Loop
                    rst_clientes.Filter = ""
                    rst_group.MoveNext()
                Loop
                ' The data is complete at this point. Nothing is written until a path is chosen
                ' below.
                rst_group.Close()
                ' The dialog's filter and title follow idioma. Any value other than "English"
                ' gives the Spanish text.
                If idioma = "English" Then
                    SaveFileDialog1.Filter = "Exel File xls|*.xls"
                    SaveFileDialog1.Title = "Save as"
                Else
                    SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                    SaveFileDialog1.Title = "Guardar Como"
                End If
                ' On cancel, FileName is cleared, so the test below sees an empty name and warns.
                ' Without this, a name left over from an earlier save would be written to
                ' silently.
                If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""
                If SaveFileDialog1.FileName <> "" Then
                    ' All four recordsets are passed, including any left empty because their box
                    ' was off.
                    reporte_excel_dat(rst_clientes_mst, rst_usr, rst_horario, rst_zonas, SaveFileDialog1.FileName)

                Else
                    If idioma = "English" Then
                        MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                    Else
                        MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                    End If

                End If
                ' The four in-memory recordsets are closed after both a save and a cancel.
                rst_clientes_mst.Close()
                rst_usr.Close()
                rst_horario.Close()
                rst_zonas.Close()
            End If

        Catch ex As Exception
            ' The shared recordsets are left unfiltered when an error cuts a pass short.
            rst_clientes.Filter = ""
            rst_particiones.Filter = ""
            ' The exception text is shown as a critical message box, and the method ends without
            ' opening a viewer or writing a file.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            ' Err.Clear resets the Visual Basic Err object, which is separate from the caught
            ' exception.
            Err.Clear()
        End Try


    End Sub

End Class

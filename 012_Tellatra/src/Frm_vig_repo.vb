' Maintains the control_reportes table through a single form, one row per client account and post,
' holding start time, end time, interval and company. The combo boxes are filled from the cliente,
' empresa and puestos tables. Picking a client loads its posts and filters the list to that
' client's rows. Button1 saves the form: it inserts when indice_vig is 0 and otherwise updates the
' row whose id indice_vig holds, which a list double-click sets. Button2 deletes the selected row.
' Both save and delete reload the list, clear the form and return to insert mode.
Imports ADODB

Public Class Frm_vig_repo
    ''' <summary>
    ''' Id of the row loaded for editing, where 0 means the next save inserts. Only the list
    ''' double-click sets it, and it is reset to 0 after each completed save pass and after each
    ''' delete.
    ''' </summary>
    Private indice_vig As Integer = 0

    ''' <summary>
    ''' Doubles each single quote so a value can sit inside a quoted SQL literal, so O'Neil becomes
    ''' O''Neil. Ids are placed in statements unquoted and do not pass through here.
    ''' </summary>
    Private Function sql_txt(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Try
            ' The checks run in the order client, company, post, and only the first empty box is
            ' reported.
            If ComboBox1.Text <> "" Then
                If ComboBox2.Text <> "" Then
                    If ComboBox3.Text <> "" Then

                        Dim rs As ADODB.Recordset = New ADODB.Recordset
                        ' The account code is the last four characters of the client text, which
                        ' cb_cliente builds as "name - account". For example, "Acme - 1234" gives
                        ' "1234", and shorter text yields the whole string.
                        Dim cta As String = Microsoft.VisualBasic.Right(ComboBox1.Text, 4)

                        If indice_vig = 0 Then
                            ' Keeps one row per account and post: the insert runs only when no
                            ' existing row holds this pair.
                            rs.Open("select cuenta_mst from control_reportes where cuenta_mst = '" & sql_txt(cta) & "' and puesto = '" & sql_txt(ComboBox3.Text) & "'", dbs_vigilancia, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rs.EOF Then
                                ' Times are stored as HH:mm:ss text, and company stores the full
                                ' combo text including its id suffix. Estacion is always written
                                ' as '0'.
                                dbs_vigilancia.Execute("insert into control_reportes(cuenta_mst,cliente,hora_ini,hora_fin,intervalo,empresa,estacion,puesto) values('" & sql_txt(cta) & "','" & sql_txt(ComboBox1.Text) & "','" & Format(DateTimePicker1.Value, "HH:mm:ss") & "','" & Format(DateTimePicker2.Value, "HH:mm:ss") & "','" & Format(DateTimePicker3.Value, "HH:mm:ss") & "','" & sql_txt(ComboBox2.Text) & "','0','" & sql_txt(ComboBox3.Text) & "')")
                                limpia_ctr()
                            Else
                                If idioma = "English" Then
                                    MsgBox("Register already exists!!!")
                                Else
                                    MsgBox("El Registro ya Existe")
                                End If

                            End If
                        End If
                        ' Edit mode first confirms that the loaded id still exists, so a row
                        ' deleted since the double-click is neither asked about nor updated.
                        If indice_vig > 0 Then
                            rs.Open("select id from control_reportes where id = " & indice_vig, dbs_vigilancia, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If Not rs.EOF Then
                                Dim result As String = ""


                                If idioma = "English" Then
                                    result = MsgBox("Do You Whant Upgrade Register", MsgBoxStyle.YesNo)
                                Else
                                    result = MsgBox("Desea Cambiar el registro??", MsgBoxStyle.YesNo)
                                End If

                                ' Declining leaves the row untouched, but the form is still
                                ' cleared and edit mode still ends below.
                                If result = MsgBoxResult.Yes Then
                                    ' Same account/post rule as the insert, leaving out the row being edited.
                                    Dim cmd_dup As New ADODB.Command
                                    cmd_dup.ActiveConnection = dbs_vigilancia
                                    cmd_dup.CommandText = "select id from control_reportes where cuenta_mst = ? and puesto = ? and id <> ?"
                                    cmd_dup.Parameters.Append(cmd_dup.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, cta))
                                    cmd_dup.Parameters.Append(cmd_dup.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, ComboBox3.Text))
                                    cmd_dup.Parameters.Append(cmd_dup.CreateParameter("", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, indice_vig))
                                    Dim rs_dup As ADODB.Recordset = New ADODB.Recordset
                                    rs_dup.Open(cmd_dup, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                    If rs_dup.EOF Then
                                        ' The update rewrites every field shown on the form but
                                        ' leaves estacion as it was.
                                        dbs_vigilancia.Execute("update control_reportes set cuenta_mst = '" & sql_txt(cta) & "', cliente = '" & sql_txt(ComboBox1.Text) & "', hora_ini = '" & Format(DateTimePicker1.Value, "HH:mm:ss") & "', hora_fin = '" & Format(DateTimePicker2.Value, "HH:mm:ss") & "', intervalo = '" & Format(DateTimePicker3.Value, "HH:mm:ss") & "', empresa = '" & sql_txt(ComboBox2.Text) & "', puesto = '" & sql_txt(ComboBox3.Text) & "' where id = " & indice_vig)
                                    Else
                                        If idioma = "English" Then
                                            MsgBox("Register already exists!!!")
                                        Else
                                            MsgBox("El Registro ya Existe")
                                        End If
                                    End If
                                    rs_dup.Close()
                                    rs_dup = Nothing
                                End If
                            End If
                        End If
                        ' rs was opened by whichever branch ran. Whatever the outcome, including a
                        ' declined or duplicate edit, the list is reloaded unfiltered and the form
                        ' returns to blank insert mode.
                        rs.Close()
                        rs = Nothing
                        carga_lv1("")
                        limpia_ctr()
                        indice_vig = 0
                    Else
                        If idioma = "English" Then
                            MsgBox(" Must Choose the Position")
                        Else
                            MsgBox("Debe Elegir un Puesto")
                        End If
                    End If
                Else
                    If idioma = "English" Then
                        MsgBox(" Must Choose the Company")
                    Else
                        MsgBox("Debe Elegir una Empresa")
                    End If
                End If
            Else
                If idioma = "English" Then
                    MsgBox("Must Choose the Client")
                Else
                    MsgBox("Debe Elegir un Cliente")
                End If
            End If
        Catch ex As Exception
            ' Any ADO, parsing or formatting error lands here. When that happens the steps below
            ' the failure are skipped, so indice_vig keeps its value and the form stays in its
            ' current mode.
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Selects index 0 in each combo, which the loaders fill with a blank entry, so the boxes read
    ''' empty. Changing ComboBox1 this way fires its handler, which reloads the unfiltered list. Any
    ''' error silently stops the remaining resets.
    ''' </summary>
    Private Sub limpia_ctr()
        Try
            ComboBox1.SelectedIndex = 0
            ComboBox2.SelectedIndex = 0
            ComboBox3.SelectedIndex = 0
            DateTimePicker1.Text = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")
            DateTimePicker2.Text = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")
            DateTimePicker3.Text = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")
        Catch ex As Exception
            Err.Clear()

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds ListView1 from control_reportes, filtered by account code when cliente is non-empty
    ''' and showing every row otherwise. The columns are client, start, end, interval, company, post
    ''' and id. SubItems(6) holds the id that delete and double-click read back.
    ''' </summary>
    Private Sub carga_lv1(ByVal cliente As String)
        Try
            ListView1.Items.Clear()
            Dim rs As ADODB.Recordset = New ADODB.Recordset
            If cliente <> "" Then
                rs.Open("select * from control_reportes where cuenta_mst = '" & sql_txt(cliente) & "'", dbs_vigilancia, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Else
                rs.Open("select * from control_reportes", dbs_vigilancia, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            End If

            Do While Not rs.EOF
                ' Add(n) creates a subitem whose text is the number, and .Text then replaces it
                ' with the field value.
                With ListView1.Items.Add(rs.Fields("cliente").Value.ToString)
                    .SubItems.Add(1).Text = rs.Fields("hora_ini").Value.ToString
                    .SubItems.Add(2).Text = rs.Fields("hora_fin").Value.ToString
                    .SubItems.Add(3).Text = rs.Fields("intervalo").Value.ToString
                    .SubItems.Add(4).Text = rs.Fields("empresa").Value.ToString
                    .SubItems.Add(5).Text = rs.Fields("puesto").Value.ToString
                    .SubItems.Add(6).Text = rs.Fields("id").Value.ToString
                End With
                rs.MoveNext()
            Loop
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Frm_vig_repo_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            ' The combos must be filled before limpia_ctr, because it selects their first entry.
            ' The list loads last.
            cb_empresa()
            cb_cliente()
            limpia_ctr()
            carga_lv1("")

        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Clients come from the dbs connection rather than dbs_vigilancia. Each entry is "name -
    ''' account", and Button1, cb_puesto and the ComboBox1 handler cut off that account suffix with
    ''' Right(…, 4).
    ''' </summary>
    Private Sub cb_cliente()
        Try
            ComboBox1.Items.Clear()
            ComboBox1.Items.Add("")
            Dim rs As ADODB.Recordset = New ADODB.Recordset
            rs.Open("select cuenta, nombre from cliente order by nombre asc", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While Not rs.EOF
                ComboBox1.Items.Add(rs.Fields("nombre").Value.ToString & " - " & rs.Fields("cuenta").Value.ToString)
                rs.MoveNext()
            Loop
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Entries are "name - id", and that whole text is what gets saved in empresa and matched back
    ''' on double-click.
    ''' </summary>
    Private Sub cb_empresa()
        Try
            ComboBox2.Items.Clear()
            ComboBox2.Items.Add("")
            Dim rs As ADODB.Recordset = New ADODB.Recordset
            rs.Open("select nombre_emp,id from empresa order by nombre_emp asc", dbs_vigilancia, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While Not rs.EOF
                ComboBox2.Items.Add(rs.Fields("nombre_emp").Value.ToString & " - " & rs.Fields("id").Value.ToString)
                rs.MoveNext()
            Loop
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lists the posts for the account held in the last four characters of the client text, after a
    ''' leading blank entry that limpia_ctr selects.
    ''' </summary>
    Private Sub cb_puesto(ByVal cliente As String)
        Try
            ComboBox3.Items.Clear()
            ComboBox3.Items.Add("")
            Dim rs As ADODB.Recordset = New ADODB.Recordset
            rs.Open("select puesto from puestos where cuenta_mst = '" & sql_txt(Microsoft.VisualBasic.Right(cliente, 4)) & "' order by puesto asc", dbs_vigilancia, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While Not rs.EOF
                ComboBox3.Items.Add(rs.Fields("puesto").Value.ToString)
                rs.MoveNext()
            Loop
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' After confirmation, deletes the row whose id sits in the focused item's id column, then
    ''' reloads all rows and leaves edit mode. With an empty list nothing happens and no message is
    ''' shown.
    ''' </summary>
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Try
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    Dim result As String = ""

                    If idioma = "English" Then
                        result = MsgBox("Do You Whant Delete Register", MsgBoxStyle.YesNo)
                    Else
                        result = MsgBox("Desea Eliminar el registro??", MsgBoxStyle.YesNo)
                    End If
                    If result = MsgBoxResult.Yes Then
                        dbs_vigilancia.Execute("delete from control_reportes where id = " & Val(ListView1.FocusedItem.SubItems(6).Text))
                        carga_lv1("")
                        limpia_ctr()
                        indice_vig = 0
                    End If
                Else
                    If idioma = "English" Then
                        MsgBox("You Must Choose a Register ")
                    Else
                        MsgBox("Debes Elegir un Registro")
                    End If

                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Loads the focused row into the form and sets indice_vig, which switches Button1 to update.
    ''' ComboBox1 is set first because client text that matches an item fires its handler, which
    ''' reloads ComboBox3's posts and filters the list. ComboBox3 is set last so that reload does
    ''' not clear it.
    ''' </summary>
    Private Sub ListView1_DoubleClick(sender As Object, e As System.EventArgs) Handles ListView1.DoubleClick
        Try
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    Dim rs As ADODB.Recordset = New ADODB.Recordset
                    rs.Open("select * from control_reportes where id = " & Val(ListView1.FocusedItem.SubItems(6).Text), dbs_vigilancia, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rs.EOF Then
                        ' indice_vig is set before the time fields are parsed. A null or
                        ' unparseable time therefore aborts the fill but leaves edit mode on for
                        ' this id.
                        indice_vig = Val(rs.Fields("id").Value.ToString)
                        ComboBox1.Text = rs.Fields("cliente").Value.ToString
                        ComboBox2.Text = rs.Fields("empresa").Value.ToString
                        DateTimePicker1.Text = Format(DateTime.Parse(rs.Fields("hora_ini").Value.ToString), "HH:mm:ss")
                        DateTimePicker2.Text = Format(DateTime.Parse(rs.Fields("hora_fin").Value.ToString), "HH:mm:ss")
                        DateTimePicker3.Text = Format(DateTime.Parse(rs.Fields("intervalo").Value.ToString), "HH:mm:ss")
                        ComboBox3.Text = rs.Fields("puesto").Value.ToString
                    End If
                    rs.Close()
                    rs = Nothing
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The inner Try lets the list still refresh when loading the posts fails. A blank client gives
    ''' an empty code, so the list then shows every row.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        Try
            Try
                If ComboBox1.Text <> "" Then
                    cb_puesto(ComboBox1.Text)
                End If
            Catch ex As Exception
                Err.Clear()
                MsgBox(ex.Message)
            End Try

            carga_lv1(Microsoft.VisualBasic.Right(ComboBox1.Text, 4))

        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
End Class

''' <summary>
''' Lists maintenance records from the registros table and lets the user filter, add, open and
''' delete them. On load it fills the client combo through the shared dbs connection and opens this
''' form's own dbs_mantenimiento connection. Every filter path then calls actualiza_lv with a WHERE
''' fragment or an empty string. Adding or opening a record loads the chosen id into
''' Frm_mantenimiento and hands it the maintenance connection. That connection is created on load
''' and closed when the form closes, so every query here depends on load having run first.
''' </summary>
Public Class Frm_mantenimiento_list


    ''' <summary>
    ''' carga_dbs_mant must run before actualiza_lv, which reads through dbs_mantenimiento. Each
    ''' helper catches its own errors, so a failure in one still lets the next run.
    ''' </summary>
    Private Sub Frm_mantenimiento_list_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            ' Taking only the Date part drops the time part. Both pickers
            ' start at today.
            DateTimePicker1.Value = Now.ToUniversalTime.ToLocalTime.Date
            DateTimePicker2.Value = Now.ToUniversalTime.ToLocalTime.Date
            carga_cb1()
            carga_dbs_mant()
            actualiza_lv("")
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' busqueda is pasted verbatim between the table name and ORDER BY, so it must be empty or a
    ''' complete WHERE clause. At most the 100 highest ids are shown. Column order is cuenta,
    ''' nombre, fecha_ini, fecha_fin, culminado, id. The numbers passed to SubItems.Add are only
    ''' initial text and are overwritten at once.
    ''' </summary>
    Friend Sub actualiza_lv(ByVal busqueda As String)
        Try
            ' Clearing before the query means a failed query leaves an empty list rather than
            ' stale rows.
            ListView1.Items.Clear()
            Dim rst As New ADODB.Recordset
            rst.Open("select * from registros " & busqueda & " order by id desc limit 100", dbs_mantenimiento, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do Until rst.EOF
                With ListView1
                    With .Items.Add(rst.Fields("cuenta").Value.ToString)
                        .SubItems.Add(1).Text = rst.Fields("nombre").Value.ToString
                        ' A null and an empty value both show as an empty cell. Every row
                        ' therefore gets all five subitems, and index 5 is always the id that
                        ' Button2 and the double-click handler read.
                        If IsDBNull(rst.Fields("fecha_ini").Value) = False Then
                            If rst.Fields("fecha_ini").Value.ToString <> "" Then
                                .SubItems.Add(2).Text = rst.Fields("fecha_ini").Value.ToString
                            Else
                                .SubItems.Add(2).Text = ""
                            End If
                        Else
                            .SubItems.Add(2).Text = ""
                        End If
                        If IsDBNull(rst.Fields("fecha_fin").Value) = False Then
                            If rst.Fields("fecha_fin").Value.ToString <> "" Then
                                .SubItems.Add(3).Text = rst.Fields("fecha_fin").Value.ToString
                            Else
                                .SubItems.Add(3).Text = ""
                            End If
                        Else
                            .SubItems.Add(3).Text = ""
                        End If
                        If IsDBNull(rst.Fields("culminado").Value) = False Then
                            If rst.Fields("culminado").Value.ToString <> "" Then
                                .SubItems.Add(4).Text = rst.Fields("culminado").Value.ToString
                            Else
                                .SubItems.Add(4).Text = ""
                            End If
                        Else
                            .SubItems.Add(4).Text = ""
                        End If
                        .SubItems.Add(5).Text = rst.Fields("id").Value.ToString
                    End With
                End With
                rst.MoveNext()
            Loop
            rst.Close()
            rst = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' A new connection object replaces any previous one before carga_db is given it.
    ''' </summary>
    Private Sub carga_dbs_mant()
        Try
            dbs_mantenimiento = New ADODB.Connection
            carga_db(dbs_mantenimiento, "mantenimiento")
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The leading empty item lets the user return to the unfiltered list. Entries are built as
    ''' "nombre - cuenta", and other handlers parse them by position: the last 4 characters are the
    ''' account, and the name is everything except the last 7 (" - " plus 4).
    ''' </summary>
    Private Sub carga_cb1()
        Try
            ComboBox2.Items.Clear()
            ComboBox2.Items.Add("")
            Dim rst As New ADODB.Recordset
            rst.Open("select cuenta,nombre from cliente order by nombre asc", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do Until rst.EOF
                ComboBox2.Items.Add(rst.Fields("nombre").Value.ToString & " - " & rst.Fields("cuenta").Value.ToString)
                rst.MoveNext()
            Loop
            rst.Close()
            rst = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Each value is bound in order to the next ? placeholder as a varchar input. The size is the
    ''' value's length but at least 1, so an empty string still gets a nonzero size.
    ''' </summary>
    Private Sub ejecuta_sql(ByVal sql As String, ByVal ParamArray valores() As String)
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs_mantenimiento
        cmd.CommandText = sql
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter(, ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
        Next
        cmd.Execute()
    End Sub
    ''' <summary>
    ''' Doubles single quotes for values spliced into literal SQL, for example O'Brien becomes
    ''' O''Brien.
    ''' </summary>
    Private Function texto_sql(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Creates a record for the selected client, copies that client's zones onto it, logs the
    ''' action and opens the editor modally.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Try
            If ComboBox2.Text <> "" Then
                ' Example: "ACME - 0123" gives cuenta "0123" and nombre "ACME". This relies on
                ' accounts being exactly 4 characters.
                Dim cuenta As String = Microsoft.VisualBasic.Right(ComboBox2.Text, 4)
                Dim nombre As String = Microsoft.VisualBasic.Left(ComboBox2.Text, Len(ComboBox2.Text) - 7)
                ejecuta_sql("Insert into registros (cuenta,nombre,estacion)values(?,?,'0')", cuenta, nombre)
                Frm_mantenimiento.limpia_crt()
                Frm_mantenimiento.Label19.Text = cuenta
                Frm_mantenimiento.Label18.Text = nombre
                Dim rst As New ADODB.Recordset
                ' The new record's id is read as the highest id for this account. The zones copied
                ' below and the state loaded into Frm_mantenimiento are both tied to that id.
                Dim cmd As New ADODB.Command
                cmd.ActiveConnection = dbs_mantenimiento
                cmd.CommandText = "select id from registros where cuenta = ? order by id desc limit 1"
                cmd.Parameters.Append(cmd.CreateParameter(, ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(cuenta)), cuenta))
                rst.Open(cmd, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rst.EOF = False Then
                    rst.MoveLast()
                    Frm_mantenimiento.cargar_estado(Val(rst.Fields("id").Value.ToString))
                    Dim rst2 As New ADODB.Recordset
                    ' The zones are read through the shared dbs connection but inserted through
                    ' dbs_mantenimiento. Each copy gets id_cli set to the new record's id, so
                    ' every record holds its own copy of the client's zones.
                    rst2.Open("select * from zonas where cuenta_mst = '" & texto_sql(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do Until rst2.EOF
                        ejecuta_sql("insert into zonas (zona,cuenta_mst,num_part,descripcion,id_cli) values (?,?,?,?,?)", rst2.Fields("zona").Value.ToString, rst2.Fields("cuenta_mst").Value.ToString, rst2.Fields("num_part").Value.ToString, rst2.Fields("descripcion").Value.ToString, rst.Fields("id").Value.ToString)
                        rst2.MoveNext()
                    Loop
                    rst2.Close()
                    rst2 = Nothing
                End If
                rst.Close()
                rst = Nothing
                ' The audit entry is written only after the insert and zone copy have succeeded,
                ' because any earlier exception jumps to the Catch.
                hist_aud(cuenta, "001", "AGREGA REGISTRO", "AGREGA MANTENIMIENTO", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                ' The connection is handed over before ShowDialog, so the editor has it while the
                ' modal dialog runs.
                Frm_mantenimiento.carga_db(dbs_mantenimiento)
                Frm_mantenimiento.TopLevel = True
                Frm_mantenimiento.ShowDialog()
            Else
                If idioma = "English" Then
                    MsgBox("Choose a Client", , "Error")
                ElseIf idioma = "Español" Then
                    MsgBox("Elija un Cliente", , "Error")
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Asks for confirmation, then deletes the focused row's record by the id in subitem 5 and
    ''' refreshes the list.
    ''' </summary>
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Dim msgbx As String
        If ListView1.Items.Count > 0 Then
            If ListView1.SelectedItems.Count > 0 Then
                If idioma = "English" Then
                    msgbx = MsgBox("Want to Delete the Record?", MsgBoxStyle.YesNo, "Remove")
                ElseIf idioma = "Español" Then
                    msgbx = MsgBox("Desea Eliminar el Registro?", MsgBoxStyle.YesNo, "Eliminar")
                End If
                If msgbx = MsgBoxResult.Yes Then
                    ' cuenta is captured before actualiza_lv clears the list, because the audit
                    ' call after the refresh still needs it.
                    Dim cuenta As String = ListView1.FocusedItem.Text
                    ejecuta_sql("delete from registros where id = ?", ListView1.FocusedItem.SubItems.Item(5).Text)
                    actualiza_lv("")
                    hist_aud(cuenta, "001", "ELIMINA REGISTRO", "ELIMINA MANTENIMIENTO", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                End If
            Else
                If idioma = "English" Then
                    MsgBox("Choose a Register", , "Error")
                ElseIf idioma = "Español" Then
                    MsgBox("Elija un Registro", , "Error")
                End If
            End If
        Else
            If idioma = "English" Then
                MsgBox("No Registers Delete", , "Error")
            ElseIf idioma = "Español" Then
                MsgBox("No Existen Registros a Borrar", , "Error")
            End If

        End If
    End Sub
    ''' <summary>
    ''' Letters, digits, control keys and separators pass, and other non-punctuation keys are
    ''' blocked. Tracing the punctuation branch with Handled starting False: a single quote makes
    ''' the first test False = False, so it is blocked. A double quote fails the first test and
    ''' matches the second, so it is blocked too. Any other punctuation falls through to the Else
    ''' and is allowed.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress

        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            If e.Handled = (e.KeyChar <> "'"c) Then
                e.Handled = True
            ElseIf e.Handled = (e.KeyChar <> """"c) Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Filters by fecha_ini over an inclusive date range. The ordering check compares the full
    ''' picker values, while the query uses only their yyyy-MM-dd text.
    ''' </summary>
    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        Try
            ' Get only date part of DateTimePickers for the query.
            Dim dateValue1 As String = Format(DateTimePicker1.Value, "yyyy-MM-dd")
            Dim dateValue2 As String = Format(DateTimePicker2.Value, "yyyy-MM-dd")
            If DateTimePicker1.Value > DateTimePicker2.Value Then
                If idioma = "English" Then
                    MsgBox("The Date Range is Wrong")
                Else
                    MsgBox("El intervalo de Fechas es Incorrecto")
                End If
            Else
                actualiza_lv("where fecha_ini between '" + dateValue1 + "' and '" + dateValue2 + "'")
            End If


        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The search runs only on Enter and only when exactly 4 characters are typed, matching the
    ''' account length assumed by the combo parsing.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Try
            If TextBox1.Text <> "" Then
                If Len(TextBox1.Text) = 4 Then
                    If e.KeyCode = Keys.Enter Then
                        actualiza_lv("where cuenta = '" & texto_sql(TextBox1.Text) & "'")
                    End If
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the focused record non-modally. cargar is set to True here, whereas Button1 does not
    ''' set it before loading its new record.
    ''' </summary>
    Private Sub ListView1_DoubleClick(sender As Object, e As System.EventArgs) Handles ListView1.DoubleClick
        Try
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    Frm_mantenimiento.cargar = True
                    Frm_mantenimiento.limpia_crt()
                    Frm_mantenimiento.cargar_estado(Val(ListView1.FocusedItem.SubItems.Item(5).Text))
                    Frm_mantenimiento.carga_db(dbs_mantenimiento)
                    Frm_mantenimiento.Show()
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A State above 0 means the connection is not closed. The reference is dropped either way, and
    ''' any error during closing is ignored.
    ''' </summary>
    Private Sub Frm_mantenimiento_list_Closed(sender As Object, e As System.EventArgs) Handles MyBase.Closed
        Try
            If (dbs_mantenimiento IsNot Nothing) Then
                If (dbs_mantenimiento.State > 0) Then
                    dbs_mantenimiento.Close()
                End If
                dbs_mantenimiento = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shows the reports form modally, and any error is cleared without a message.
    ''' </summary>
    Private Sub ReportesToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ReportesToolStripMenuItem.Click
        Try
            frm_rep_mant.TopLevel = True
            frm_rep_mant.ShowDialog()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub Frm_mantenimiento_list_GiveFeedback(sender As Object, e As System.Windows.Forms.GiveFeedbackEventArgs) Handles MyBase.GiveFeedback

    End Sub

    ''' <summary>
    ''' Choosing the empty item shows the latest records. Any other item filters by its last 4
    ''' characters, the account part of "nombre - cuenta".
    ''' </summary>
    Private Sub ComboBox2_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBox2.SelectedIndexChanged
        Try
            If ComboBox2.Text <> "" Then
                actualiza_lv("where cuenta = '" & texto_sql(Microsoft.VisualBasic.Right(ComboBox2.Text, 4)) & "'")
            Else
                actualiza_lv("")
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try

    End Sub
End Class

' Manages the schedule rows of the control_ingreso table on the dbs_vigilancia connection, where
' each row ties a client account, shift, post count, company and time of day to a set of weekdays.
' On load the client and company combos are filled, the form is reset and every row is listed.
' Picking a client refills its shift and post combos and filters the list to that account. The
' field ind_vig carries the mode between calls: zero means Button1 inserts a new row, while a
' double-clicked row sets it to that row's id so Button1 updates that row instead. Saving or
' deleting resets the form and reloads the full list.
Imports ADODB
Public Class Frm_Vig_ctr
    ''' <summary>
    ''' Zero while a new row is being entered; holds the id of the row loaded by
    ''' ListView1_DoubleClick while it is being edited. Button1_Click and Button2_Click set it back
    ''' to zero after acting.
    ''' </summary>
    Dim ind_vig As Integer = 0

    Private Function sql_txt(ByVal valor As String) As String
        ' Doubles each single quote so the text can sit inside a quoted SQL literal, e.g. "d'Or"
        ' becomes "d''Or". Every free-text value built into a statement in this form passes
        ' through here.
        Return Replace(valor, "'", "''")
    End Function

    Private Sub carga_lv1(ByVal cliente As String)
        Try
            ListView1.Items.Clear()
            Dim rs As New ADODB.Recordset
            ' An empty account lists every row; any other value lists only rows whose cuenta_mst
            ' equals it exactly.
            If cliente <> "" Then
                rs.Open("select * from control_ingreso where cuenta_mst = '" & sql_txt(cliente) & "' order by cuenta_mst asc", dbs_vigilancia, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Else
                rs.Open("select * from control_ingreso order by cuenta_mst asc", dbs_vigilancia, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            End If
            Do Until rs.EOF = True

                ' Builds a comma-joined list of the weekdays stored as "True", in the language
                ' chosen by idioma. Monday starts the string and each later day is appended with a
                ' leading comma, so a row with only Monday and Friday set gives "Lunes,Viernes".
                ' Null day fields are skipped.
                Dim ctr_dias As String = ""

                If Not IsDBNull(rs.Fields("lunes").Value) Then
                    If rs.Fields("lunes").Value.ToString = "True" Then
                        If idioma = "English" Then
                            ctr_dias = "Monday"
                        Else
                            ctr_dias = "Lunes"
                        End If

                    End If
                End If
                If Not IsDBNull(rs.Fields("martes").Value) Then
                    If rs.Fields("martes").Value.ToString = "True" Then
                        If idioma = "English" Then
                            ctr_dias = ctr_dias & ",Tuesday"
                        Else
                            ctr_dias = ctr_dias & ",Martes"
                        End If

                    End If
                End If
                If Not IsDBNull(rs.Fields("miercoles").Value) Then
                    If rs.Fields("miercoles").Value.ToString = "True" Then
                        If idioma = "English" Then
                            ctr_dias = ctr_dias & ",Weednesday"
                        Else
                            ctr_dias = ctr_dias & ",Miercoles"
                        End If

                    End If
                End If
                If Not IsDBNull(rs.Fields("jueves").Value) Then
                    If rs.Fields("jueves").Value.ToString = "True" Then
                        If idioma = "English" Then
                            ctr_dias = ctr_dias & ",Thuesday"
                        Else
                            ctr_dias = ctr_dias & ",Jueves"

                        End If

                    End If
                End If
                If Not IsDBNull(rs.Fields("viernes").Value) Then
                    If rs.Fields("viernes").Value.ToString = "True" Then
                        If idioma = "English" Then
                            ctr_dias = ctr_dias & ",Friday"
                        Else
                            ctr_dias = ctr_dias & ",Viernes"
                        End If

                    End If
                End If
                If Not IsDBNull(rs.Fields("sabado").Value) Then
                    If rs.Fields("sabado").Value.ToString = "True" Then
                        If idioma = "English" Then
                            ctr_dias = ctr_dias & ",Saturday"
                        Else
                            ctr_dias = ctr_dias & ",Sabado"
                        End If

                    End If
                End If
                If Not IsDBNull(rs.Fields("domingo").Value) Then
                    If rs.Fields("domingo").Value.ToString = "True" Then
                        If idioma = "English" Then
                            ctr_dias = ctr_dias & ",Sunday"
                        Else
                            ctr_dias = ctr_dias & ",Domingo"
                        End If

                    End If
                End If

                ' Columns are added in a fixed order, so the row id always lands at SubItems(6),
                ' which Button2_Click and ListView1_DoubleClick read. The number passed to each
                ' Add only becomes initial text and is replaced at once.
                With ListView1.Items.Add(rs.Fields("cliente").Value.ToString)
                    .SubItems.Add(1).Text = rs.Fields("hora").Value.ToString
                    .SubItems.Add(2).Text = ctr_dias
                    .SubItems.Add(3).Text = rs.Fields("empresa").Value.ToString
                    .SubItems.Add(4).Text = rs.Fields("turno").Value.ToString
                    .SubItems.Add(5).Text = rs.Fields("puestos").Value.ToString
                    .SubItems.Add(6).Text = rs.Fields("id").Value.ToString
                End With

                rs.MoveNext()
            Loop
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            ' Errors are dropped without a message, so the list may be left partly filled.
            Err.Clear()

        End Try
    End Sub
    Private Sub cb_cliente()
        Try
            ComboBox1.Items.Clear()
            ' The blank first entry lets limpia_ctr select index 0 as nothing chosen. Later
            ' entries read "nombre - cuenta", the layout callers cut the account from with
            ' Right(..., 4), e.g. "Plaza Sur - 0123" gives "0123".
            ComboBox1.Items.Add("")
            Dim rs As New ADODB.Recordset
            ' Clients come from the cliente table on the dbs connection, not the dbs_vigilancia
            ' connection used by every other query in this form.
            rs.Open("select cuenta, nombre from cliente order by nombre asc", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do Until rs.EOF = True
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
    Private Sub cb_empresa()
        Try
            ComboBox4.Items.Clear()
            ' Same blank-first, "name - id" layout as the client combo.
            ComboBox4.Items.Add("")
            Dim rs As New ADODB.Recordset
            rs.Open("select nombre_emp,id from empresa order by nombre_emp asc", dbs_vigilancia, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do Until rs.EOF = True
                ComboBox4.Items.Add(rs.Fields("nombre_emp").Value.ToString & " - " & rs.Fields("id").Value.ToString)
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
    ''' Shifts are matched by the account (the last four characters of the client combo text), as
    ''' in Frm_Vig_Registros.
    ''' </summary>
    Private Sub cb_turnos(ByVal cliente As String)
        Try
            ComboBox2.Items.Clear()
            ComboBox2.Items.Add("")
            Dim rs As New ADODB.Recordset
            rs.Open("select turno,cliente from turnos where cuenta_mst = '" & sql_txt(Microsoft.VisualBasic.Right(cliente, 4)) & "' order by turno asc", dbs_vigilancia, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do Until rs.EOF = True
                ComboBox2.Items.Add(rs.Fields("turno").Value.ToString)
                rs.MoveNext()
            Loop
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub cb_puestos(ByVal cliente As String)
        Try
            ComboBox3.Items.Clear()
            ComboBox3.Items.Add("")
            Dim rs As New ADODB.Recordset
            ' Posts are filtered by the same four-character account that cb_turnos uses for
            ' shifts.
            rs.Open("select puesto,cliente from puestos where cuenta_mst = '" & sql_txt(Microsoft.VisualBasic.Right(cliente, 4)) & "' order by puesto asc", dbs_vigilancia, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do Until rs.EOF = True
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
    Private Sub limpia_ctr()
        Try
            ' Only the date is kept, so the picker shows midnight today and a save without
            ' changing it stores 00:00:00.
            DateTimePicker1.Value = Now.ToUniversalTime.ToLocalTime.Date
            ' Index 0 is the blank entry each combo gets from its loader, so the combos must
            ' already hold at least that entry; Load fills them before calling this. When this
            ' changes ComboBox1's selection, its SelectedIndexChanged handler runs and reloads the
            ' list with an empty account.
            ComboBox1.SelectedIndex = 0
            ComboBox2.SelectedIndex = 0
            ComboBox3.SelectedIndex = 0
            ComboBox4.SelectedIndex = 0
            CheckBox1.Checked = False
            CheckBox2.Checked = False
            CheckBox3.Checked = False
            CheckBox4.Checked = False
            CheckBox5.Checked = False
            CheckBox6.Checked = False
            CheckBox7.Checked = False
        Catch ex As Exception
            ' Failures here are ignored without a message.
            Err.Clear()
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            ' All four combos must have text before anything is written. They are checked in the
            ' order client, shift, posts, company, and the first empty one shows its own message
            ' in idioma's language.
            If ComboBox1.Text <> "" Then
                If ComboBox2.Text <> "" Then
                    If ComboBox3.Text <> "" Then
                        If ComboBox4.Text <> "" Then
                            ' The account is the last four characters of the client text built by
                            ' cb_client.
                            Dim cta As String = Microsoft.VisualBasic.Right(ComboBox1.Text, 4)
                            ' Only the time of day is stored, e.g. 14:05:00; the picker's date
                            ' part is discarded.
                            Dim hora As String = Format(DateTimePicker1.Value, "HH:mm:ss")
                            ' New-row mode: an existing row with the same account, shift, posts
                            ' and time blocks the insert and leaves the form as it is.
                            If ind_vig = 0 Then
                                Dim rs As New ADODB.Recordset
                                rs.Open("select cuenta_mst,puestos,turno,hora from control_ingreso where cuenta_mst = '" & sql_txt(cta) & "' and turno = '" & sql_txt(ComboBox2.Text) & "' and puestos = '" & sql_txt(ComboBox3.Text) & "' and hora = '" & hora & "'", dbs_vigilancia, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                If rs.EOF = False Then
                                    If idioma = "English" Then
                                        MsgBox("The Register Already Exists")
                                    Else
                                        MsgBox("El Registro ya Existe")
                                    End If

                                    rs.Close()
                                    rs = Nothing
                                    Exit Sub
                                End If
                                ' Checkbox states concatenate as the text "True" or "False", the
                                ' same text carga_lv1 and ListView1_DoubleClick compare against.
                                ' CheckBox1 to CheckBox7 map to Monday through Sunday, and
                                ' estacion is always written as '0'.
                                dbs_vigilancia.Execute("insert into control_ingreso (hora, cuenta_mst, cliente, turno, puestos, lunes, martes, miercoles, jueves, viernes, sabado, domingo, empresa, estacion)values('" & hora & "','" & sql_txt(cta) & "','" & sql_txt(ComboBox1.Text) & "','" & sql_txt(ComboBox2.Text) & "','" & sql_txt(ComboBox3.Text) & "','" & CheckBox1.Checked & "','" & CheckBox2.Checked & "','" & CheckBox3.Checked & "','" & CheckBox4.Checked & "','" & CheckBox5.Checked & "','" & CheckBox6.Checked & "','" & CheckBox7.Checked & "','" & sql_txt(ComboBox4.Text) & "','0')")
                                rs.Close()
                                rs = Nothing
                            End If
                            ' Edit mode: the row is changed only if it still exists and the user
                            ' answers Yes. This path runs no duplicate check and leaves estacion
                            ' as it was.
                            If ind_vig > 0 Then
                                Dim rs As New ADODB.Recordset
                                rs.Open("select id from control_ingreso where id = " & ind_vig, dbs_vigilancia, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                If rs.EOF = False Then
                                    Dim res As String = ""
                                    If idioma = "English" Then
                                        res = MsgBox("Do You Whant Upgrade Register", vbYesNo)
                                    Else
                                        res = MsgBox("Desea Cambiar el registro??", vbYesNo)
                                    End If

                                    If res = vbYes Then
                                        dbs_vigilancia.Execute("update control_ingreso set hora = '" & hora & "',cuenta_mst = '" & sql_txt(cta) & "', cliente = '" & sql_txt(ComboBox1.Text) & "',turno = '" & sql_txt(ComboBox2.Text) & "', puestos = '" & sql_txt(ComboBox3.Text) & "', lunes =  '" & CheckBox1.Checked & "', martes = '" & CheckBox2.Checked & "', miercoles = '" & CheckBox3.Checked & "', jueves = '" & CheckBox4.Checked & "', viernes = '" & CheckBox5.Checked & "', sabado = '" & CheckBox6.Checked & "', domingo = '" & CheckBox7.Checked & "',empresa = '" & sql_txt(ComboBox4.Text) & "' where id = " & ind_vig)

                                    End If
                                End If
                                rs.Close()
                                rs = Nothing
                            End If
                            ' Runs after either branch, even when an update was declined,
                            ' returning the form to new-row mode with an unfiltered list.
                            ind_vig = 0
                            carga_lv1("")
                            limpia_ctr()
                        Else
                            If idioma = "English" Then
                                MsgBox("Select Company ")
                            Else
                                MsgBox("Seleccione la Empresa")
                            End If

                        End If
                    Else
                        If idioma = "English" Then
                            MsgBox("Select Number of Seats ")
                        Else
                            MsgBox("Seleccione el Numero de Puestos")
                        End If
                    End If
                Else
                    If idioma = "English" Then
                        MsgBox("Select Turn ")
                    Else
                        MsgBox("Seleccione Turno")
                    End If
                End If
            Else
                If idioma = "English" Then
                    MsgBox("Select Client ")
                Else
                    MsgBox("Seleccione Cliente")
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            ' With an empty list nothing happens and no message is shown.
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then

                    Dim res As String = ""
                    If idioma = "English" Then
                        res = MsgBox("Do You Whant Delete Register", vbYesNo)
                    Else
                        res = MsgBox("Desea Eliminar el registro??", vbYesNo)
                    End If
                    If res = vbYes Then

                        ' The id comes from the focused item's SubItems(6), the column carga_lv1
                        ' fills with the row id.
                        dbs_vigilancia.Execute("delete from control_ingreso where id = " & ListView1.FocusedItem.SubItems(6).Text)

                        ' Afterwards the list is unfiltered, the form is cleared and the form
                        ' returns to new-row mode.
                        carga_lv1("")
                        limpia_ctr()
                        ind_vig = 0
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

    Private Sub Frm_Vig_ctr_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            cb_cliente()
            cb_empresa()
            ' The shift and post combos get only their blank entry until a client is picked, which
            ' is enough for limpia_ctr to select index 0.
            ComboBox2.Items.Clear()
            ComboBox3.Items.Clear()
            ComboBox2.Items.Add("")
            ComboBox3.Items.Add("")
            limpia_ctr()
            carga_lv1("")
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub ListView1_DoubleClick(sender As Object, e As EventArgs) Handles ListView1.DoubleClick
        Try
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    Dim rs As New ADODB.Recordset
                    ' The id is taken from SubItems(6), as in Button2_Click.
                    rs.Open("select * from control_ingreso where id = " & ListView1.FocusedItem.SubItems(6).Text, dbs_vigilancia, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    If rs.EOF = False Then
                        ' Storing the id switches the next Button1_Click to update mode for this
                        ' row.
                        ind_vig = CInt(Val(rs.Fields("id").Value.ToString))
                        ' The stored time is parsed back into a date-time and only its HH:mm:ss
                        ' part is given to the picker.
                        DateTimePicker1.Text = Format(DateTime.Parse(rs.Fields("hora").Value.ToString).ToUniversalTime.ToLocalTime, "HH:mm:ss")
                        ' The combos are filled by setting their text, so the stored values show
                        ' even if they are not among the combo's current items.
                        ComboBox1.Text = Trim(rs.Fields("cliente").Value.ToString)
                        ComboBox2.Text = Trim(rs.Fields("turno").Value.ToString)
                        ComboBox3.Text = Trim(rs.Fields("puestos").Value.ToString)
                        ' Only the exact stored text "True" counts as selected; null is not selected.
                        CheckBox1.Checked = (rs.Fields("lunes").Value.ToString = "True")
                        CheckBox2.Checked = (rs.Fields("martes").Value.ToString = "True")
                        CheckBox3.Checked = (rs.Fields("miercoles").Value.ToString = "True")
                        CheckBox4.Checked = (rs.Fields("jueves").Value.ToString = "True")
                        CheckBox5.Checked = (rs.Fields("viernes").Value.ToString = "True")
                        CheckBox6.Checked = (rs.Fields("sabado").Value.ToString = "True")
                        CheckBox7.Checked = (rs.Fields("domingo").Value.ToString = "True")
                        ' Unlike the client, shift and post values, the company text is not
                        ' trimmed.
                        ComboBox4.Text = rs.Fields("empresa").Value.ToString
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

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        Try
            ' The inner Try keeps a failed shift or post load from stopping the list filter below.
            Try
                If ComboBox1.Text <> "" Then
                    cb_puestos(ComboBox1.Text)
                    cb_turnos(ComboBox1.Text)
                End If
            Catch ex As Exception
                Err.Clear()
                MsgBox(ex.Message)
            End Try
            ' The last four characters are the account. An empty selection gives "", which lists
            ' every row.
            carga_lv1(Microsoft.VisualBasic.Right(ComboBox1.Text, 4))
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub


End Class

' Maintains guard records in the vigilantes table on dbs_vigilancia, and copies each guard's phone
' id into disp_gps on the separate dbs connection. On load the form fills the company and client
' combos, clears the fields and lists every guard. A right-click Edit copies a list row into the
' fields. Button1 then inserts, or updates after confirmation, depending on whether the id held in
' Label10 already exists. Every parameterised statement goes through crea_comando, and both combos
' show "name - id" text, which the save step splits apart again.
Imports ADODB
Public Class Frm_vigilantes
    ''' <summary>
    ''' Builds a text command on the given connection with one unnamed input parameter per value,
    ''' appended in argument order, so the values must follow the order of the ? marks in sql. Each
    ''' parameter is a wide variable string sized to the value's length but at least 1, so an empty
    ''' string still gets a nonzero size.
    ''' </summary>
    Private Function crea_comando(conexion As ADODB.Connection, sql As String, ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = conexion
        cmd.CommandText = sql
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(Len(valor), 1), valor))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Checks the name, then the company, then the client, and reports the first one missing in the
    ''' language set by idioma. If all are given, it saves the guard row keyed by Label10 and
    ''' upserts the disp_gps row when a phone id is entered. It then reloads the full list and
    ''' clears the fields. Any exception is shown as a message.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        Try
            If TextBox1.Text <> "" Then
                If ComboBox4.Text <> "" Then
                    If ComboBox1.Text <> "" Then
                        Dim rs As New ADODB.Recordset
                        ' Label10 holds the id of the row loaded through the Edit menu, and
                        ' limpia_ctr resets it to "0". When no row has that id, the guard is
                        ' inserted; otherwise the user is asked before updating.
                        rs.Open(crea_comando(dbs_vigilancia, "select id from vigilantes where id = ?", Label10.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs.EOF = True Then
                            ' Values bind in column order: TextBox1 nombre_vig, ComboBox4 empresa,
                            ' TextBox2 direccion, TextBox3 telefono, TextBox4 correo, TextBox8
                            ' cedula, TextBox7 nominativo, TextBox5 nombre_ct, TextBox6
                            ' telefono_ct and TextBox9 phone_id. estacion is written as '0'. For
                            ' client text "ACME - 1234" (length 11), Right 4 gives "1234" and Left
                            ' 5 gives "ACME ", trimmed to "ACME". Text shorter than six characters
                            ' makes Left throw, and the Catch reports it.
                            crea_comando(dbs_vigilancia, "insert into vigilantes(nombre_vig,empresa,direccion,telefono,correo,cedula,nominativo,nombre_ct,telefono_ct,phone_id,estacion,cuenta_mst,nom_cuenta)values(?,?,?,?,?,?,?,?,?,?,'0',?,?)", TextBox1.Text, ComboBox4.Text, TextBox2.Text, TextBox3.Text, TextBox4.Text, TextBox8.Text, TextBox7.Text, TextBox5.Text, TextBox6.Text, TextBox9.Text, Trim(Microsoft.VisualBasic.Right(ComboBox1.Text, 4)), Trim(Microsoft.VisualBasic.Left(ComboBox1.Text, ComboBox1.Text.Length - 6))).Execute()
                        Else
                            Dim actLs As String = ""
                            If idioma = "English" Then
                                ' MsgBox returns a MsgBoxResult; stored in a String it becomes its
                                ' number, and 6 means Yes, which the test below relies on.
                                actLs = MsgBox("Do You Whant Upgrade Register", MsgBoxStyle.YesNo)
                            Else
                                actLs = MsgBox("Desea Cambiar el registro??", MsgBoxStyle.YesNo)
                            End If
                            ' Answering No leaves the guard row untouched, but the disp_gps step,
                            ' the reload and the clearing below still run.
                            If actLs = 6 Then
                                ' Same bindings as the insert, without estacion, and with
                                ' Label10's id last for the where clause.
                                crea_comando(dbs_vigilancia, "update vigilantes set nombre_vig = ?, empresa = ?, direccion = ?, telefono = ?, correo = ?, cedula = ?,nominativo = ?, nombre_ct = ?,telefono_ct = ?, phone_id = ?, cuenta_mst = ?, nom_cuenta = ?  where id = ?", TextBox1.Text, ComboBox4.Text, TextBox2.Text, TextBox3.Text, TextBox4.Text, TextBox8.Text, TextBox7.Text, TextBox5.Text, TextBox6.Text, TextBox9.Text, Trim(Microsoft.VisualBasic.Right(ComboBox1.Text, 4)), Trim(Microsoft.VisualBasic.Left(ComboBox1.Text, ComboBox1.Text.Length - 6)), Label10.Text).Execute()
                            End If
                        End If
                        rs.Close()
                        rs = Nothing
                        ' The disp_gps row is keyed by TextBox9's phone id on the dbs connection;
                        ' an empty TextBox9 skips this step, so no device row is created or
                        ' changed.
                        If TextBox9.Text <> "" Then
                            Dim rRs1 As New ADODB.Recordset
                            rRs1.Open(crea_comando(dbs, "select id_disp from disp_gps where id_disp = ?", TextBox9.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rRs1.EOF = False Then
                                ' An existing device gets its phone and name refreshed from
                                ' TextBox3 and TextBox1; otherwise a row is inserted with the same
                                ' three values.
                                crea_comando(dbs, "update disp_gps set phone = ?, name = ? where id_disp = ?", TextBox3.Text, TextBox1.Text, TextBox9.Text).Execute()
                            Else
                                crea_comando(dbs, "insert into disp_gps (id_disp,phone,name) values (?,?,?)", TextBox9.Text, TextBox3.Text, TextBox1.Text).Execute()
                            End If
                            rRs1.Close()
                            rRs1 = Nothing
                        End If
                        ' Reloading with "" shows every guard whatever company was filtered
                        ' before, and the fields are reset afterwards.
                        carga_lv1("")
                        limpia_ctr()
                    Else
                        If idioma = "English" Then
                            MsgBox("Choose the Client ", MsgBoxStyle.OkOnly)
                        Else
                            MsgBox("Elija el Cliente", MsgBoxStyle.OkOnly)
                        End If
                    End If
                Else
                    If idioma = "English" Then
                        MsgBox("Choose the Company ", MsgBoxStyle.OkOnly)
                    Else
                        MsgBox("Elija la Empresa", MsgBoxStyle.OkOnly)
                    End If
                End If
            Else
                If idioma = "English" Then
                    MsgBox("You must enter the name ", MsgBoxStyle.OkOnly)
                Else
                    MsgBox("Debe Ingressar el Nombre", MsgBoxStyle.OkOnly)
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Deletes the focused list row after confirmation: the guard by the id in column 7, and the
    ''' disp_gps row whose id_disp equals column 8. An empty list does nothing, and with no
    ''' selection a message is shown.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count <> 0 Then
                    Dim actLs As String = ""
                    If idioma = "English" Then
                        actLs = MsgBox("Do You Want Remove the Register", MsgBoxStyle.YesNo)
                    Else
                        actLs = MsgBox("Desea Eliminar el Registro", MsgBoxStyle.YesNo)
                    End If
                    If actLs = 6 Then
                        ' Columns 7 and 8 are laid out by carga_lv1, so changing its column order
                        ' would make these deletes match other values.
                        crea_comando(dbs_vigilancia, "delete from vigilantes where id = ?", ListView1.FocusedItem.SubItems(7).Text).Execute()
                        crea_comando(dbs, "delete from disp_gps where id_disp = ?", ListView1.FocusedItem.SubItems(8).Text).Execute()
                        carga_lv1("")
                    End If
                Else
                    If idioma = "English" Then
                        MsgBox("You Must Choose a Register ", MsgBoxStyle.OkOnly)
                    Else
                        MsgBox("Debes Elegir un Registro", MsgBoxStyle.OkOnly)
                    End If
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Refills ListView1 from vigilantes, optionally limited to one empresa value. Column 7 holds
    ''' id, 8 phone_id, 9 cuenta_mst and 10 nom_cuenta; Button2 and the Edit handler read these
    ''' indices. Errors are cleared without a message, leaving whatever rows were added before the
    ''' failure.
    ''' </summary>
    Private Sub carga_lv1(empresa As String)
        Try
            ListView1.Items.Clear()
            Dim rRs As New ADODB.Recordset
            Dim empr As String = ""
            If InStr(empresa, "-") > 0 Then
                Dim pos As Integer = InStr(empresa, "-")
                empr = Trim(Mid$(empresa, 1, pos - 1))
            Else
                empr = empresa
            End If
            ' An empty argument lists every guard. Rows hold the whole combo text "name - id" as saved, so that is what is compared.
            If empresa <> "" Then
                rRs.Open(crea_comando(dbs_vigilancia, "select * from vigilantes where empresa = ?", empresa), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Else
                rRs.Open("select * from vigilantes", dbs_vigilancia, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            End If
            While rRs.EOF = False
                ' Each SubItems.Add appends the next column and its text is then set from the
                ' field, so the column's position, not the argument, decides its index.
                With ListView1.Items.Add(rRs.Fields("nombre_vig").Value.ToString)
                    .SubItems.Add(1).Text = rRs.Fields("nominativo").Value.ToString
                    .SubItems.Add(2).Text = rRs.Fields("empresa").Value.ToString
                    .SubItems.Add(3).Text = rRs.Fields("telefono").Value.ToString
                    .SubItems.Add(4).Text = rRs.Fields("correo").Value.ToString
                    .SubItems.Add(5).Text = rRs.Fields("nombre_ct").Value.ToString
                    .SubItems.Add(6).Text = rRs.Fields("telefono_ct").Value.ToString
                    .SubItems.Add(7).Text = rRs.Fields("id").Value.ToString
                    ' AndAlso stops before the string comparison when phone_id is null, so a null
                    ' and an empty value both give an empty column.
                    If Not IsDBNull(rRs.Fields("phone_id").Value) AndAlso rRs.Fields("phone_id").Value <> "" Then
                        .SubItems.Add(8).Text = rRs.Fields("phone_id").Value.ToString
                    Else
                        .SubItems.Add(8).Text = ""
                    End If
                    ' A null cuenta_mst or nom_cuenta also becomes empty; when both are empty the
                    ' Edit handler joins them into " - ".
                    If Not IsDBNull(rRs.Fields("cuenta_mst").Value) Then
                        .SubItems.Add(9).Text = rRs.Fields("cuenta_mst").Value.ToString
                    Else
                        .SubItems.Add(9).Text = ""
                    End If
                    If Not IsDBNull(rRs.Fields("nom_cuenta").Value) Then
                        .SubItems.Add(10).Text = rRs.Fields("nom_cuenta").Value.ToString
                    Else
                        .SubItems.Add(10).Text = ""
                    End If
                End With
                rRs.MoveNext()
            End While
            rRs.Close()
            rRs = Nothing
        Catch ex As Exception
            Err.Clear()
        End Try

    End Sub
    ''' <summary>
    ''' Fills the company combo with a blank first entry, then "nombre_emp - id" for each company in
    ''' name order. The blank entry gives limpia_ctr an index 0 to select even when the table is
    ''' empty.
    ''' </summary>
    Private Sub cb_empresa()
        Try
            ComboBox4.Items.Clear()
            ComboBox4.Items.Add("")
            Dim rRs As New ADODB.Recordset
            rRs.Open("select nombre_emp,id from empresa order by nombre_emp asc", dbs_vigilancia, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While rRs.EOF = False
                ComboBox4.Items.Add(rRs.Fields("nombre_emp").Value.ToString & " - " & rRs.Fields("id").Value.ToString)
                rRs.MoveNext()
            End While
            rRs.Close()
            rRs = Nothing

        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Fills the client combo the same way from dbs, as "nombre - cuenta" with each part trimmed;
    ''' Button1 splits this text back into nom_cuenta and cuenta_mst.
    ''' </summary>
    Private Sub cb_cliente()
        Try
            ComboBox1.Items.Clear()
            ComboBox1.Items.Add("")
            Dim rRs As New ADODB.Recordset
            rRs.Open("select nombre,cuenta from cliente order by nombre asc", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While rRs.EOF = False
                ComboBox1.Items.Add(Trim(rRs.Fields("nombre").Value.ToString & " - " & Trim(rRs.Fields("cuenta").Value.ToString)))
                rRs.MoveNext()
            End While
            rRs.Close()
            rRs = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs cb_nominativos on Frm_Vig_Registros each time this form closes, whether from the Salir
    ''' menu or otherwise.
    ''' </summary>
    Private Sub Frm_vigilantes_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Frm_Vig_Registros.cb_nominativos()
    End Sub

    ''' <summary>
    ''' Both combos must be filled before limpia_ctr, because it selects index 0 of each; the list
    ''' is loaded last, unfiltered. Errors here are cleared without a message.
    ''' </summary>
    Private Sub Frm_vigilantes_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            cb_empresa()
            cb_cliente()
            limpia_ctr()
            carga_lv1("")
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Empties the text fields, selects the blank entry of both combos and resets Label10 to "0".
    ''' If a combo has no items, setting its index throws, and the remaining resets, Label10
    ''' included, are skipped without a message.
    ''' </summary>
    Private Sub limpia_ctr()
        Try
            TextBox1.Text = ""
            TextBox2.Text = ""
            TextBox3.Text = ""
            TextBox4.Text = ""
            TextBox5.Text = ""
            TextBox6.Text = ""
            TextBox7.Text = ""
            TextBox8.Text = ""
            TextBox9.Text = ""
            ' When the company index actually changes, SelectedIndexChanged fires and reloads the
            ' list unfiltered.
            ComboBox4.SelectedIndex = 0
            ComboBox1.SelectedIndex = 0
            Label10.Text = "0"
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Allows letters and digits, upper-casing lowercase ones, plus control keys such as Backspace
    ''' and separators such as space. Punctuation passes except the two quote characters; anything
    ''' else, for example '+' or '$', is rejected.
    ''' </summary>
    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress

        If System.Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
            If Char.IsLower(e.KeyChar) Then
                e.KeyChar = UCase(e.KeyChar)
            End If
        ElseIf System.Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf System.Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf System.Char.IsPunctuation(e.KeyChar) Then
            ' e.Handled starts False, so this compares False with "key is not '". For ' the
            ' comparison is True and the key is dropped; for other punctuation such as '-' it is
            ' False and the check falls through. The next test does the same for the double quote.
            If (e.Handled = (e.KeyChar <> "'"c)) Then
                e.Handled = True : Exit Sub
            End If
            If (e.Handled = (e.KeyChar <> ControlChars.Quote)) Then
                e.Handled = True : Exit Sub
            End If
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Each change replaces the text with valida_textbox's result.
    ''' </summary>
    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        TextBox1.Text = valida_textbox(TextBox1.Text)
    End Sub


    Private Sub TextBox2_TextChanged(sender As Object, e As EventArgs) Handles TextBox2.TextChanged
        TextBox2.Text = valida_textbox(TextBox2.Text)
    End Sub

    ''' <summary>
    ''' Accepts digits, control keys, spaces and punctuation other than quotes, so '(' ')' and '-'
    ''' are accepted but letters are not.
    ''' </summary>
    Private Sub TextBox3_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox3.KeyPress
        If System.Char.IsDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf System.Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf System.Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf System.Char.IsPunctuation(e.KeyChar) Then
            If (e.Handled = (e.KeyChar <> "'"c)) Then
                e.Handled = True : Exit Sub
            End If
            If (e.Handled = (e.KeyChar <> ControlChars.Quote)) Then
                e.Handled = True : Exit Sub
            End If
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Same rules as TextBox1 but without upper-casing. '@', '.', '_' and '-' are punctuation and
    ''' pass, while '+' is a math symbol and is rejected.
    ''' </summary>
    Private Sub TextBox4_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox4.KeyPress
        If System.Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf System.Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf System.Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf System.Char.IsPunctuation(e.KeyChar) Then
            If (e.Handled = (e.KeyChar <> "'"c)) Then
                e.Handled = True : Exit Sub
            End If
            If (e.Handled = (e.KeyChar <> ControlChars.Quote)) Then
                e.Handled = True : Exit Sub
            End If
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox4_TextChanged(sender As Object, e As EventArgs) Handles TextBox4.TextChanged
        TextBox4.Text = valida_textbox(TextBox4.Text)
    End Sub

    ''' <summary>
    ''' Same upper-casing filter as TextBox1, applied to the nominativo field.
    ''' </summary>
    Private Sub TextBox7_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox7.KeyPress
        If System.Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
            If Char.IsLower(e.KeyChar) Then
                e.KeyChar = UCase(e.KeyChar)
            End If
        ElseIf System.Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf System.Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf System.Char.IsPunctuation(e.KeyChar) Then
            If (e.Handled = (e.KeyChar <> "'"c)) Then
                e.Handled = True : Exit Sub
            End If
            If (e.Handled = (e.KeyChar <> ControlChars.Quote)) Then
                e.Handled = True : Exit Sub
            End If
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox7_TextChanged(sender As Object, e As EventArgs) Handles TextBox7.TextChanged
        TextBox7.Text = valida_textbox(TextBox7.Text)
    End Sub

    ''' <summary>
    ''' Same digit filter as TextBox3, applied to the cedula field.
    ''' </summary>
    Private Sub TextBox8_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox8.KeyPress
        If System.Char.IsDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf System.Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf System.Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf System.Char.IsPunctuation(e.KeyChar) Then
            If (e.Handled = (e.KeyChar <> "'"c)) Then
                e.Handled = True : Exit Sub
            End If
            If (e.Handled = (e.KeyChar <> ControlChars.Quote)) Then
                e.Handled = True : Exit Sub
            End If
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Same digit filter, applied to telefono_ct.
    ''' </summary>
    Private Sub TextBox6_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox6.KeyPress
        If System.Char.IsDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf System.Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf System.Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf System.Char.IsPunctuation(e.KeyChar) Then
            If (e.Handled = (e.KeyChar <> "'"c)) Then
                e.Handled = True : Exit Sub
            End If
            If (e.Handled = (e.KeyChar <> ControlChars.Quote)) Then
                e.Handled = True : Exit Sub
            End If
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Same upper-casing filter as TextBox1, applied to nombre_ct.
    ''' </summary>
    Private Sub TextBox5_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox5.KeyPress
        If System.Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
            If Char.IsLower(e.KeyChar) Then
                e.KeyChar = UCase(e.KeyChar)
            End If
        ElseIf System.Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf System.Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf System.Char.IsPunctuation(e.KeyChar) Then
            If (e.Handled = (e.KeyChar <> "'"c)) Then
                e.Handled = True : Exit Sub
            End If
            If (e.Handled = (e.KeyChar <> ControlChars.Quote)) Then
                e.Handled = True : Exit Sub
            End If
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox5_TextChanged(sender As Object, e As EventArgs) Handles TextBox5.TextChanged
        TextBox5.Text = valida_textbox(TextBox5.Text)
    End Sub

    ''' <summary>
    ''' Same digit filter, applied to the phone id that also keys disp_gps.
    ''' </summary>
    Private Sub TextBox9_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox9.KeyPress
        If System.Char.IsDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf System.Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf System.Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf System.Char.IsPunctuation(e.KeyChar) Then
            If (e.Handled = (e.KeyChar <> "'"c)) Then
                e.Handled = True : Exit Sub
            End If
            If (e.Handled = (e.KeyChar <> ControlChars.Quote)) Then
                e.Handled = True : Exit Sub
            End If
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the menu on every right click so its single Edit item follows the current idioma,
    ''' then shows it at the click point.
    ''' </summary>
    Private Sub ListView1_MouseClick(sender As Object, e As MouseEventArgs) Handles ListView1.MouseClick
        Try
            If e.Button = MouseButtons.Right Then
                ContextMenuStrip1.Items.Clear()
                With ContextMenuStrip1.Items
                    If idioma = "English" Then
                        .Add("Edit")
                    Else
                        .Add("Editar")
                    End If

                End With
                ContextMenuStrip1.Show(ListView1, e.Location)
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Any menu item click copies the focused row back into the fields, Label10 included, so the
    ''' next Button1 save updates that row after confirmation. TextBox2 and TextBox8 are left as
    ''' they are.
    ''' </summary>
    Private Sub ContextMenuStrip1_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles ContextMenuStrip1.ItemClicked
        Try
            If ListView1.Items.Count > 0 Then
                If ListView1.FocusedItem.Focused = True Then
                    ' All values are read into locals first, because setting ComboBox4 below can
                    ' reload ListView1 and replace the focused item.
                    Dim nombre_vig As String = ListView1.FocusedItem.Text
                    Dim nominativo As String = ListView1.FocusedItem.SubItems(1).Text
                    Dim empresa As String = ListView1.FocusedItem.SubItems(2).Text
                    Dim telefono As String = ListView1.FocusedItem.SubItems(3).Text
                    Dim nombre_ct As String = ListView1.FocusedItem.SubItems(5).Text
                    Dim correo As String = ListView1.FocusedItem.SubItems(4).Text
                    Dim telefono_ct As String = ListView1.FocusedItem.SubItems(6).Text
                    Dim id As String = ListView1.FocusedItem.SubItems(7).Text
                    Dim phone_id As String = ListView1.FocusedItem.SubItems(8).Text
                    ' Rebuilt as "nom_cuenta - cuenta_mst" to match cb_cliente's item text, so
                    ' Button1 can split it again.
                    Dim cliente As String = Trim(ListView1.FocusedItem.SubItems(10).Text) & " - " & Trim(ListView1.FocusedItem.SubItems(9).Text)
                    TextBox1.Text = nombre_vig
                    TextBox7.Text = nominativo
                    ' When the text matches an item, the combo selects it and raises
                    ' SelectedIndexChanged, which filters the list to that company.
                    ComboBox4.Text = empresa
                    TextBox3.Text = telefono
                    TextBox4.Text = correo
                    TextBox5.Text = nombre_ct
                    TextBox6.Text = telefono_ct
                    Label10.Text = id
                    TextBox9.Text = phone_id
                    ComboBox1.Text = cliente
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Filters the list by the selected combo text; the blank entry passes "" and lists everyone.
    ''' </summary>
    Private Sub ComboBox4_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox4.SelectedIndexChanged
        Try
            carga_lv1(ComboBox4.Text)
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns Label10 to "0" along with the fields, so the next save looks up id "0" rather than
    ''' the row last edited.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Try
            limpia_ctr()
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
End Class

''' <summary>
''' Edits the zone rows stored in the zonas table for one account and partition, which cargar_zonas
''' sets before the form is shown, since Load and every query filter on those two values. Load lists
''' the partition's zones in ComboBox1, and selecting or leaving the combo copies the matching row
''' into the description box, the inactive check box and the three URL boxes. Button1 (or F2)
''' updates the row if the zone exists and inserts it otherwise, Button2 deletes it, and the copy
''' menu clones every zone of another account and partition into this one while it is still empty;
''' each change is written to the audit history through hist_aud. Most methods share the recordset
''' rst67, opening and closing it within one call, so a method must close it before calling another
''' that reopens it. Input is also filtered keystroke by keystroke: the zone accepts digits only and
''' the text boxes drop anything that is not a letter, digit, control key, separator or punctuation.
''' </summary>
Public Class frm_zonas

    ''' <summary>
    ''' Used only by Load, which calls lgj_frm_zonas on it once per load.
    ''' </summary>
    Dim lengua As New lenguaje
    ''' <summary>
    ''' Account key that every select, update, insert and delete here filters on; set only by
    ''' cargar_zonas.
    ''' </summary>
    Dim cuenta_zn As String
    ''' <summary>
    ''' Partition key paired with cuenta_zn in every query and shown in Label1 on load.
    ''' </summary>
    Dim num_part_zn As String
    ''' <summary>
    ''' Must run before the form loads: Load shows num_part_zn and item_zonas lists zones using both
    ''' values, which are Nothing until this is called.
    ''' </summary>
    Friend Sub cargar_zonas(ByVal cuenta_zn1 As String, ByVal num_part_zn1 As String)
        cuenta_zn = cuenta_zn1
        num_part_zn = num_part_zn1

    End Sub

    'duplica las comillas simples para usar el valor dentro de un literal SQL
    Private Function sql_txt(ByVal valor As String) As String
        ' Example: a description typed as O'Neil is sent as O''Neil, so the quote stays part of
        ' the text instead of ending the literal.
        Return Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Rebuilds the zone list of ComboBox1 from the database while keeping whatever zone text the
    ''' user had typed, and blanks the description box.
    ''' </summary>
    Private Sub item_zonas()
        Try
            Dim zona_mrz As String
            ' Saved before Items.Clear, because clearing the list can also wipe the combo's text.
            zona_mrz = ComboBox1.Text
            ComboBox1.Items.Clear()
            TextBox1.Text = ""
            ' Lists only the zones of this account and partition.
            rst67.Open("select zona,num_part from zonas where cuenta_mst = '" & sql_txt(cuenta_zn) & "' and num_part = '" & sql_txt(num_part_zn) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            ' Walks every row of this account and partition, adding one combo item per row.
            Do While Not rst67.EOF
                ' And does not short-circuit, so both tests run; on a null zona the DBNull value's
                ' ToString yields empty text, so neither test raises and the row is skipped.
                If Not IsDBNull(rst67.Fields("zona").Value) And rst67.Fields("zona").Value.ToString <> "" Then
                    ComboBox1.Items.Add(rst67.Fields("zona").Value.ToString)
                End If
                rst67.MoveNext()
            Loop
            rst67.Close()
            ' Restored only after rst67 is closed, so any selection handler raised by the change
            ' can reopen the shared recordset.
            ComboBox1.Text = zona_mrz
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Caps the zone text at 4 characters when the combo raises ChangeUICues; for example 12345
    ''' becomes 1234 and the caret is placed after the fourth character.
    ''' </summary>
    Private Sub ComboBox1_ChangeUICues(ByVal sender As Object, ByVal e As System.Windows.Forms.UICuesEventArgs) Handles ComboBox1.ChangeUICues
        If Len(ComboBox1.Text) > 4 Then
            Dim trunc_zona As String
            trunc_zona = Strings.Left(ComboBox1.Text, 4)
            ComboBox1.Text = trunc_zona
            ComboBox1.SelectionStart = Strings.Len(trunc_zona)
        End If
    End Sub

    ''' <summary>
    ''' Zone codes accept only digits plus control keys such as backspace; every other key is
    ''' swallowed by setting Handled.
    ''' </summary>
    Private Sub ComboBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ComboBox1.KeyPress
        If (Char.IsDigit(e.KeyChar)) Then      'numeros
            e.Handled = False
        ElseIf (Char.IsControl(e.KeyChar)) Then    'borrar y borrar hacia atras
            e.Handled = False
        Else
            e.Handled = True    '-.,* etc...
        End If
    End Sub

    ''' <summary>
    ''' Enforces a minimum of 3 characters when focus leaves the zone combo: with 12 the warning
    ''' shows, focus returns and no lookup runs; with 123 the row is looked up as if it had been
    ''' selected. Empty text also gets the warning.
    ''' </summary>
    Private Sub ComboBox1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.Leave
        If Len(ComboBox1.Text) < 3 Then
            If idioma = "English" Then
                MsgBox("Enter Minimum 3 Digits for Users", MsgBoxStyle.Exclamation)
            Else
                MsgBox("Ingrese 3 Dígitos mínimo para los Usuarios", MsgBoxStyle.Exclamation)
            End If
            ComboBox1.Focus()
            Exit Sub
        End If
        ' Calling the selection handler directly means a typed zone that is not in the list still
        ' fills, or clears, the fields.
        ComboBox1_SelectedIndexChanged(ComboBox1, Nothing)
    End Sub

    ''' <summary>
    ''' Loads the zonas row whose zone equals the combo text into the edit fields, or clears all of
    ''' them when no such row exists.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        Try
            rst67.Open("select * from zonas where cuenta_mst = '" & sql_txt(cuenta_zn) & "' and num_part = '" & sql_txt(num_part_zn) & "' and zona = '" & sql_txt(ComboBox1.Text) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If Not rst67.EOF Then
                ' A null description becomes empty text through ToString; assigning TextBox1 also
                ' runs its TextChanged filter.
                TextBox1.Text = rst67.Fields("descripcion").Value.ToString
                If Not IsDBNull(rst67.Fields("inactiva").Value) Then
                    If rst67.Fields("inactiva").Value.ToString <> "" Then
                        ' inactiva is stored as the text True or False (Button1 writes
                        ' CheckBox1.Checked.ToString), and VB converts that string back to a
                        ' Boolean here.
                        CheckBox1.Checked = rst67.Fields("inactiva").Value.ToString
                    Else
                        ' Null or empty inactiva counts as active.
                        CheckBox1.Checked = "False"
                    End If

                Else
                    CheckBox1.Checked = "False"
                End If

                ' Each URL field follows the same rule: null or empty in the database shows as an
                ' empty box.
                If Not IsDBNull(rst67.Fields("url_cam").Value) Then
                    If rst67.Fields("url_cam").Value.ToString <> "" Then
                        TextBox2.Text = rst67.Fields("url_cam").Value.ToString
                    Else
                        TextBox2.Text = ""
                    End If
                Else
                    TextBox2.Text = ""
                End If

                If Not IsDBNull(rst67.Fields("url_user").Value) Then
                    If rst67.Fields("url_user").Value.ToString <> "" Then
                        TextBox4.Text = rst67.Fields("url_user").Value.ToString
                    Else
                        TextBox4.Text = ""
                    End If
                Else
                    TextBox4.Text = ""
                End If

                If Not IsDBNull(rst67.Fields("url_pass").Value) Then
                    If rst67.Fields("url_pass").Value.ToString <> "" Then
                        TextBox3.Text = rst67.Fields("url_pass").Value.ToString
                    Else
                        TextBox3.Text = ""
                    End If
                Else
                    TextBox3.Text = ""
                End If


            Else
                ' No row for this zone: blank every field so a new zone starts from empty values.
                TextBox1.Text = ""
                CheckBox1.Checked = "False"
                TextBox2.Text = ""
                TextBox4.Text = ""
                TextBox3.Text = ""


            End If
            ' Closed on both branches so the next method can reopen rst67.
            rst67.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Description filter: letters and digits are kept and upper-cased, control keys and spaces
    ''' pass, and symbols such as + or $ fall to the final branch and are rejected.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        If (Char.IsLetterOrDigit(e.KeyChar)) Then    'permite todas las letras y numeros
            e.Handled = False
            ' Upper-casing the key itself means the stored description is upper case without a
            ' later conversion.
            If Char.IsLower(e.KeyChar) = True Then      'convierte todo a mayusculas
                e.KeyChar = UCase(e.KeyChar)
            End If
        ElseIf (Char.IsControl(e.KeyChar)) Then    'borrar y borrar hacia atras
            e.Handled = False
        ElseIf (Char.IsSeparator(e.KeyChar)) Then        'espacios
            e.Handled = False
        ElseIf (Char.IsPunctuation(e.KeyChar)) Then    'puntuaciones
            If e.Handled = Not e.KeyChar = CType("'", Char) Then    'rechaza la comilla simple
                e.Handled = True
            ElseIf e.Handled = Not e.KeyChar = CType("""", Char) Then    'rechaza la comilla doble
                e.Handled = True
            Else    'recoge las demas puntuaciones
                e.Handled = False
            End If
        Else
            e.Handled = True    '-.,* etc...
        End If
    End Sub

    ''' <summary>
    ''' TextBox2 holds url_cam; same key filter as the description box but without upper-casing, so
    ''' URL case is preserved.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        If (Char.IsLetterOrDigit(e.KeyChar)) Then    'permite todas las letras y numeros
            e.Handled = False
        ElseIf (Char.IsControl(e.KeyChar)) Then    'borrar y borrar hacia atras
            e.Handled = False
        ElseIf (Char.IsSeparator(e.KeyChar)) Then        'espacios
            e.Handled = False
        ElseIf (Char.IsPunctuation(e.KeyChar)) Then    'puntuaciones
            If e.Handled = Not e.KeyChar = CType("'", Char) Then    'rechaza la comilla simple
                e.Handled = True
            ElseIf e.Handled = Not e.KeyChar = CType("""", Char) Then    'rechaza la comilla doble
                e.Handled = True
            Else    'recoge las demas puntuaciones
                e.Handled = False
            End If
        Else
            e.Handled = True    '-.,* etc...
        End If
    End Sub

    ''' <summary>
    ''' TextBox3 holds url_pass; same filter as TextBox2, keeping case as typed.
    ''' </summary>
    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        If (Char.IsLetterOrDigit(e.KeyChar)) Then    'permite todas las letras y numeros
            e.Handled = False
        ElseIf (Char.IsControl(e.KeyChar)) Then    'borrar y borrar hacia atras
            e.Handled = False
        ElseIf (Char.IsSeparator(e.KeyChar)) Then        'espacios
            e.Handled = False
        ElseIf (Char.IsPunctuation(e.KeyChar)) Then    'puntuaciones
            If e.Handled = Not e.KeyChar = CType("'", Char) Then    'rechaza la comilla simple
                e.Handled = True
            ElseIf e.Handled = Not e.KeyChar = CType("""", Char) Then    'rechaza la comilla doble
                e.Handled = True
            Else    'recoge las demas puntuaciones
                e.Handled = False
            End If
        Else
            e.Handled = True    '-.,* etc...
        End If
    End Sub

    ''' <summary>
    ''' TextBox4 holds url_user; same filter as TextBox2, keeping case as typed.
    ''' </summary>
    Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress
        If (Char.IsLetterOrDigit(e.KeyChar)) Then    'permite todas las letras y numeros
            e.Handled = False
        ElseIf (Char.IsControl(e.KeyChar)) Then    'borrar y borrar hacia atras
            e.Handled = False
        ElseIf (Char.IsSeparator(e.KeyChar)) Then        'espacios
            e.Handled = False
        ElseIf (Char.IsPunctuation(e.KeyChar)) Then    'puntuaciones
            If e.Handled = Not e.KeyChar = CType("'", Char) Then    'rechaza la comilla simple
                e.Handled = True
            ElseIf e.Handled = Not e.KeyChar = CType("""", Char) Then    'rechaza la comilla doble
                e.Handled = True
            Else    'recoge las demas puntuaciones
                e.Handled = False
            End If
        Else
            e.Handled = True    '-.,* etc...
        End If
    End Sub

    Private Sub SalirToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Deletes the zone named in the combo for this account and partition after a Yes/No
    ''' confirmation, then records the deletion in the audit history.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            If ComboBox1.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter the Zone to Delete")
                Else
                    MsgBox("ingrese la Zona a Eliminar")
                End If
            Else
                Dim opcion As String
                If idioma = "English" Then
                    opcion = MsgBox("Want to Delete the Zone", vbYesNo, "Delete Zone")
                Else
                    opcion = MsgBox("Desea Eliminar la Zona", vbYesNo, "Borrar Zona")
                End If
                If opcion = vbYes Then
                    ' The delete matches on account, zone and partition together, so the same zone
                    ' code under other partitions is untouched.
                    dbs.Execute("delete from zonas where cuenta_mst = '" & sql_txt(cuenta_zn) & "' and zona = '" & sql_txt(ComboBox1.Text) & "' and num_part = '" & sql_txt(num_part_zn) & "'")
                    If idioma = "English" Then
                        ' The audit entry carries the account, partition, a change category, the
                        ' action with the zone code, a time and operator string, and the two
                        ' Frmmon labels; Label4 holds the operator index that Load looks up.
                        hist_aud(cuenta_zn, num_part_zn, "CONFIGURATION CHANGE", "DELETE ZONE " & ComboBox1.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    Else
                        hist_aud(cuenta_zn, num_part_zn, "CAMBIO CONFIGURACION", "ELIMINA ZONA " & ComboBox1.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    End If
                End If
                ' Runs whether the answer was Yes or No, so the list is refreshed either way.
                item_zonas()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' F2 saves through the same handler as Button1 and Escape closes the form; for keys typed
    ''' inside child controls this fires only when the form's KeyPreview is on.
    ''' </summary>
    Private Sub frm_zonas_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F2 Then 'Guarda si está presionada la tecla F2
            Button1_Click(Button1, Nothing)
        End If
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub


    ''' <summary>
    ''' Saves the zone as an upsert: both the zone code and the description are required, then an
    ''' existing row for this account, partition and zone is updated, otherwise a new row is
    ''' inserted, and either action is logged.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try

            If ComboBox1.Text = "" Or TextBox1.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Complete the Required Information to Create the Zone")
                Else
                    MsgBox("Complete los Datos Requeridos para Crear la Zona")
                End If
            Else
                ' Used only to test whether the row exists; the write itself goes through
                ' dbs.Execute.
                rst67.Open("select * from zonas where cuenta_mst = '" & sql_txt(cuenta_zn) & "' and num_part = '" & sql_txt(num_part_zn) & "' and zona = '" & sql_txt(ComboBox1.Text) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If Not rst67.EOF Then
                    ' The zone code and keys are not updated, only the description, inactive flag
                    ' and URL fields.
                    dbs.Execute("update zonas set descripcion = '" & sql_txt(TextBox1.Text) & "', inactiva = '" & CheckBox1.Checked.ToString & "', url_cam = '" & sql_txt(TextBox2.Text) & "', url_user = '" & sql_txt(TextBox4.Text) & "', url_pass = '" & sql_txt(TextBox3.Text) & "' where cuenta_mst = '" & sql_txt(cuenta_zn) & "' and num_part = '" & sql_txt(num_part_zn) & "' and zona = '" & sql_txt(ComboBox1.Text) & "'")
                    If idioma = "English" Then
                        hist_aud(cuenta_zn, num_part_zn, "CONFIGURATION CHANGE", "MODIFY ZONE " & ComboBox1.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    Else
                        hist_aud(cuenta_zn, num_part_zn, "CAMBIO CONFIGURACION", "MODIFICA ZONA " & ComboBox1.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    End If
                Else
                    ' New rows also copy the partition and account name shown on frm_client (its
                    ' TextBox4 and TextBox1), so that form's fields must hold this account's
                    ' values.
                    dbs.Execute("insert into zonas (cuenta_mst,zona,num_part,particion,nom_cuenta,descripcion,inactiva,url_cam,url_user,url_pass) values ('" & sql_txt(cuenta_zn) & "','" & sql_txt(ComboBox1.Text) & "','" & sql_txt(num_part_zn) & "','" & sql_txt(frm_client.TextBox4.Text) & "','" & sql_txt(frm_client.TextBox1.Text) & "','" & sql_txt(TextBox1.Text) & "','" & CheckBox1.Checked.ToString & "','" & sql_txt(TextBox2.Text) & "','" & sql_txt(TextBox4.Text) & "','" & sql_txt(TextBox3.Text) & "')")
                    If idioma = "English" Then
                        hist_aud(cuenta_zn, num_part_zn, "CONFIGURATION CHANGE", "ADD ZONE " & ComboBox1.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    Else
                        hist_aud(cuenta_zn, num_part_zn, "CAMBIO CONFIGURACION", "AGREGA ZONA " & ComboBox1.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    End If
                End If
                ' Closed before item_zonas and the selection handler, both of which reopen rst67.
                rst67.Close()
                item_zonas()
                ' Reloads the fields from the row just saved, so the form shows what the database
                ' now holds.
                ComboBox1_SelectedIndexChanged(ComboBox1, Nothing)
                ComboBox1.Focus()
            End If
        Catch ex As Exception
            ' State above zero means the recordset is still open; closing it lets later methods
            ' reopen the shared recordset after a failed save.
            If rst67.State > 0 Then
                rst67.Close()
            End If
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Applies the language text, clears the edit fields, enables the inactive check box only for
    ''' operators allowed to change it, shows the partition and the frm_client partition, and fills
    ''' the zone list.
    ''' </summary>
    Private Sub frm_zonas_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            lengua.lgj_frm_zonas()
            ComboBox1.Text = ""
            TextBox1.Text = ""
            TextBox2.Text = ""
            CheckBox1.Checked = "False"
            ' A local recordset, so this lookup does not disturb rst67.
            Dim rst37 As New ADODB.Recordset
            rst37.Open("select indice,h from operador where indice = '" & sql_txt(Frmmon.Label4.Text) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If Not rst37.EOF Then
                ' The operator's h column must read exactly True to enable the check box; if no
                ' operator row matches, the check box keeps its designer setting.
                If rst37.Fields("h").Value.ToString = "True" Then
                    CheckBox1.Enabled = True
                Else
                    CheckBox1.Enabled = False
                End If
            End If
            rst37.Close()
            rst37 = Nothing
            ' num_part_zn was set by cargar_zonas, which is why that call must precede showing the
            ' form.
            Label1.Text = num_part_zn
            Label2.Text = frm_client.TextBox4.Text
            item_zonas()

        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Every change to the description, typed or assigned by code such as the selection handler, is
    ''' passed through valida_textbox.
    ''' </summary>
    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        TextBox1.Text = valida_textbox(TextBox1.Text)
    End Sub

    ''' <summary>
    ''' Copies all zones of a source account and partition into the current ones, which must have no
    ''' zones yet; if an insert fails partway, the rows already copied are deleted so the partition
    ''' returns to empty.
    ''' </summary>
    Private Sub CopiarUsuariosToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopiarUsuariosToolStripMenuItem.Click
        Dim rst54 As New ADODB.Recordset
        Dim rst55 As New ADODB.Recordset
        ' True only while the insert loop runs, so the Catch rolls back just when rows may have
        ' been inserted; errors from item_zonas or later steps leave the copy in place.
        Dim copia_inicio As Boolean = False
        Try
            ' Copying is allowed only into a partition with no zones yet.
            rst54.Open("select * from zonas where cuenta_mst = '" & sql_txt(cuenta_zn) & "' and num_part = '" & sql_txt(num_part_zn) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' Any existing zone blocks the copy; the recordset is closed before the early exit.
            If Not rst54.EOF Then
                If idioma = "English" Then
                    MsgBox("Already Exists Records", MsgBoxStyle.Critical, "Error")
                Else
                    MsgBox("Ya Existen Zonas en esta Partición", MsgBoxStyle.Critical, "Error")
                End If
                rst54.Close()
                rst54 = Nothing
                Exit Sub
            End If
            Dim cuenta_cp As String
            If idioma = "English" Then
                ' Both inputs are upper-cased, and only their length is checked: a 4-character
                ' account such as AB12 passes.
                cuenta_cp = UCase(InputBox("Enter Account Number", "Enter Account"))
            Else
                cuenta_cp = UCase(InputBox("Ingrese el número de Cuenta", "Ingrese Cuenta"))
            End If
            If cuenta_cp = "" Then
                If idioma = "English" Then
                    MsgBox("Enter Acount Number to be Copy", MsgBoxStyle.Critical, "Error")
                Else
                    MsgBox("Debe Ingresar el número de Cuenta a Copiar", MsgBoxStyle.Critical, "Error")
                End If
            Else
                If Strings.Len(cuenta_cp) <> 4 Then
                    If idioma = "English" Then
                        MsgBox("Account Number must have 4 Digits", MsgBoxStyle.Critical, "Error")
                    Else
                        MsgBox("El Número de Cuenta debe tener 4 Digitos", MsgBoxStyle.Critical, "Error")
                    End If
                Else
                    Dim particion_cp As String
                    If idioma = "English" Then
                        particion_cp = UCase(InputBox("Enter Partition Number", "Enter Partition"))
                    Else
                        particion_cp = UCase(InputBox("Ingrese el Número de Partición", "Ingrese Partición"))
                    End If
                    If particion_cp = "" Then
                        If idioma = "English" Then
                            MsgBox("Enter Partition Numer to be Copy", MsgBoxStyle.Critical, "Error")
                        Else
                            MsgBox("Debe Ingresar el Número de Partición a Copiar", MsgBoxStyle.Critical, "Error")
                        End If
                    Else
                        If Strings.Len(particion_cp) <> 3 Then
                            If idioma = "English" Then
                                MsgBox("Partition Number must have 3 Digits", MsgBoxStyle.Critical, "Error")
                            Else
                                MsgBox("El Número de Partición debe tener 3 Digitos", MsgBoxStyle.Critical, "Error")
                            End If
                        Else
                            ' If the source equals the current account and partition, this returns
                            ' no rows because the target was checked empty, and the copy reports
                            ' success without inserting anything.
                            rst55.Open("select * from zonas where cuenta_mst = '" & sql_txt(cuenta_cp) & "' and num_part = '" & sql_txt(particion_cp) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            ' Set after the source opens, so a failure to open it triggers no
                            ' rollback delete.
                            copia_inicio = True
                            Do While Not rst55.EOF
                                ' Defaults applied when a source field is null or empty: inactive
                                ' becomes False and each URL becomes empty text.
                                Dim inactiva_usr_cp As String = "False"
                                If Not IsDBNull(rst55.Fields("inactiva").Value) Then
                                    If rst55.Fields("inactiva").Value.ToString <> "" Then
                                        inactiva_usr_cp = rst55.Fields("inactiva").Value.ToString
                                    End If
                                End If
                                Dim url_cam_cp As String = ""
                                If Not IsDBNull(rst55.Fields("url_cam").Value) Then
                                    If rst55.Fields("url_cam").Value.ToString <> "" Then
                                        url_cam_cp = rst55.Fields("url_cam").Value.ToString
                                    End If
                                End If
                                Dim url_user_cp As String = ""
                                If Not IsDBNull(rst55.Fields("url_user").Value) Then
                                    If rst55.Fields("url_user").Value.ToString <> "" Then
                                        url_user_cp = rst55.Fields("url_user").Value.ToString
                                    End If
                                End If
                                Dim url_pass_cp As String = ""
                                If Not IsDBNull(rst55.Fields("url_pass").Value) Then
                                    If rst55.Fields("url_pass").Value.ToString <> "" Then
                                        url_pass_cp = rst55.Fields("url_pass").Value.ToString
                                    End If
                                End If

                                ' Rows are inserted one at a time. If one insert fails, the Catch
                                ' deletes the rows already inserted and shows the error.
                                ' Null zona or descripcion values become empty text
                                ' through ToString.
                                dbs.Execute("insert into zonas (cuenta_mst,zona,num_part,particion,nom_cuenta,descripcion,inactiva,url_cam,url_user,url_pass) values ('" & sql_txt(cuenta_zn) & "','" & sql_txt(rst55.Fields("zona").Value.ToString) & "','" & sql_txt(num_part_zn) & "','" & sql_txt(frm_client.TextBox4.Text) & "','" & sql_txt(frm_client.TextBox1.Text) & "','" & sql_txt(rst55.Fields("descripcion").Value.ToString) & "','" & sql_txt(inactiva_usr_cp) & "','" & sql_txt(url_cam_cp) & "','" & sql_txt(url_user_cp) & "','" & sql_txt(url_pass_cp) & "')")
                                rst55.MoveNext()
                            Loop
                            rst55.Close()
                            rst55 = Nothing
                            ' Cleared once the loop ends, so later failures no longer delete the
                            ' copied rows.
                            copia_inicio = False
                            item_zonas()
                            If idioma = "English" Then
                                MsgBox("Copied Zones", MsgBoxStyle.Exclamation, "Copied")
                            Else
                                MsgBox("Zonas Copiadas", MsgBoxStyle.Exclamation, "Copiado")
                            End If
                        End If
                    End If
                End If
            End If
            ' Reached by every validation path as well as by success, so rst54 is closed however
            ' the nested checks end.
            rst54.Close()
            rst54 = Nothing

        Catch ex As Exception
            If copia_inicio Then
                ' The partition had no zones when the copy started, so deleting its zones
                ' removes only the rows this copy inserted.
                Try
                    ' The rollback uses its own parameterized command, so it works whether or not
                    ' the recordsets are still open.
                    Dim cmd_cp As New ADODB.Command
                    cmd_cp.ActiveConnection = dbs
                    cmd_cp.CommandText = "delete from zonas where cuenta_mst = ? and num_part = ?"
                    ' Size is kept at least 1, since Len of an empty or Nothing value is 0, and If
                    ' substitutes empty text for Nothing.
                    cmd_cp.Parameters.Append(cmd_cp.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(cuenta_zn)), If(cuenta_zn, "")))
                    cmd_cp.Parameters.Append(cmd_cp.CreateParameter("num_part", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(num_part_zn)), If(num_part_zn, "")))
                    cmd_cp.Execute()
                Catch ex_cp As Exception
                    ' A failed rollback is swallowed so the user still sees the original copy
                    ' error below.
                    Err.Clear()
                End Try
            End If
            ' Closes whichever recordsets are still open; rst55 is set to Nothing only after a
            ' completed loop.
            If rst55 IsNot Nothing AndAlso rst55.State > 0 Then
                rst55.Close()
            End If
            If rst54 IsNot Nothing AndAlso rst54.State > 0 Then
                rst54.Close()
            End If
            rst54 = Nothing
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the schedule dialog for zones, modally, once both a zone code and a description are
    ''' filled in; any error here is cleared without a message.
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        Try
            If ComboBox1.Text = "" Or TextBox1.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Complete the Required Information to Create the Zone")
                Else
                    MsgBox("Complete los Datos Requeridos para Crear la Zona")
                End If
            Else
                frm_aplicar_horarios.cargar_evento("zonas")
                frm_aplicar_horarios.TopLevel = True
                frm_aplicar_horarios.ShowDialog()
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
End Class

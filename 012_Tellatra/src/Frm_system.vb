''' <summary>
''' A form that keeps the "sistemas" rows of one account: it lists them, adds a new one or renames a
''' chosen one, deletes one once no "dispositivos" row points at it, and opens frm_device for a
''' chosen row. The account and client arrive through carga_cliente_device and are kept in Label2
''' and Label4. Every query and insert reads those labels, so they must be set before Load fills the
''' list. id_system carries the chosen row's id from the Edit menu to Button1 and is reset to 0
''' after each save or delete. On closing, the account is handed back to frm_equipos.carga_cb1.
''' </summary>
Public Class Frm_system

    ''' <summary>
    ''' Account given by the caller, passed on to frm_device and to frm_equipos when the form
    ''' closes.
    ''' </summary>
    Dim cuenta_device As String = ""
    Dim cliente_device As String = ""
    ''' <summary>
    ''' 0 means Button1 adds a new row; any positive value is the id of the row being renamed, taken
    ''' from the list's id subitem by the Edit menu choice.
    ''' </summary>
    Dim id_system As Double = 0
    Dim lengua As New lenguaje

    Private Sub DispositivosToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Sets both the fields and the labels, because the SQL reads the labels while the device and
    ''' close handlers read the fields.
    ''' </summary>
    Friend Sub carga_cliente_device(ByVal cliente As String, ByVal cuenta As String)
        cuenta_device = cuenta
        cliente_device = cliente
        Label2.Text = cuenta
        Label4.Text = cliente

    End Sub

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal, e.g. A'B becomes
    ''' A''B.
    ''' </summary>
    Private Function texto_sql(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

        TextBox1.Text = valida_textbox(TextBox1.Text)
    End Sub

    ''' <summary>
    ''' Lets letters, digits, control keys and separators through and turns lower-case letters to
    ''' upper case. Punctuation other than quotes is let through too. Symbols such as + or $ fall to
    ''' the final Else and are dropped.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then '// Los dígitos u las letras
            e.Handled = False
            If Char.IsLower(e.KeyChar) Then '// Pasar la letra a mayúscula
                e.KeyChar = UCase(e.KeyChar)
            End If
        ElseIf Char.IsControl(e.KeyChar) Then '// Las teclas de borrado, control, etc
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then '// Comillas y apóstrofes
            ' Handled is still False here, so this test is true only when the key is an
            ' apostrophe, which is then dropped. The next test does the same for a double quote.
            If e.Handled = Not e.KeyChar = "'" Then
                e.Handled = True
                Exit Sub
            End If
            If e.Handled = Not e.KeyChar = """" Then '// Y también las segundas comillas
                e.Handled = True
                Exit Sub
            End If
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Try

            ' An empty name only shows a message and changes nothing.
            If TextBox1.Text <> "" Then  'Texto
                ' -- Modificar
                If id_system > 0 Then

                    ' Renaming writes the new name over the row with no duplicate check. The id
                    ' goes into the SQL unquoted, as a number.
                    dbs_reg_equipos.Execute("update sistemas set equipo = '" & texto_sql(TextBox1.Text) & "' where id = " & id_system)
                Else

                    Dim rst As ADODB.Recordset = New ADODB.Recordset
                    ' Looks for the name across the whole table, not only this account's rows, so
                    ' a name used under another account also blocks the insert.
                    rst.Open("select equipo from sistemas where equipo = '" & texto_sql(TextBox1.Text) & "'", dbs_reg_equipos, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst.EOF Then
                        If idioma = "English" Then
                            MsgBox("System Already Exists", MsgBoxStyle.Exclamation)
                        Else
                            MsgBox("El Sistema Ya Existe", MsgBoxStyle.Exclamation)
                        End If

                        ' DESTRUIMOS EL RECORDSET
                        If rst Is Nothing Then
                        Else
                            ' Closes the recordset before the early exit, since the cleanup
                            ' further down is skipped.
                            If rst.State > 0 Then rst.Close()
                            rst = Nothing
                        End If
                        Exit Sub
                    End If

                    ' DESTRUIMOS EL RECORDSET
                    If rst Is Nothing Then
                    Else
                        If rst.State > 0 Then rst.Close()
                        rst = Nothing
                    End If
                    ' A new row takes its account and client from the labels and starts with
                    ' estacion '0'.
                    dbs_reg_equipos.Execute("insert into sistemas (equipo, cuenta_mst, nom_cuenta,estacion) values ('" & texto_sql(TextBox1.Text) & "','" & texto_sql(Me.Label2.Text) & "','" & texto_sql(Me.Label4.Text) & "','0')")
                End If

                ' Genera Auditoria de Movimientos
                hist_aud(Label2.Text, "001", "EDITA / AGREGA REGISTRO", "EDITA / AGREGA SISTEMA - EQUIPOS", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                ' Actualizamos el LV
                actualiza_lv1()

                ' Clearing the id sends the next save back to the insert path.
                id_system = 0
                TextBox1.Text = ""
            Else
                If idioma = "English" Then
                    MsgBox("Enter System Name", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("Ingrese el Nombre del Sistema", MsgBoxStyle.Exclamation)
                End If

            End If

        Catch ex As Exception
            ' Any database or UI error is only shown. Steps already run, such as an executed
            ' update, are not rolled back.
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the list from scratch for the account in Label2. Subitem 1 of each row holds the
    ''' database id, and Edit, Devices and delete read it from there.
    ''' </summary>
    Private Sub actualiza_lv1()
        Dim rs As ADODB.Recordset
        Try
            ListView1.Items.Clear()
            rs = New ADODB.Recordset
            rs.Open("select cuenta_mst,equipo,id from sistemas where cuenta_mst = '" & texto_sql(Me.Label2.Text) & "'", dbs_reg_equipos, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While Not rs.EOF
                ' Add(1) creates the subitem with the text "1", and that text is replaced at once
                ' by the id.
                ListView1.Items.Add(rs.Fields("equipo").Value.ToString).SubItems.Add(1).Text = rs.Fields("id").Value.ToString
                rs.MoveNext()
            End While

            ' DESTRUIMOS EL RECORDSET
            If rs Is Nothing Then
            Else
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub SalirToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        Try
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The texts are set and the box is cleared before the list is filled from the labels set
    ''' earlier.
    ''' </summary>
    Private Sub Frm_system_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            lengua.lgj_frm_system_equ()
            TextBox1.Text = ""
            actualiza_lv1()

        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The menu is rebuilt on each right-click in the current language. ItemClicked matches the
    ''' clicked text against these same words, so the two sets must stay identical.
    ''' </summary>
    Private Sub ListView1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseClick
        Try
            If e.Button = Windows.Forms.MouseButtons.Right Then

                ContextMenuStrip1.Items.Clear()
                With ContextMenuStrip1.Items
                    If idioma = "English" Then
                        .Add("Edit")
                        .Add("Devices")
                    Else
                        .Add("Editar")
                        .Add("Dispositivos")
                    End If

                End With
                ContextMenuStrip1.Show(ListView1, e.Location)

            End If

        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub ContextMenuStrip1_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ContextMenuStrip1.ItemClicked
        Try
            If ListView1.Items.Count > 0 Then
                ' The check uses SelectedItems, but the actions below read FocusedItem.
                If ListView1.SelectedItems.Count > 0 Then

                    Dim edit As String = ""
                    Dim dvc As String = ""
                    If idioma = "English" Then
                        edit = "Edit"
                        dvc = "Devices"
                    Else
                        edit = "Editar"
                        dvc = "Dispositivos"
                    End If

                    Dim p As String = e.ClickedItem.Text.ToString

                    If p = edit Then
                        ' The id text is converted to Double, so the next Button1 click renames
                        ' this row instead of adding one.
                        id_system = ListView1.FocusedItem.SubItems.Item(1).Text
                        TextBox1.Text = ListView1.FocusedItem.Text
                    ElseIf p = dvc Then

                        ' Passes the system name, its id, the account and the client, then shows
                        ' the device form modally. This form waits until it closes.
                        frm_device.carga_device(ListView1.FocusedItem.Text, ListView1.FocusedItem.SubItems.Item(1).Text, cuenta_device, cliente_device)
                        frm_device.TopLevel = True
                        frm_device.ShowDialog()

                    End If
                Else
                    If idioma = "English" Then
                        MsgBox("Select a Item", MsgBoxStyle.Exclamation)
                    Else
                        MsgBox("Elija un Registro", MsgBoxStyle.Exclamation)
                    End If

                End If
            Else
                If idioma = "English" Then
                    MsgBox("Not Items Exist", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("No Existen Registros", MsgBoxStyle.Exclamation)
                End If

            End If

        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then

                    Dim rs As ADODB.Recordset
                    rs = New ADODB.Recordset
                    ' The id is compared as a quoted string against id_sistema. Any matching
                    ' device row blocks the delete.
                    rs.Open("select id_sistema from dispositivos where id_sistema = '" & texto_sql(ListView1.FocusedItem.SubItems.Item(1).Text) & "'", dbs_reg_equipos, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    If Not rs.EOF Then
                        If idioma = "English" Then
                            MsgBox("You must first remove devices included in this system", MsgBoxStyle.Exclamation)
                        Else
                            MsgBox("Primero Elimine los Dispositivos de este Sistema", MsgBoxStyle.Exclamation)
                        End If

                        If rs Is Nothing Then
                        Else
                            If rs.State > 0 Then rs.Close()
                            rs = Nothing
                        End If
                        Exit Sub
                    End If

                    If rs Is Nothing Then
                    Else
                        If rs.State > 0 Then rs.Close()
                        rs = Nothing
                    End If

                    Dim pto As String = ""
                    If idioma = "English" Then
                        ' MsgBox returns MsgBoxResult, where Yes is 6. It is stored as the string
                        ' "6" and compared numerically below.
                        pto = CInt(MsgBox("Delete System??", MsgBoxStyle.YesNo))
                    Else
                        pto = CInt(MsgBox("Desea Borrar el Sistema??", MsgBoxStyle.YesNo))
                    End If

                    If pto = 6 Then
                        ' Deletes by the focused row's id only after the device check and the
                        ' user's Yes.
                        dbs_reg_equipos.Execute("delete from sistemas where id = " & ListView1.FocusedItem.SubItems.Item(1).Text)

                        ' Genera Auditoria de Movimientos
                        hist_aud(Label2.Text, "001", "ELIMINA REGISTRO", "ELIMINA SISTEMA - EQUIPOS", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                        ' Actualizamos el LV
                        actualiza_lv1()
                        ' Resets the edit state so a rename started before the delete cannot
                        ' target the removed id.
                        id_system = 0
                        TextBox1.Text = ""
                    End If
                Else
                    If idioma = "English" Then
                        MsgBox("Select a Item", MsgBoxStyle.Exclamation)
                    Else
                        MsgBox("Elija un Registro", MsgBoxStyle.Exclamation)
                    End If

                End If
            Else
                If idioma = "English" Then
                    MsgBox("Not Items Exist", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("No Existen Registros", MsgBoxStyle.Exclamation)
                End If

            End If

        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Frm_system_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed

    End Sub

    Private Sub Frm_system_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            ' Runs on every close, including the Salir menu item, and gives the account back to
            ' frm_equipos.
            frm_equipos.carga_cb1(cuenta_device)

        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

End Class

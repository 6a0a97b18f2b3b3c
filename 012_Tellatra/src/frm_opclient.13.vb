' Runs a client operations form backed by ADO recordsets. On load it enables or disables controls
' from flags in the operator's row of the operador table, opens the shared rst_clientes and
' rst_particiones recordsets, and fills the combo boxes and list views. The radio buttons choose a
' report or list, and Button4 calls the matching routine. The lookup, search and partition
' handlers all reuse the recordsets opened in Load: they Requery them, then set Filter or call
' Find, and clear Filter afterwards. Load must therefore have run before any of those handlers.
Imports ADODB
Imports System.Windows.Forms.ListViewItem

Partial Public Class frm_opclient
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Load calls its lgj_frm_opclient before doing anything else.
    ''' </summary>
    Dim lengua As New lenguaje
    
    ''' <summary>
    ''' WithEvents is what lets the Handles clauses below attach handlers to these controls.
    ''' </summary>
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents ListView2 As System.Windows.Forms.ListView
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton9 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton8 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton7 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton6 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton5 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton4 As System.Windows.Forms.RadioButton
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents ListView3 As System.Windows.Forms.ListView

    ''' <summary>
    ''' Lets letters, digits and control keys such as Backspace through and swallows everything
    ''' else, including spaces and punctuation.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) = True Then
            e.Handled = False


        ElseIf Char.IsControl(e.KeyChar) = True Then
            e.Handled = False

        Else
            e.Handled = True

        End If

    End Sub


    ''' <summary>
    ''' Pressing Enter runs the same handler as clicking Button2, passing the key event through as
    ''' the event arguments.
    ''' </summary>
    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        If e.KeyCode = Keys.Enter Then

            Button2_Click(sender, e)

        End If

    End Sub

    ''' <summary>
    ''' Uses the same letter, digit and control-key rule as TextBox1.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) = True Then
            e.Handled = False


        ElseIf Char.IsControl(e.KeyChar) = True Then
            e.Handled = False

        Else
            e.Handled = True

        End If

    End Sub
    ''' <summary>
    ''' Pressing Enter runs the account lookup in Button3_Click, so no click is needed.
    ''' </summary>
    Private Sub TextBox3_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox3.KeyDown
        If e.KeyCode = Keys.Enter Then

            Button3_Click(sender, e)

        End If
    End Sub

    ''' <summary>
    ''' Only letters, digits and control keys reach the account text that Button3_Click puts into
    ''' the Find expression.
    ''' </summary>
    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) = True Then
            e.Handled = False


        ElseIf Char.IsControl(e.KeyChar) = True Then
            e.Handled = False

        Else
            e.Handled = True

        End If

    End Sub

    ''' <summary>
    ''' Looks up a client by exact account and shows it in ComboBox2 as "nombre - cuenta", the same
    ''' format TabPage3_Click uses for the list items. An empty box does nothing.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        If Not TextBox3.Text = "" Then
            ' Requery puts the cursor back on the first row, so Find searches the whole table
            ' rather than starting from wherever an earlier search stopped.
            rst_clientes.Requery()
            rst_clientes.Find("cuenta = '" + TextBox3.Text & "'")
            ' When no row matches, Find leaves the recordset at EOF, and the combo text is
            ' cleared.
            If Not rst_clientes.EOF Then
                ComboBox2.Text = rst_clientes.Fields("nombre").Value.ToString & " - " & rst_clientes.Fields("cuenta").Value.ToString
            Else
                ComboBox2.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enables the client and partition selectors used by the report branch of Button4. Unlike
    ''' RadioButton2 and RadioButton3, it keeps the current ComboBox2 text and ListView2 items.
    ''' </summary>
    Private Sub RadioButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton1.Click
        If RadioButton1.Checked = True Then

            CheckBox1.Enabled = True
            CheckBox2.Enabled = True
            CheckBox3.Enabled = True
            CheckBox4.Enabled = True
            TextBox3.Enabled = True
            TextBox3.Text = ""

            ComboBox1.Enabled = True

            ListView2.Enabled = True

        End If
    End Sub

    ''' <summary>
    ''' For the client list, the per-client selectors are disabled and cleared, so no earlier
    ''' selection is left on screen.
    ''' </summary>
    Private Sub RadioButton2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton2.Click
        If RadioButton2.Checked = True Then

            CheckBox1.Enabled = False
            CheckBox2.Enabled = False
            CheckBox3.Enabled = False
            CheckBox4.Enabled = False
            TextBox3.Text = ""
            TextBox3.Enabled = False
            ComboBox2.Text = ""
            ListView2.Items.Clear()
            ListView2.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same reset as RadioButton2, for the client label option.
    ''' </summary>
    Private Sub RadioButton3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton3.Click
        If RadioButton3.Checked = True Then

            CheckBox1.Enabled = False
            CheckBox2.Enabled = False
            CheckBox3.Enabled = False
            CheckBox4.Enabled = False
            TextBox3.Text = ""
            TextBox3.Enabled = False
            ComboBox2.Text = ""
            ListView2.Items.Clear()
            ListView2.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds ComboBox2 from the clients and ComboBox1 from rst9. Load also calls it directly so
    ''' the lists are filled at startup.
    ''' </summary>
    Private Sub TabPage3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabPage3.Click
        Try
            ListView2.Items.Clear()
            ComboBox1.Items.Clear()
            ComboBox2.Items.Clear()

            ' The blank first entry lets the user choose "none". Button4 treats an empty combo as
            ' no filter.
            ComboBox1.Items.Add("")
            ComboBox2.Items.Add("")


            ' Requery refreshes the rows and rewinds the cursor, so the loop reads every client
            ' even after earlier Find calls.
            rst_clientes.Requery()
            While rst_clientes.EOF = False

                ' Rows whose nombre is null or empty are skipped, so there are no blank entries
                ' apart from the deliberate first one.
                If IsDBNull(rst_clientes.Fields("nombre").Value) = False Then
                    If Not rst_clientes.Fields("nombre").Value.ToString = "" Then
                        ComboBox2.Items.Add(rst_clientes.Fields("nombre").Value.ToString & " - " &
                                            rst_clientes.Fields("cuenta").Value.ToString)
                    End If
                End If
                rst_clientes.MoveNext()
            End While


            rst9.Requery()
            While rst9.EOF = False
                If IsDBNull(rst9.Fields("nombre").Value) = False Then
                    If Not rst9.Fields("nombre").Value.ToString = "" Then
                        ComboBox1.Items.Add(rst9.Fields("nombre").Value.ToString)
                    End If
                End If
                rst9.MoveNext()
            End While


        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Initialises the form. The order matters: recordsets are created, controls are reset,
    ''' ListView3 is filled, the shared recordsets are opened, operator flags are applied, then
    ''' act_lv1 and the combo fill run. An exception at any step goes to the Catch, and the later
    ''' steps are skipped.
    ''' </summary>
    Private Sub frm_opclient_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lengua.lgj_frm_opclient()
        Try

            ' Both recordsets are created new here and stay open for the form's handlers. Other
            ' methods only Requery them, Filter them or call Find on them.
            rst_clientes = New ADODB.Recordset
            rst_particiones = New ADODB.Recordset

            TextBox1.Text = ""

            TextBox2.Text = ""

            TextBox3.Text = ""

            ComboBox1.Text = ""

            ListView1.Items.Clear()


            RadioButton1.Checked = False

            RadioButton2.Checked = False

            RadioButton3.Checked = False

            CheckBox1.Checked = False

            CheckBox2.Checked = False

            CheckBox3.Checked = False

            CheckBox4.Checked = False

            CheckBox5.Checked = False
            ' GroupBox4 starts visible with RadioButton11 checked, matching the state
            ' RadioButton11_Click sets.
            GroupBox4.Show()
            GroupBox5.Hide()
            RadioButton11.Checked = True
            RadioButton10.Checked = False


            ' carga_lv opens its own read-only recordset, so it does not depend on the shared ones
            ' opened below.
            carga_lv()


            ComboBox2.Items.Add("")
            ComboBox1.Items.Add("")

            ' Dynamic, optimistic cursors are used because later handlers call Requery, Filter and
            ' Find on these recordsets.
            rst_particiones.Open("select * from particiones", dbs, CursorTypeEnum.adOpenDynamic, _
                                 LockTypeEnum.adLockOptimistic)
            rst_clientes.Open("select * from cliente", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            rst_opr_cli = New ADODB.Recordset
            ' Opened only to read the current operator's flags, and closed again once they have
            ' been applied.
            rst_opr_cli.Open("select indice,e,f,g from operador", dbs, CursorTypeEnum.adOpenDynamic, _
                             LockTypeEnum.adLockOptimistic)

            If Not rst_opr_cli.EOF Then

                ' The row is found by matching indice against the text of Frmmon.Label4. If
                ' nothing matches, Find leaves the cursor at EOF, reading Fields raises an error,
                ' and the Catch skips the rest of Load.
                rst_opr_cli.Find("indice like '" + Frmmon.Label4.Text + "'")
                ' Flags are compared as the strings "True" and "False". Any other value, including
                ' null (which reads as an empty string), leaves those controls as they were.
                If rst_opr_cli.Fields("e").Value.ToString = "False" Then
                    TextBox1.Enabled = False
                    Button1.Enabled = False
                ElseIf rst_opr_cli.Fields("e").Value.ToString = "True" Then
                    TextBox1.Enabled = True
                    Button1.Enabled = True
                End If
                ' The F flag controls whether ListView1 and GroupBox3 can be used.
                If rst_opr_cli.Fields("F").Value.ToString = "False" Then
                    ListView1.Enabled = False
                    GroupBox3.Enabled = False
                ElseIf rst_opr_cli.Fields("F").Value.ToString = "True" Then
                    ListView1.Enabled = True
                    GroupBox3.Enabled = True
                End If
                ' The g flag controls TextBox2 together with Button2, which TextBox2's Enter key
                ' also triggers.
                If rst_opr_cli.Fields("g").Value.ToString = "False" Then
                    TextBox2.Enabled = False
                    Button2.Enabled = False
                ElseIf rst_opr_cli.Fields("g").Value.ToString = "True" Then
                    TextBox2.Enabled = True
                    Button2.Enabled = True
                End If
            End If
            rst_opr_cli.Close()

            act_lv1()

            ' Called directly, rather than waiting for a tab click, so both combo boxes are filled
            ' when the form opens.
            TabPage3_Click(sender, e)

        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub
  
    ''' <summary>
    ''' Runs the action for the checked option. Select Case True picks the first checked radio
    ''' button in the order listed and ignores the rest.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Try
            Me.Cursor = Cursors.WaitCursor


            Select Case True
                Case RadioButton1.Checked
                    ' In RadioButton11 mode, the choice depends on the combos. A group alone
                    ' (ComboBox1 only) runs datos_grupo, a client alone runs datos_cliente, and
                    ' neither runs datos_sin. When both hold text, none of these branches runs.
                    If RadioButton11.Checked Then
                        If ComboBox2.Text = "" And Not ComboBox1.Text = "" Then

                            datos_grupo()

                        ElseIf ComboBox1.Text = "" And Not ComboBox2.Text = "" Then
                            datos_cliente()
                        ElseIf ComboBox1.Text = "" And ComboBox2.Text = "" Then
                            datos_sin()
                        End If
                    ElseIf RadioButton10.Checked Then
                        ' In RadioButton10 mode, datos_cliente always runs, whatever the combos
                        ' contain.
                        datos_cliente()
                    End If
                Case RadioButton2.Checked
                    list_clie()
                Case RadioButton3.Checked
                    etiq_cliente()
                Case RadioButton6.Checked
                    list_correo()
                Case RadioButton7.Checked
                    list_mensajes()
                Case RadioButton8.Checked
                    list_telegram()
                Case RadioButton9.Checked
                    list_panel()
            End Select

            ' The cursor is restored here on success and again in the Catch, so it does not stay
            ' on the wait cursor after an error.
            Me.Cursor = Cursors.Default

        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub SalirToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Lists the partitions of the chosen client in ListView2. The account is taken as the last
    ''' four characters of the combo text. For example, "ACME - 1234" gives a filter of cuenta_mst =
    ''' '1234'.
    ''' </summary>
    Private Sub ComboBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox2.SelectedIndexChanged
        Try

            ListView2.Items.Clear()
            rst_particiones.Requery()
            rst_particiones.Filter = "cuenta_mst = '" + Microsoft.VisualBasic.Right(ComboBox2.Text, 4) + "'"
            While Not rst_particiones.EOF
                ' Column one holds num_part and column two holds particion. The subitem's
                ' placeholder text is overwritten right away.
                ListView2.Items.Add(rst_particiones.Fields("num_part").Value.ToString).SubItems.Add(1).Text = _
                    rst_particiones.Fields("particion").Value.ToString()
                rst_particiones.MoveNext()
            End While

            ' Filter is cleared on both success and error, because the shared recordset would
            ' otherwise stay restricted for other handlers.
            rst_particiones.Filter = ""

        Catch ex As Exception
            rst_particiones.Filter = ""
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Starts a search for clients whose nombre or direccion contains the TextBox4 text, using the
    ''' asterisk wildcard of ADO Filter. The matching rows are handed to frm_dat_ev, which is shown
    ''' modally.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click

        Try

            If Not TextBox4.Text = "" Then

                If RadioButton4.Checked = True Or RadioButton5.Checked = True Then
                    ' Exactly one of the two options must be checked for either branch to run.
                    If RadioButton4.Checked = True And RadioButton5.Checked = False Then

                        rst_clientes.Requery()
                        rst_clientes.Filter = "nombre like '*" & TextBox4.Text & "*'"
                        If Not rst_clientes.EOF Then
                            ' busca_cli receives the filtered recordset before Filter is cleared,
                            ' so it sees only the matches.
                            frm_dat_ev.busca_cli(rst_clientes, 2)
                            rst_clientes.Filter = ""
                            frm_dat_ev.TopLevel = True
                            frm_dat_ev.ShowDialog()

                        End If

                        ' Filter is cleared again for the case where there are no matches, which
                        ' skips the block above.
                        rst_clientes.Filter = ""
                        Exit Sub

                    ElseIf RadioButton5.Checked = True And RadioButton4.Checked = False Then

                        rst_clientes.Requery()
                        rst_clientes.Filter = "direccion like '*" & TextBox4.Text & "*'"
                        If Not rst_clientes.EOF Then
                            frm_dat_ev.busca_cli(rst_clientes, 2)
                            rst_clientes.Filter = ""
                            frm_dat_ev.TopLevel = True
                            frm_dat_ev.ShowDialog()

                        End If

                        rst_clientes.Filter = ""
                        Exit Sub

                    End If

                ElseIf RadioButton4.Checked = False And RadioButton5.Checked = False Then
                    ' Messages are chosen by the idioma value, in English or Spanish.
                    If idioma = "English" Then
                        MsgBox("Should You Choose an option", MsgBoxStyle.Information, "Search")
                    Else
                        MsgBox("Debe Elegir Alguna Opción", MsgBoxStyle.Information, "Buscar")
                    End If

                    Exit Sub

                End If
            Else
                If idioma = "English" Then
                    MsgBox("Enter the Name or Address Reference", MsgBoxStyle.Information, "Client Search")
                Else
                    MsgBox("Ingrese el Nombre o Dirección de Referencia", MsgBoxStyle.Information, "Buscar Cliente")
                End If

                Exit Sub

            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Steps to the next client matching the TextBox4 text and selects that client's row in
    ''' ListView1. Each click continues from the current record.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Try


            If Not TextBox4.Text = "" Then
                If RadioButton4.Checked = True Or RadioButton5.Checked = True Then
                    If RadioButton4.Checked = True Then


                        ' Passing SkipRecords 1 makes Find start at the row after the current one,
                        ' so repeated clicks step through the matches instead of finding the same
                        ' row again.
                        rst_clientes.Find("nombre like '*" & TextBox4.Text & "*'", 1, SearchDirectionEnum.adSearchForward)
                        If Not rst_clientes.EOF Then
                            Dim myitem As ListViewItem
                            Dim codigo As String = rst_clientes.Fields("cuenta").Value.ToString
                            ' FindItemWithText matches items whose text begins with the account.
                            myitem = ListView1.FindItemWithText(codigo)
                            ' When the account has no row in ListView1, the recordset still moves
                            ' on but the selection stays the same.
                            If Not myitem Is Nothing Then
                                ListView1.Focus()

                                ' The item is focused, selected and scrolled into view. Because
                                ' ListView1 already has focus, the highlight shows.
                                ListView1.Items(myitem.Index).Focused = True

                                ListView1.Items(myitem.Index).Selected = True

                                ListView1.Items(myitem.Index).EnsureVisible()

                            End If
                            myitem = Nothing
                        Else
                            ' When the end is reached, the search controls go back to their
                            ' starting state, the same as Button7_Click sets. Unchecking
                            ' RadioButton4 here also stops the address block below from running on
                            ' the same click.
                            RadioButton4.Checked = False
                            RadioButton5.Checked = False
                            Button5.Enabled = True
                            Button6.Enabled = False
                            Button7.Enabled = False
                            If idioma = "English" Then
                                MsgBox("There are no More Records")
                            Else
                                MsgBox("Ya no Existen más Registros")
                            End If


                        End If


                    End If

                    ' This is a separate If rather than an ElseIf, so it runs after the name block
                    ' only while RadioButton5 is still checked.
                    If RadioButton5.Checked = True Then
                        rst_clientes.Find("direccion like '*" & TextBox4.Text & "*'", 1, SearchDirectionEnum.adSearchForward)

                        If Not rst_clientes.EOF Then
                            Dim myitem As ListViewItem
                            Dim codigo As String = rst_clientes.Fields("cuenta").Value.ToString
                            myitem = ListView1.FindItemWithText(codigo)
                            If Not myitem Is Nothing Then
                                ListView1.Focus()

                                ListView1.Items(myitem.Index).Focused = True

                                ListView1.Items(myitem.Index).Selected = True

                                ListView1.Items(myitem.Index).EnsureVisible()

                            End If
                            myitem = Nothing
                        Else
                            RadioButton4.Checked = False
                            RadioButton5.Checked = False
                            Button5.Enabled = True
                            Button6.Enabled = False
                            Button7.Enabled = False

                            If idioma = "English" Then
                                MsgBox("There are no More Records")
                            Else
                                MsgBox("Ya no Existen más Registros")
                            End If

                        End If

                    End If

                ElseIf RadioButton4.Checked = False And RadioButton5.Checked = False Then
                    If idioma = "English" Then
                        MsgBox("Should You Choose an option", MsgBoxStyle.Information, "Search")
                    Else
                        MsgBox("Debe Elegir Alguna Opción", MsgBoxStyle.Information, "Buscar")
                    End If

                    Exit Sub

                End If
            Else
                If idioma = "English" Then
                    MsgBox("Enter the Name or Address Reference", MsgBoxStyle.Information, "Client Search")
                Else
                    MsgBox("Ingrese el Nombre o Dirección de Referencia", MsgBoxStyle.Information, "Buscar Cliente")
                End If

                Exit Sub

            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Filters search input and converts lowercase letters to uppercase as they are typed. Control
    ''' keys and separators such as spaces pass through.
    ''' </summary>
    Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress


        If Char.IsLetterOrDigit(e.KeyChar) = True Then
            e.Handled = False
            If Char.IsLower(e.KeyChar) = True Then
                e.KeyChar = UCase(e.KeyChar)

            End If
        ElseIf Char.IsControl(e.KeyChar) = True Then
            e.Handled = False

        ElseIf Char.IsSeparator(e.KeyChar) = True Then
            e.Handled = False

        ElseIf Char.IsPunctuation(e.KeyChar) = True Then
            ' e.Handled is False when this runs, so a case matches when its expression is False.
            ' The apostrophe and the double quote are therefore blocked, and other punctuation
            ' passes. Both characters would end the quoted literal in the Filter and Find
            ' expressions built from this text.
            Select Case e.Handled
                Case Not e.KeyChar = "'"c
                    e.Handled = True

                Case Not e.KeyChar = Chr(34)
                    e.Handled = True
                Case Else
                    e.Handled = False
            End Select
        Else
            ' Characters in no category above, such as currency or math symbols, are swallowed.
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Fills ListView3 with every partition, sorted by nom_cuenta. The columns are account, account
    ''' name, partition number and partition. The recordset is opened read-only and closed when
    ''' done.
    ''' </summary>
    Private Sub carga_lv()
        Try
            ListView3.Items.Clear()


            Dim rst1 As New Recordset


            ' A private read-only recordset means this listing never moves the shared
            ' rst_particiones cursor or changes its Filter.
            rst1.Open("select num_part, particion, cuenta_mst, nom_cuenta from particiones " & _
                              "order by nom_cuenta asc", dbs, CursorTypeEnum.adOpenDynamic, _
                              LockTypeEnum.adLockReadOnly)

            While rst1.EOF = False

                With ListView3.Items.Add(rst1.Fields("cuenta_mst").Value.ToString)
                    .SubItems.Add(1).Text = rst1.Fields("nom_cuenta").Value.ToString
                    .SubItems.Add(2).Text = rst1.Fields("num_part").Value.ToString
                    .SubItems.Add(3).Text = rst1.Fields("particion").Value.ToString
                End With


                rst1.MoveNext()
            End While
            rst1.Close()
            rst1 = Nothing


        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)

        End Try
    End Sub


    ''' <summary>
    ''' Resets the search state: no option is checked, a new search via Button5 is possible, and the
    ''' step and reset buttons are disabled.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        RadioButton4.Checked = False
        RadioButton5.Checked = False
        Button5.Enabled = True
        Button6.Enabled = False
        Button7.Enabled = False
    End Sub

    Private Sub TextBox1_TextAlignChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.TextAlignChanged

    End Sub

    ''' <summary>
    ''' Each change is replaced by the result of valida_textbox on the new text. The same pattern is
    ''' used for the other three text boxes.
    ''' </summary>
    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        TextBox1.Text = valida_textbox(TextBox1.Text)

    End Sub

    Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged
        TextBox2.Text = valida_textbox(TextBox2.Text)
    End Sub

    Private Sub TextBox3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox3.TextChanged
        TextBox3.Text = valida_textbox(TextBox3.Text)

    End Sub


    Private Sub TextBox4_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox4.TextChanged
        TextBox4.Text = valida_textbox(TextBox4.Text)
    End Sub

    ''' <summary>
    ''' Shows GroupBox4 and hides GroupBox5. Button4 reads RadioButton11 to choose the combo-based
    ''' report branch.
    ''' </summary>
    Private Sub RadioButton11_Click(sender As Object, e As EventArgs) Handles RadioButton11.Click
        Try
            If Not GroupBox4.Visible Then
                GroupBox4.Show()
                GroupBox5.Hide()
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Switches to GroupBox5. In this mode Button4 always calls datos_cliente.
    ''' </summary>
    Private Sub RadioButton10_Click(sender As Object, e As EventArgs) Handles RadioButton10.Click
        Try
            If Not GroupBox5.Visible Then
                GroupBox5.Show()
                GroupBox4.Hide()
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
End Class

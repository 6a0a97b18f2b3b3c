' Handles the monitoring window's menus, buttons and list events. Menu items open configuration
' dialogs modally, then return focus to ListView1 and select its first row. Right-clicking a row
' builds a context menu from the operator's permission flags and from whether the row's account
' exists in cliente; the clicked item's caption is then matched against the same
' language-dependent captions to open the matching detail form. Queries go through
' abrir_parametrizado on the shared connection dbs. Two toggle panels set the shared filter
' variables (filtrar_evento/filtrar_n and omitir_evento/omitir_n), and opening either panel resets
' the other's state.
Imports ADODB

Partial Public Class Frmmon
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds an ADO Command on dbs and appends one input parameter per extra argument, in argument
    ''' order, so each ? in sql takes the matching value. It then opens the caller's recordset with
    ''' a dynamic cursor and the given lock type, and the caller is responsible for closing it.
    ''' </summary>
    Private Sub abrir_parametrizado(ByVal rst As ADODB.Recordset, ByVal sql As String, ByVal bloqueo As LockTypeEnum, ByVal ParamArray valores() As Object)
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As Object In valores
            ' Only Integer values become adInteger, and every other value, including a numeric
            ' string, is sent as adVarWChar with size 255. Parameters are unnamed, so binding is
            ' positional: for "cuenta_mst = ? and num_part = ?" the first value goes to cuenta_mst
            ' and the second to num_part.
            cmd.Parameters.Append(cmd.CreateParameter("", If(TypeOf valor Is Integer, DataTypeEnum.adInteger, DataTypeEnum.adVarWChar), ParameterDirectionEnum.adParamInput, 255, valor))
        Next
        rst.Open(cmd, , CursorTypeEnum.adOpenDynamic, bloqueo)
    End Sub

    Private Sub ReceiberGprsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' ShowDialog cannot display a form that is not top-level as a modal dialog, so TopLevel is
        ' set to True first.
        frm_conf_rec_gprs.TopLevel = True
        frm_conf_rec_gprs.ShowDialog()
    End Sub

    Private Sub ReceiberSerialToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReceiberSerialToolStripMenuItem1.Click
        Try
            frm_conf_ser.TopLevel = True
            frm_conf_ser.ShowDialog()
            ' Once the dialog closes, focus goes back to the main list. The Count check keeps
            ' Items(0) from throwing when the list is empty, and any other exception is swallowed
            ' by the Catch.
            ListView1.Focus()
            If ListView1.Items.Count > 0 Then ListView1.Items(0).Selected = True
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub ReceiberInternetToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            frm_conf_internet.TopLevel = True
            frm_conf_internet.ShowDialog()
            ListView1.Focus()
            If ListView1.Items.Count > 0 Then ListView1.Items(0).Selected = True
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub ReceiberIPToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReceiberIPToolStripMenuItem1.Click
        Try
            frm_conf_rec_ip.TopLevel = True
            frm_conf_rec_ip.ShowDialog()
            ListView1.Focus()
            If ListView1.Items.Count > 0 Then ListView1.Items(0).Selected = True
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub ReceiberInternetToolStripMenuItem1_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            frm_conf_internet.TopLevel = True
            frm_conf_internet.ShowDialog()
            ListView1.Focus()
            If ListView1.Items.Count > 0 Then ListView1.Items(0).Selected = True
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub


    Private Sub Timer6_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer6.Tick


    End Sub

    Private Sub MensajesSMSToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MensajesSMSToolStripMenuItem.Click
        Try
            frm_conf_sms.TopLevel = True
            frm_conf_sms.ShowDialog()
            ListView1.Focus()
            If ListView1.Items.Count > 0 Then ListView1.Items(0).Selected = True
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub Timer5_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer5.Tick
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Toggles between Details and Tile views, and the caption names the view the next click
        ' will switch to. Any other view is left unchanged.
        If ListView1.View = View.Details Then
            ListView1.View = View.Tile
            If idioma = "English" Then
                Button1.Text = "View Details"
            Else
                Button1.Text = "Vista Detalles"
            End If
        ElseIf ListView1.View = View.Tile Then
            ListView1.View = View.Details
            If idioma = "English" Then
                Button1.Text = "Mosaic View"
            Else
                Button1.Text = "Vista Mosaico"
            End If
        End If
    End Sub

    Private Sub ArchivoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ArchivoToolStripMenuItem.Click

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' ver_estaciones flips between 0 and 1, and the caption shows the next action. A value
        ' other than 0 or 1 is left as it is.
        If ver_estaciones = 0 Then
            ver_estaciones = 1
            If idioma = "English" Then
                Button2.Text = "Hide Stations"
            Else
                Button2.Text = "Ocultar Estaciones"
            End If
        ElseIf ver_estaciones = 1 Then
            ver_estaciones = 0
            If idioma = "English" Then
                Button2.Text = "View All"
            Else
                Button2.Text = "Ver Todo"
            End If
        End If
    End Sub

    Private Function agregar_cuenta() As Boolean

    End Function


    ''' <summary>
    ''' Only right clicks rebuild the menu. Label4.Text must hold an integer because CInt converts
    ''' it before the operator lookup. Fields e and f of that operator row are compared as the text
    ''' "True" to decide whether Add Account or Modify Account is offered.
    ''' </summary>
    Private Sub ListView1_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ContextMenuStrip1.Items.Clear()
            Dim rst2 As New ADODB.Recordset
            abrir_parametrizado(rst2, "select indice,e,f,g from operador where indice = ?", LockTypeEnum.adLockOptimistic, CInt(Label4.Text))
            If rst2.EOF = False Then
                Dim rst1 As New ADODB.Recordset
                ' The account number is taken from the third column (SubItems(2)) of the focused
                ' row.
                Dim num_cta As String = Me.ListView1.FocusedItem.SubItems(2).Text
                abrir_parametrizado(rst1, "select * from cliente where cuenta = ?", LockTypeEnum.adLockReadOnly, num_cta)
                With ContextMenuStrip1.Items
                    ' When the account has no cliente row, the menu offers only Add Account (if
                    ' allowed) and History. Otherwise it offers Modify Account (if allowed) plus
                    ' eight fixed items.
                    If rst1.EOF = True Then
                        If rst2.Fields("e").Value.ToString = "True" Then
                            If idioma = "English" Then
                                .Add("Add Account")
                            Else
                                .Add("Agregar Cuenta")
                            End If
                        End If
                        If idioma = "English" Then
                            .Add("History")
                        Else
                            .Add("Historia")
                        End If
                    Else
                        If rst2.Fields("f").Value.ToString = "True" Then
                            If idioma = "English" Then
                                .Add("Modify Account")
                            Else
                                .Add("Modificar Cuenta")
                            End If
                        End If
                        If idioma = "English" Then
                            .Add("History")
                            .Add("Users")
                            .Add("Zoning")
                            .Add("Schedules")
                            .Add("Photos")
                            .Add("Reminders")
                            .Add("IP Cameras")
                            .Add("State Partitioned")
                        Else
                            .Add("Historia")
                            .Add("Usuarios")
                            .Add("Zonificación")
                            .Add("Horarios")
                            .Add("Fotos")
                            .Add("Recordatorios")
                            .Add("Cámaras IP")
                            .Add("Estado de Particiones")
                        End If
                    End If
                End With

                If rst1.State > 0 Then rst1.Close()
                rst1 = Nothing
            End If


            ' The menu is shown even when no operator row matched. In that case it is empty,
            ' because it was cleared above.
            If rst2.State > 0 Then rst2.Close()
            ContextMenuStrip1.Show(Me.ListView1, e.Location)
            rst2 = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Dispatch is by caption text, so these strings must equal the ones added in
    ''' ListView1_MouseClick for the same idioma, or the click falls through every Case and does
    ''' nothing. Column 2 of the focused row is the account and column 5 is the partition number.
    ''' </summary>
    Private Sub ContextMenuStrip1_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ContextMenuStrip1.ItemClicked
        Dim rst As New ADODB.Recordset
        Dim agrecta, historia, modifcta, usuarios, zonas, fotos, horario, recor, cams_ip, estpart As String
        If idioma = "English" Then
            agrecta = "Add Account"
            historia = "History"
            modifcta = "Modify Account"
            usuarios = "Users"
            zonas = "Zoning"
            fotos = "Photos"
            horario = "Schedules"
            recor = "Reminders"
            cams_ip = "IP Cameras"
            estpart = "State Partitioned"
        Else
            agrecta = "Agregar Cuenta"
            historia = "Historia"
            modifcta = "Modificar Cuenta"
            usuarios = "Usuarios"
            zonas = "Zonificación"
            fotos = "Fotos"
            horario = "Horarios"
            recor = "Recordatorios"
            cams_ip = "Cámaras IP"
            estpart = "Estado de Particiones"
        End If
        ' Add Account and Modify Account never open rst. Every other branch opens it and closes it
        ' inside the same branch, so rst is closed before the handler ends whenever no exception
        ' occurs.
        Select Case e.ClickedItem.Text.ToString
            Case agrecta
                frm_opclient.crear_cli(Me.ListView1.FocusedItem.SubItems(2).Text)
            Case historia
                ' History is the only branch that still opens the form when no particiones row
                ' matches the account and partition. It passes localized "not found" placeholders
                ' in place of the account name and partition; the other branches open nothing in
                ' that case.
                abrir_parametrizado(rst, "select cuenta_mst,num_part,nom_cuenta,particion from particiones where cuenta_mst = ? and num_part = ?", LockTypeEnum.adLockReadOnly, Me.ListView1.FocusedItem.SubItems(2).Text, Me.ListView1.FocusedItem.SubItems(5).Text)
                If rst.EOF = True Then
                    If idioma = "English" Then
                        frm_dat_ev.historia(Me.ListView1.FocusedItem.SubItems(2).Text, Me.ListView1.FocusedItem.SubItems(5).Text, "NO FOUND", "NO FOUND")
                    Else
                        frm_dat_ev.historia(Me.ListView1.FocusedItem.SubItems(2).Text, Me.ListView1.FocusedItem.SubItems(5).Text, "NO ENCONTRADO", "NO ENCONTRADO")
                    End If
                    frm_dat_ev.ShowDialog()
                Else
                    frm_dat_ev.historia(Me.ListView1.FocusedItem.SubItems(2).Text, Me.ListView1.FocusedItem.SubItems(5).Text, rst.Fields("nom_cuenta").Value.ToString, rst.Fields("particion").Value.ToString)
                    frm_dat_ev.ShowDialog()
                End If

                rst.Close()
            Case modifcta
                If frm_opclient.modif_cli(Me.ListView1.FocusedItem.SubItems(2).Text) = True Then
                End If
            Case usuarios
                abrir_parametrizado(rst, "select cuenta_mst,num_part,nom_cuenta,particion from particiones where cuenta_mst = ? and num_part = ?", LockTypeEnum.adLockReadOnly, Me.ListView1.FocusedItem.SubItems(2).Text, Me.ListView1.FocusedItem.SubItems(5).Text)
                If rst.EOF = False Then
                    frm_dat_ev.usuarios(Me.ListView1.FocusedItem.SubItems(2).Text, Me.ListView1.FocusedItem.SubItems(5).Text, rst.Fields("nom_cuenta").Value.ToString, rst.Fields("particion").Value.ToString, 0)
                    frm_dat_ev.ShowDialog()
                End If
                rst.Close()
            Case zonas
                abrir_parametrizado(rst, "select cuenta_mst,num_part,nom_cuenta,particion from particiones where cuenta_mst = ? and num_part = ?", LockTypeEnum.adLockReadOnly, Me.ListView1.FocusedItem.SubItems(2).Text, Me.ListView1.FocusedItem.SubItems(5).Text)
                If rst.EOF = False Then
                    frm_dat_ev.zonas(Me.ListView1.FocusedItem.SubItems(2).Text, Me.ListView1.FocusedItem.SubItems(5).Text, rst.Fields("nom_cuenta").Value.ToString, rst.Fields("particion").Value.ToString)
                    frm_dat_ev.ShowDialog()
                End If
                rst.Close()
            Case horario
                abrir_parametrizado(rst, "select cuenta_mst,num_part,nom_cuenta,particion from particiones where cuenta_mst = ? and num_part = ?", LockTypeEnum.adLockReadOnly, Me.ListView1.FocusedItem.SubItems(2).Text, Me.ListView1.FocusedItem.SubItems(5).Text)
                If rst.EOF = False Then
                    frm_dat_ev.horario(Me.ListView1.FocusedItem.SubItems(2).Text, Me.ListView1.FocusedItem.SubItems(5).Text, rst.Fields("nom_cuenta").Value.ToString, rst.Fields("particion").Value.ToString)
                    frm_dat_ev.ShowDialog()
                End If
                rst.Close()
            Case fotos
                ' Photos checks only that the account has some partition, not the specific one,
                ' and passes column 3 of the row instead of the partition number.
                abrir_parametrizado(rst, "select cuenta_mst from particiones where cuenta_mst = ?", LockTypeEnum.adLockReadOnly, Me.ListView1.FocusedItem.SubItems(2).Text)
                If rst.EOF = False Then

                    frm_img.carga_img(Me.ListView1.FocusedItem.SubItems(2).Text, Me.ListView1.FocusedItem.SubItems(3).Text)
                    frm_img.ShowDialog()

                End If
                rst.Close()
            Case recor
                abrir_parametrizado(rst, "select cuenta_mst,num_part,nom_cuenta,particion from particiones where cuenta_mst = ? and num_part = ?", LockTypeEnum.adLockReadOnly, Me.ListView1.FocusedItem.SubItems(2).Text, Me.ListView1.FocusedItem.SubItems(5).Text)
                If rst.EOF = False Then
                    frm_dat_ev.recordatorios(Me.ListView1.FocusedItem.SubItems(2).Text, Me.ListView1.FocusedItem.SubItems(5).Text)
                    frm_dat_ev.ShowDialog()
                End If
                rst.Close()
            Case cams_ip
                abrir_parametrizado(rst, "select cuenta_mst,num_part,nom_cuenta,particion from particiones where cuenta_mst = ? and num_part = ?", LockTypeEnum.adLockReadOnly, Me.ListView1.FocusedItem.SubItems(2).Text, Me.ListView1.FocusedItem.SubItems(5).Text)
                If rst.EOF = False Then
                    ' Boolean.Parse("False") evaluates to False. No ShowDialog follows here,
                    ' unlike the other branches, so any display is left to carga_IP.
                    Frm_lst_IP.carga_IP(Me.ListView1.FocusedItem.SubItems(2).Text, Me.ListView1.FocusedItem.SubItems(5).Text, Boolean.Parse("False"))
                End If
                rst.Close()
            Case estpart
                abrir_parametrizado(rst, "select cuenta_mst,num_part,nom_cuenta,particion from particiones where cuenta_mst = ? and num_part = ?", LockTypeEnum.adLockReadOnly, Me.ListView1.FocusedItem.SubItems(2).Text, Me.ListView1.FocusedItem.SubItems(5).Text)
                If rst.EOF = False Then
                    frm_dat_ev.est_part(Me.ListView1.FocusedItem.SubItems(2).Text, Me.ListView1.FocusedItem.SubItems(5).Text, rst.Fields("nom_cuenta").Value.ToString, rst.Fields("particion").Value.ToString)
                    frm_dat_ev.ShowDialog()
                End If
                rst.Close()
        End Select
        ' Runs after every branch, including a caption that matched nothing.
        ContextMenuStrip1.Close()
        rst = Nothing
    End Sub

    Private Sub PollingDeREDToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PollingDeREDToolStripMenuItem.Click
        frm_polling.TopLevel = True
        frm_polling.ShowDialog()
    End Sub

    Private Sub ConfiguraciónToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConfiguraciónToolStripMenuItem.Click

    End Sub

    Private Sub WathsappToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WathsappToolStripMenuItem.Click
        frm_conf_whats.TopLevel = True
        frm_conf_whats.ShowDialog()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Shown modally without setting TopLevel first, unlike the menu dialogs.
        frm_estaciones.ShowDialog()
    End Sub

    Private Sub ReceiberGPSToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReceiberGPSToolStripMenuItem.Click
        Try
            Frm_gps_conf.TopLevel = True
            Frm_gps_conf.ShowDialog()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Fills both filter combos, each starting with a blank entry. rst21 must already be open,
    ''' because Requery re-runs its query and restarts the walk from the first record. The two Try
    ''' blocks are separate, so a failure loading event names still lets the classification list
    ''' load.
    ''' </summary>
    Private Sub carga_cb_filtro()
        Try
            rst21.Requery()
            ComboBox1.Items.Clear()
            ComboBox1.Items.Add("")
            Do Until rst21.EOF
                ' Rows with a null nombre are skipped, so the combo may hold fewer entries than
                ' rst21 has rows.
                If IsDBNull(rst21.Fields("nombre").Value) = False Then
                    ComboBox1.Items.Add(rst21.Fields("nombre").Value.ToString)
                End If
                rst21.MoveNext()
            Loop
        Catch ex As Exception
            Err.Clear()
        End Try
        Try
            ComboBox2.Items.Clear()
            ComboBox2.Items.Add("")
            Dim rst As New ADODB.Recordset
            ' A fresh read-only recordset is used here, and it is closed and released at the end
            ' of the loop.
            rst.Open("select nombre from clacificar", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do Until rst.EOF
                ComboBox2.Items.Add(rst.Fields("nombre").Value.ToString)
                rst.MoveNext()
            Loop
            rst.Close()
            rst = Nothing
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' Opening the event filter panel hides the omit panel and resets omitir_n, but leaves
        ' omitir_evento as it is. Closing the panel clears the event filter.
        If GroupBox2.Visible = False Then
            If GroupBox3.Visible = True Then
                GroupBox3.Visible = False
                omitir_n = 0
            End If
            carga_cb_filtro()
            GroupBox2.Visible = True
        Else
            GroupBox2.Visible = False
            filtrar_evento = ""
            filtrar_n = 0
        End If
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ' Applies the ComboBox1 event filter. A classification becomes mandatory only when
        ' clacifi_obl has a row marked 'True' and clacificar has at least one row. Only in that
        ' case is filtrar_clacificar stored from ComboBox2.
        If ComboBox1.Text <> "" Then
            Dim cancelar As Boolean = False
            Try
                Dim rst1 As New ADODB.Recordset
                rst1.Open("select obligatorio from clacifi_obl where obligatorio = 'True'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rst1.EOF = False Then
                    Dim rst3 As New ADODB.Recordset
                    rst3.Open("select nombre from clacificar", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    If rst3.EOF = False Then
                        If ComboBox2.Text = "" Then
                            If idioma = "English" Then
                                MsgBox("Choose Clasification", MsgBoxStyle.Exclamation)
                            Else
                                MsgBox("Debe Elegir Clasificación", MsgBoxStyle.Exclamation)
                            End If
                            rst3.Close()
                            rst3 = Nothing
                            rst1.Close()
                            rst1 = Nothing
                            ' Exit Sub inside Try still runs Finally, so cancelar must be set
                            ' first. Finally reads it to skip applying the filter when a required
                            ' classification is missing.
                            cancelar = True
                            Exit Sub
                        Else
                            filtrar_clacificar = ComboBox2.Text
                        End If
                    End If
                    rst3.Close()
                    rst3 = Nothing
                End If
                rst1.Close()
                rst1 = Nothing
            Catch ex As Exception
                Err.Clear()
            Finally
                ' If an exception occurred, cancelar is still False, so the filter is applied
                ' anyway.
                If Not cancelar Then
                    filtrar_evento = ComboBox1.Text
                    ' ListView1 is emptied so rows listed before the filter do not remain.
                    ListView1.Items.Clear()
                    filtrar_n = 1
                End If
            End Try
        End If
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' Acts only while an event filter is active, that is, after Button5 set filtrar_n to 1.
        ' The classification defaults to the localized unclassified text unless ComboBox2 has a
        ' value. The checkbox state and the localized observation suffix are passed along with
        ' four empty strings.
        If filtrar_n = 1 Then
            Dim clacif As String = ""
            Dim obser1 As String = ""
            If idioma = "English" Then
                clacif = "Unclassified"
                obser1 = " - Automatic Registration System by filter"
            Else
                clacif = "Sin Clasificar"
                obser1 = " -  Registro Automático del Sistema por filtrado "
            End If

            If ComboBox2.Text <> "" Then
                clacif = ComboBox2.Text
            End If


            Frm_enlace.enlaces_cta("", "", "", "", CheckBox1.Checked, clacif, obser1)
            Frm_enlace.ShowDialog()
        End If
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        ' Opened modeless with Show, so the main window stays usable while it is open.
        Frm_state.Show()
    End Sub

    Private Sub BastonesGPRSEBSToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BastonesGPRSEBSToolStripMenuItem.Click
        frm_batones.TopLevel = True
        frm_batones.ShowDialog()
    End Sub

    Private Sub AuditoriaMantenimientosToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AuditoriaMantenimientosToolStripMenuItem.Click
        Try
            ' Any exception is discarded without a message. The handler below, by contrast, shows
            ' the exception message.
            Frm_mantenimiento_list.Show()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ControlVigilanciaToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ControlVigilanciaToolStripMenuItem.Click
        Try
            Frm_Vig_Registros.Show()
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub


    Private Sub Button8_Click(sender As System.Object, e As System.EventArgs) Handles Button8.Click
        ' Mirrors Button4 for the omit panel. Opening it hides the event filter panel and clears
        ' filtrar_evento and filtrar_n. Closing it clears the omit state.
        If GroupBox3.Visible = False Then
            If GroupBox2.Visible = True Then
                GroupBox2.Visible = False
                filtrar_evento = ""
                filtrar_n = 0
            End If
            carga_lv_filtro()
            GroupBox3.Visible = True
        Else
            GroupBox3.Visible = False
            omitir_evento = ""
            omitir_n = 0
        End If
    End Sub
    ''' <summary>
    ''' Loads the omit list from the same rst21 source as ComboBox1, without a blank entry and
    ''' without a Try, so a Requery failure reaches Button8's handler. Null names are skipped.
    ''' </summary>
    Private Sub carga_lv_filtro()
        rst21.Requery()
        ListView2.Items.Clear()
        Do Until rst21.EOF
            If IsDBNull(rst21.Fields("nombre").Value) = False Then
                ListView2.Items.Add(rst21.Fields("nombre").Value.ToString)
            End If
            rst21.MoveNext()
        Loop
    End Sub

    ''' <summary>
    ''' SelectedIndexChanged fires on deselection as well as selection, so the focused item's text
    ''' is used either way. An exception, for example when FocusedItem is Nothing, is cleared and
    ''' ignored.
    ''' </summary>
    Private Sub ListView2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView2.SelectedIndexChanged
        Try
            If ListView2.Items.Count > 0 Then
                omitir_evento = ListView2.FocusedItem.Text
                ' ListView1 is emptied when the omitted event changes, and omitir_n = 1 marks the
                ' omit filter as active.
                ListView1.Items.Clear()
                omitir_n = 1
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
End Class

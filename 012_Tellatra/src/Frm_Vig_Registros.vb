' Records guard shift entries in a surveillance database through ADODB and keeps three list views
' refreshed from a background thread. On load it opens the surveillance connection into the shared
' dbs_vigilancia, fills the client, sigla, guard, shift and post combo boxes, resets every
' selection to its blank first item, and only then starts the refresh thread. Button1 resolves the
' guard and the client account from whichever combo of each pair is filled and writes ingreso,
' registros and no_ingreso rows. Each pair of combos is mutually exclusive: picking one resets its
' partner to blank. A right-click on ListView3 lets the operator register a report by hand.
Imports System.Threading
Imports ADODB

Public Class Frm_Vig_Registros
    ''' <summary>
    ''' Holds the thread running ingreso_vig. inicia_falto_vig overwrites it when the loop restarts
    ''' after an error.
    ''' </summary>
    Dim thr_listview As Thread
    Dim cliente_lv As String = ""
#Region "bases_de_datos"
    ''' <summary>
    ''' Must run before any other query here, because cmd_vig and every recordset below use
    ''' dbs_vigilancia. On failure the connection object exists but may be unopened, and later
    ''' queries raise their own errors.
    ''' </summary>
    Private Sub carga_dbs_vig()
        Try
            dbs_vigilancia = New ADODB.Connection
            carga_db(dbs_vigilancia, "vigilancia")
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a command on dbs_vigilancia with one adVarWChar input parameter per value, appended
    ''' in order, so values must match the ? placeholders left to right. A Nothing value becomes "".
    ''' For example, cmd_vig("... where cuenta_mst = ?", "0123") yields one parameter of size 4.
    ''' Callers either pass the command as a recordset source or call Execute on it.
    ''' </summary>
    Private Function cmd_vig(ByVal sql As String, ByVal ParamArray valores() As String) As ADODB.Command
        Dim comando As New ADODB.Command
        comando.ActiveConnection = dbs_vigilancia
        comando.CommandText = sql
        For Each valor As String In valores
            Dim texto As String = If(valor, "")
            ' The size is clamped to at least 1 so that an empty value still gives a defined
            ' variable-length parameter. For "" the size is 1, and for "0123" it is 4.
            comando.Parameters.Append(comando.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, texto.Length), texto))
        Next
        Return comando
    End Function
#End Region
#Region "Manejo de Controles"
    ''' <summary>
    ''' Index 0 is the blank item every fill method adds first, so this clears all choices. Setting
    ''' SelectedIndex on an empty list throws, and the catch swallows that, which leaves the
    ''' remaining combos in this list unchanged. Each assignment fires that combo's
    ''' SelectedIndexChanged handler, which sees empty text and does nothing.
    ''' </summary>
    Private Sub limpia_ctr()
        Try
            ComboBox1.SelectedIndex = 0
            ComboBox2.SelectedIndex = 0
            ComboBox3.SelectedIndex = 0
            ComboBox4.SelectedIndex = 0
            ComboBox5.SelectedIndex = 0
            ComboBox6.SelectedIndex = 0
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' The leading blank keeps index 0 meaning "no sigla", which limpia_ctr and ComboBox1's handler
    ''' rely on.
    ''' </summary>
    Friend Sub cb_siglas()
        Try
            ComboBox4.Items.Clear()
            ComboBox4.Items.Add("")
            Dim registros_siglas As New ADODB.Recordset
            registros_siglas.Open("select sigla from siglas", dbs_vigilancia, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Do While registros_siglas.EOF = False
                ComboBox4.Items.Add(registros_siglas.Fields("sigla").Value.ToString)
                registros_siglas.MoveNext()
            Loop
            registros_siglas.Close()
            registros_siglas = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Called with a client account, either the last four characters of ComboBox1 or the cuenta_mst
    ''' found for a sigla. It lists only that account's shifts, after the blank item.
    ''' </summary>
    Friend Sub cb_turnos(ByVal cliente As String)
        Try
            ComboBox3.Items.Clear()
            ComboBox3.Items.Add("")
            Dim registros_puest As New ADODB.Recordset
            ' The command already carries its connection, so the connection argument of Open is
            ' left empty.
            registros_puest.Open(cmd_vig("select turno from turnos where cuenta_mst = ?", cliente), ,
        CursorTypeEnum.adOpenDynamic,
        LockTypeEnum.adLockOptimistic)
            Do While registros_puest.EOF = False
                ComboBox3.Items.Add(registros_puest.Fields("turno").Value.ToString)
                registros_puest.MoveNext()
            Loop
            registros_puest.Close()
            registros_puest = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as cb_turnos, for ComboBox6 and the puestos table.
    ''' </summary>
    Friend Sub cb_puestos(ByVal cliente As String)
        Try
            ComboBox6.Items.Clear()
            ComboBox6.Items.Add("")
            Dim registros_puest As New ADODB.Recordset
            registros_puest.Open(cmd_vig("select puesto from puestos where cuenta_mst = ?", cliente), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Do While registros_puest.EOF = False
                ComboBox6.Items.Add(registros_puest.Fields("puesto").Value.ToString)
                registros_puest.MoveNext()
            Loop
            registros_puest.Close()
            registros_puest = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Fills both guard combos from the same rows in the same order, so index n in ComboBox5 and
    ''' ComboBox2 refers to the same guard, each offset by the shared leading blank.
    ''' </summary>
    Friend Sub cb_nominativos()
        Try
            ComboBox5.Items.Clear()
            ComboBox2.Items.Clear()
            ComboBox2.Items.Add("")
            ComboBox5.Items.Add("")
            Dim registros_siglas As New ADODB.Recordset
            registros_siglas.Open("select nominativo, nombre_vig from vigilantes", dbs_vigilancia, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Do While registros_siglas.EOF = False
                ComboBox5.Items.Add(registros_siglas.Fields("nominativo").Value.ToString)
                ComboBox2.Items.Add(registros_siglas.Fields("nombre_vig").Value.ToString)
                registros_siglas.MoveNext()
            Loop
            registros_siglas.Close()
            registros_siglas = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Reads from dbs, not dbs_vigilancia. Each item is "nombre - cuenta", and other code takes the
    ''' last four characters as the account, e.g. "Acme - 0123" gives "0123". Errors are swallowed
    ''' without a message.
    ''' </summary>
    Private Sub cb_cliente()
        Try
            ComboBox1.Items.Clear()
            ComboBox1.Items.Add("")
            Dim registros_clientes As New ADODB.Recordset
            registros_clientes.Open("select cuenta, nombre from cliente order by nombre asc", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Do While registros_clientes.EOF = False
                ComboBox1.Items.Add(registros_clientes.Fields("nombre").Value.ToString & " - " & registros_clientes.Fields("cuenta").Value.ToString)
                registros_clientes.MoveNext()
            Loop
            registros_clientes.Close()
            registros_clientes = Nothing
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The order matters: the connection first, then the lists, then the blank selections, and the
    ''' thread last so it starts with ComboBox1 already filled.
    ''' </summary>
    Private Sub Frm_Vig_Registros_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            carga_dbs_vig()
            cb_cliente()
            cb_nominativos()
            cb_siglas()
            limpia_ctr()
            thr_listview = New Thread(AddressOf ingreso_vig)
            thr_listview.Start()
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs on the worker thread until the form is disposed, passing the form, one list view and
    ''' ComboBox1 to the add and remove helpers for ListView1, ListView2 and ListView3 in turn. Any
    ''' exception ends this loop. The catch waits two seconds and starts a replacement thread, then
    ''' this thread exits.
    ''' </summary>
    Private Sub ingreso_vig()
        Try
            While Not Me.IsDisposed
                delegates_vigilancia.lv_ingreso.agrega_lv.appendtext_agr_lv(Me, ListView1, ComboBox1)
                delegates_vigilancia.lv_ingreso.elimina_lv.apendtext_elimina_lv(Me, ListView1, ComboBox1)
                delegates_vigilancia.lv_faltos.lv_faltos_agr.appendtext_agr_lv(Me, ListView2, ComboBox1)
                delegates_vigilancia.lv_faltos.elimina_lv.apendtext_elimina_lv(Me, ListView2, ComboBox1)
                delegates_vigilancia.lv_reportes.lv_reportes_agr.appendtext_agr_lv(Me, ListView3, ComboBox1)
                delegates_vigilancia.lv_reportes.elimina_lv.apendtext_elimina_lv(Me, ListView3, ComboBox1)
                ' Sets a two-second pause between passes.
                Thread.Sleep(2000)
            End While
        Catch ex As Exception
            Err.Clear()
            Thread.Sleep(2000)
            inicia_falto_vig()
        End Try
    End Sub
    ''' <summary>
    ''' Replaces thr_listview with a fresh thread on ingreso_vig. If Start throws, a second thread
    ''' is created and started once more, outside any handler.
    ''' </summary>
    Private Sub inicia_falto_vig()
        Try
            thr_listview = New Thread(AddressOf ingreso_vig)
            thr_listview.Start()
        Catch ex As Exception
            Err.Clear()
            thr_listview = New Thread(AddressOf ingreso_vig)
            thr_listview.Start()
        End Try
    End Sub
#Region "Acciones Listview"
    ''' <summary>
    ''' Requires a client (ComboBox1 or sigla ComboBox4), a guard (nominativo ComboBox5 or name
    ''' ComboBox2), and both a shift and a post. If any group is missing, it shows the same message
    ''' in the current language.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim Cliente As String
        Dim Cuenta As String
        Dim vigilante As String
        Dim empresa As String
        Try
            If ComboBox1.Text <> "" Or ComboBox4.Text <> "" Then
                If ComboBox2.Text <> "" Or ComboBox5.Text <> "" Then
                    If ComboBox3.Text <> "" And ComboBox6.Text <> "" Then
                        Dim registros_vig As New ADODB.Recordset
                        ' The nominativo wins over the name when both are filled.
                        If ComboBox5.Text <> "" Then
                            registros_vig.Open(cmd_vig("select nominativo,nombre_vig,empresa from vigilantes where nominativo = ?", ComboBox5.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        ElseIf ComboBox2.Text <> "" Then
                            vigilante = ComboBox2.Text
                            registros_vig.Open(cmd_vig("select nominativo,nombre_vig,empresa from vigilantes where nombre_vig = ?", ComboBox2.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        End If
                        ' If no guard row matches, vigilante keeps the typed name (or Nothing when
                        ' looked up by nominativo) and empresa stays Nothing. cmd_vig turns
                        ' Nothing into "" for the inserts.
                        If registros_vig.EOF = False Then
                            vigilante = registros_vig.Fields("nombre_vig").Value.ToString
                            empresa = registros_vig.Fields("empresa").Value.ToString
                        End If
                        registros_vig.Close()
                        registros_vig = Nothing
                        ' A sigla wins over the client combo. Through ComboBox1, Cliente is the
                        ' whole "nombre - cuenta" text and Cuenta is its last four characters,
                        ' while a sigla gives the stored client name and cuenta_mst. An unknown
                        ' sigla leaves both as Nothing, which becomes "".
                        If ComboBox4.Text <> "" Then
                            Dim registros_cliente As New ADODB.Recordset
                            registros_cliente.Open(cmd_vig("select sigla,cliente,cuenta_mst from siglas where sigla = ?", ComboBox4.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                            If registros_cliente.EOF = False Then
                                Cuenta = registros_cliente.Fields("cuenta_mst").Value.ToString
                                Cliente = registros_cliente.Fields("cliente").Value.ToString
                            End If
                            registros_cliente.Close()
                            registros_cliente = Nothing
                        ElseIf ComboBox1.Text <> "" Then
                            Cliente = ComboBox1.Text
                            Cuenta = Strings.Right(Cliente, 4)
                        End If

                        ' ingreso gets a row only when none exists for this account, shift and
                        ' post. So repeated entries for the same slot add no duplicates there,
                        ' while registros below logs every entry.
                        Dim registros_ingreso As New ADODB.Recordset
                        registros_ingreso.Open(cmd_vig("select * from ingreso where cuenta_mst = ? and turno = ? and puestos = ?", Cuenta, ComboBox3.Text, ComboBox6.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        If registros_ingreso.EOF = True Then
                            ' The ToUniversalTime.ToLocalTime round trip yields local time, stored
                            ' as text to the minute. The estacion and evento values are fixed
                            ' literals in the SQL.
                            cmd_vig("insert into ingreso (cuenta_mst,cliente,vigilante,empresa,fecha,turno,puestos,estacion,evento) values (?,?,?,?,?,?,?,'0','INGRESO_TURNO')", Cuenta, Cliente, vigilante, empresa, Format((Now.ToUniversalTime.ToLocalTime), "yyyy-MM-dd HH:mm"), ComboBox3.Text, ComboBox6.Text).Execute()
                        End If
                        registros_ingreso.Close()
                        registros_ingreso = Nothing
                        cmd_vig("insert into registros (cuenta_mst,cliente,vigilante,empresa,fecha,turno,puestos,estacion,evento) values (?,?,?,?,?,?,?,'0','INGRESO_TURNO')", Cuenta, Cliente, vigilante, empresa, Format((Now.ToUniversalTime.ToLocalTime), "yyyy-MM-dd HH:mm"), ComboBox3.Text, ComboBox6.Text).Execute()
                        ' This statement clears the pending no-show for the same slot. Note that
                        ' this table's column is puesto, not puestos.
                        cmd_vig("delete from no_ingreso where cuenta_mst = ? and turno = ? and puesto = ?", Cuenta, ComboBox3.Text, ComboBox6.Text).Execute()
                        ' Resets every combo, so the next entry starts from blank selections.
                        limpia_ctr()
                    Else
                        If idioma = "English" Then
                            MsgBox("Complete the Required Information to Create the Register")
                        Else
                            MsgBox("Complete los Datos Requeridos para Crear el Registro")
                        End If
                    End If
                Else
                    If idioma = "English" Then
                        MsgBox("Complete the Required Information to Create the Register")
                    Else
                        MsgBox("Complete los Datos Requeridos para Crear el Registro")
                    End If
                End If
            Else
                If idioma = "English" Then
                    MsgBox("Complete the Required Information to Create the Register")
                Else
                    MsgBox("Complete los Datos Requeridos para Crear el Registro")
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
#End Region
#Region "Menu Superior"
    ''' <summary>
    ''' Each menu item opens its form's default instance modally. Errors are swallowed here and, in
    ''' some handlers, shown.
    ''' </summary>
    Private Sub SiglasToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SiglasToolStripMenuItem.Click
        Try
            Frm_Siglas.TopLevel = True
            Frm_Siglas.ShowDialog()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub
    Private Sub ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem1.Click
        Try
            Frm_Vig_ctr.TopLevel = True
            Frm_Vig_ctr.ShowDialog()
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub ToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem2.Click
        Try
            Frm_vig_repo.TopLevel = True
            Frm_vig_repo.ShowDialog()
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub VigilantesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles VigilantesToolStripMenuItem.Click
        Try
            Frm_vigilantes.TopLevel = True
            Frm_vigilantes.ShowDialog()
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub EmpresasToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EmpresasToolStripMenuItem.Click
        Try
            Frm_Vig_empresa.TopLevel = True
            Frm_Vig_empresa.ShowDialog()
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
#End Region
#Region "Cerrar Form"
    ''' <summary>
    ''' Closes the shared surveillance connection only when its State is non-zero (open), then drops
    ''' the reference. Errors while closing are ignored.
    ''' </summary>
    Private Sub Frm_Vig_Registros_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            ' The refresh loop ends by itself once the form is disposed.
            thr_listview = Nothing
            Try
                If dbs_vigilancia IsNot Nothing Then
                    If dbs_vigilancia.State > 0 Then
                        dbs_vigilancia.Close()
                    End If
                    dbs_vigilancia = Nothing
                End If
            Catch ex As Exception
            End Try
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Opens Frm_rep_vig modally. Any error is discarded without a message.
    ''' </summary>
    Private Sub ToolStripMenuItem3_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem3.Click
        Try
            Frm_rep_vig.TopLevel = True
            Frm_rep_vig.ShowDialog()
        Catch ex As Exception
        End Try
    End Sub
#Region "evento click derecho en el listview3"
    ''' <summary>
    ''' Shows a one-item menu, labelled in the current language, only on a right-click with at least
    ''' one item selected. The item list is rebuilt on each click.
    ''' </summary>
    Private Sub ListView3_MouseClick(sender As Object, e As MouseEventArgs) Handles ListView3.MouseClick
        Try
            If e.Button = Windows.Forms.MouseButtons.Right Then
                ContextMenuStrip1.Items.Clear()
                If ListView3.Items.Count > 0 Then
                    If ListView3.SelectedItems.Count > 0 Then
                        With ContextMenuStrip1.Items
                            If idioma = "English" Then
                                .Add("Register")
                            Else
                                .Add("Registrar")
                            End If
                        End With
                        ContextMenuStrip1.Show(ListView3, e.Location)
                    End If
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Matches the clicked text against the label for the current language, so the menu built in
    ''' ListView3_MouseClick and this check must use the same strings.
    ''' </summary>
    Private Sub ContextMenuStrip1_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles ContextMenuStrip1.ItemClicked
        Try
            Dim Opcion_r As String
            If idioma = "English" Then
                Opcion_r = "Register"
            Else
                Opcion_r = "Registrar"
            End If
            If e.ClickedItem.Text.ToString = Opcion_r Then
                ' Takes values from the focused item: the account is the last four characters of
                ' its text, the client is the full text, and empresa and puesto are subitems 1 and
                ' 2. The note names the operator from Frmmon.Label3. Errors are silently ignored.
                cmd_vig("insert into registros_repo (cuenta_mst,cliente,empresa,fecha,puesto,estacion,notas) values (?,?,?,?,?,'0',?)", Strings.Right(ListView3.FocusedItem.Text, 4), ListView3.FocusedItem.Text, ListView3.FocusedItem.SubItems(1).Text, Format((Now.ToUniversalTime.ToLocalTime), "yyyy-MM-dd HH:mm"), ListView3.FocusedItem.SubItems(2).Text, "Registro Manual Servidor por Operador : " & Frmmon.Label3.Text).Execute()
                ' Subitem 3 holds the no_reportes id, so a registered report is removed from the
                ' pending list.
                cmd_vig("delete from no_reportes where id = ?", ListView3.FocusedItem.SubItems(3).Text).Execute()
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged

    End Sub
#End Region
    ''' <summary>
    ''' Opens the shift and post maintenance forms modally. The combos here are not refilled
    ''' afterwards.
    ''' </summary>
    Private Sub TurnosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TurnosToolStripMenuItem.Click
        Try
            Frm_turnos.TopLevel = True
            Frm_turnos.ShowDialog()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub PuestosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PuestosToolStripMenuItem.Click
        Try
            Frm_puestos.TopLevel = True
            Frm_puestos.ShowDialog()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Choosing a client blanks the sigla combo so only one client source stays active. It then
    ''' reloads posts and shifts for the last four characters, e.g. "Acme - 0123" loads account
    ''' "0123".
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        Try
            If ComboBox1.Text <> "" Then
                ' Blanking ComboBox4 fires its handler, which sees empty text and does nothing, so
                ' the two handlers do not loop.
                ComboBox4.SelectedIndex = 0
                cb_puestos(Strings.Right(ComboBox1.Text, 4))
                cb_turnos(Strings.Right(ComboBox1.Text, 4))
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the sigla to its cuenta_mst before reloading posts and shifts. An unknown sigla
    ''' leaves cuenta as "", so the lists are filtered on an empty account.
    ''' </summary>
    Private Sub ComboBox4_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox4.SelectedIndexChanged
        Try
            If ComboBox4.Text <> "" Then
                ComboBox1.SelectedIndex = 0
                Dim cuenta As String
                cuenta = ""
                Dim registros_cliente As New ADODB.Recordset
                registros_cliente.Open(cmd_vig("select sigla,cuenta_mst from siglas where sigla = ?", ComboBox4.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If registros_cliente.EOF = False Then
                    cuenta = registros_cliente.Fields("cuenta_mst").Value.ToString
                End If
                registros_cliente.Close()
                registros_cliente = Nothing
                cb_puestos(cuenta)
                cb_turnos(cuenta)
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Picking a nominativo blanks the name combo, and ComboBox2's handler does the reverse, so
    ''' Button1 only ever sees one of them when chosen from the lists.
    ''' </summary>
    Private Sub ComboBox5_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox5.SelectedIndexChanged
        Try
            If ComboBox5.Text <> "" Then
                ComboBox2.SelectedIndex = 0
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ComboBox2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox2.SelectedIndexChanged
        Try
            If ComboBox2.Text <> "" Then
                ComboBox5.SelectedIndex = 0
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
End Class

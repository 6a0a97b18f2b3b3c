' Lists the IP cameras stored for one account and opens a camera's view in one of two viewer
' forms. carga_IP queries camaraIP for the account and checks each row. When status is True, it
' may open a camera at once, based on frm_events labels, the zone and the grabador flag. Every
' other row goes into the list, and the form is shown as a modal dialog when status ends up False.
' Double-clicking a listed row reads that row again and shows its viewer non-modally. When a
' camera is opened at once, frm_value_wb records which viewer was loaded, and the Load and Shown
' handlers then hide this form and show that viewer instead.
Imports ADODB
Public Class Frm_lst_IP
    ''' <summary>
    ''' Shared by carga_IP and the FormClosed handler, which closes it if carga_IP left it open.
    ''' </summary>
    Private rst_cam As Recordset
    Dim lengua As New lenguaje
    ''' <summary>
    ''' 0 means no viewer was chosen; 1 means form_web1 and 2 means form_web2 was loaded by
    ''' carga_IP. Load and Shown read it to decide whether this list stays hidden.
    ''' </summary>
    Dim frm_value_wb As Integer = 0
    Dim form_web1 As New Frm_web1
    Dim form_web2 As New Frm_web2
    ''' <summary>
    ''' The account number and name go into Label2 and Label4. The double-click handler later reuses
    ''' them for its query and passes them to the viewer.
    ''' </summary>
    Public Sub carga_IP(ByVal cuenta_mst As String, ByVal nom_cuenta As String, ByVal status As Boolean)
        Try
            Label2.Text = cuenta_mst
            Label4.Text = nom_cuenta
            ListView1.Items.Clear()
            Dim oitem As ListViewItem
            ListView1.Columns.Clear()
            ' The columns are rebuilt on every call, so repeated calls do not stack duplicate
            ' columns.
            With ListView1.Columns
                .Add("ID", 70, HorizontalAlignment.Left)
                .Add("Area", 250, HorizontalAlignment.Left)
                .Add("Zona", 70, HorizontalAlignment.Left)
            End With
            ' State is above zero only while the recordset is open, so a closed or never-opened
            ' recordset is not closed again.
            If Not rst_cam Is Nothing AndAlso rst_cam.State > 0 Then rst_cam.Close()
            rst_cam = New Recordset
            ' Single quotes in the account are doubled so the value stays inside the SQL string
            ' literal.
            rst_cam.Open("select * from camaraIP where cuenta_mst = '" & Replace(cuenta_mst, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Dim tipo_navegador As String
            ' Every row either opens a viewer and leaves the method, or is added to the list.
            While Not rst_cam.EOF
                If status = True Then
                    tipo_navegador = ""
                    ' The chrome flag is checked first and vlc_player second, so a row with both
                    ' flags True uses the VLC viewer.
                    If Not IsDBNull(rst_cam.Fields("chrome").Value) AndAlso rst_cam.Fields("chrome").Value.ToString = "True" Then
                        tipo_navegador = "chome"
                    End If
                    If Not IsDBNull(rst_cam.Fields("vlc_player").Value) AndAlso rst_cam.Fields("vlc_player").Value.ToString = "True" Then
                        tipo_navegador = "vlc_player"
                    End If
                    ' With neither flag True, the web viewer path is used under the "iexplorer"
                    ' name. Both "iexplorer" and "chome" take the same branch below.
                    If tipo_navegador = "" Then
                        tipo_navegador = "iexplorer"
                    End If
                    ' Any value other than "1" sends control to the Else, which turns status
                    ' False. Later rows then skip this whole block, and the list is shown as a
                    ' dialog.
                    If frm_events.Label21.Text = "1" Then
                        ' The Else of this test, for a null or empty zone, falls back to the
                        ' grabador flag.
                        If Not IsDBNull(rst_cam.Fields("zona").Value) And rst_cam.Fields("zona").Value.ToString <> "" Then
                            ' The row's zone is compared with the last five characters of
                            ' frm_events.Label25 after Valor_Dev and CInt. For example, zona "12"
                            ' matches when that conversion yields 12. Rows that do not match are
                            ' only listed.
                            If CInt(rst_cam.Fields("zona").Value.ToString) = CInt(Valor_Dev(Strings.Right(frm_events.Label25.Text, 5))) Then
                                ' New viewer instances are created before loading, so a viewer
                                ' from an earlier call is not reused.
                                form_web1 = New Frm_web1
                                form_web2 = New Frm_web2
                                Select Case tipo_navegador
                                    Case "vlc_player"
                                        Dim direc_ip As String = rst_cam.Fields("direccion_ip").Value.ToString
                                        form_web2.cargar_web(direc_ip, Label2.Text, Label4.Text, rst_cam.Fields("area").Value.ToString)
                                        ' The viewer is only loaded here, not shown. The choice is
                                        ' kept so Load can show it and hide this list.
                                        frm_value_wb = 2
                                        ' Leaving the loop early skips the list and the dialog, so
                                        ' the recordset is closed here instead of after the loop.
                                        rst_cam.Close()
                                        rst_cam = Nothing
                                        Exit Sub

                                    Case "iexplorer", "chome"
                                        ' Credentials go into the URL only when both usuario and
                                        ' password are non-null and non-empty. Any other
                                        ' combination loads the bare direccion_ip, either in a
                                        ' nested Else or at the fall-through below the Ifs.
                                        If Not IsDBNull(rst_cam.Fields("usuario").Value) Then
                                            If rst_cam.Fields("usuario").Value.ToString <> "" Then
                                                If Not IsDBNull(rst_cam.Fields("password").Value) Then
                                                    If rst_cam.Fields("password").Value.ToString <> "" Then
                                                        form_web1.cargar_web("http://" & rst_cam.Fields("usuario").Value.ToString & ":" & rst_cam.Fields("password").Value.ToString & "@" & rst_cam.Fields("direccion_ip").Value.ToString, Label2.Text, Label4.Text, rst_cam.Fields("area").Value.ToString)
                                                        frm_value_wb = 1
                                                        rst_cam.Close()
                                                        rst_cam = Nothing
                                                        Exit Sub
                                                    Else
                                                        form_web1.cargar_web(rst_cam.Fields("direccion_ip").Value.ToString, Label2.Text, Label4.Text, rst_cam.Fields("area").Value.ToString)
                                                        frm_value_wb = 1
                                                        rst_cam.Close()
                                                        rst_cam = Nothing
                                                        Exit Sub
                                                    End If
                                                End If
                                            Else
                                                form_web1.cargar_web(rst_cam.Fields("direccion_ip").Value.ToString, Label2.Text, Label4.Text, rst_cam.Fields("area").Value.ToString)
                                                frm_value_wb = 1
                                                rst_cam.Close()
                                                rst_cam = Nothing
                                                Exit Sub
                                            End If
                                        End If
                                        ' This is reached when usuario is null, or when usuario is
                                        ' set but password is null.
                                        form_web1.cargar_web(rst_cam.Fields("direccion_ip").Value.ToString, Label2.Text, Label4.Text, rst_cam.Fields("area").Value.ToString)
                                        frm_value_wb = 1
                                        rst_cam.Close()
                                        rst_cam = Nothing
                                        Exit Sub
                                End Select
                            End If
                        Else
                            ' This is the rule for rows without a zone. A camera flagged as
                            ' grabador is opened at once, with the same viewer choice as above.
                            If Not IsDBNull(rst_cam.Fields("grabador").Value) And rst_cam.Fields("grabador").Value.ToString = "True" Then
                                form_web1 = New Frm_web1
                                form_web2 = New Frm_web2
                                Select Case tipo_navegador
                                    Case "vlc_player"
                                        Dim direc_ip As String = rst_cam.Fields("direccion_ip").Value.ToString
                                        form_web2.cargar_web(direc_ip, Label2.Text, Label4.Text, rst_cam.Fields("area").Value.ToString)
                                        frm_value_wb = 2
                                        rst_cam.Close()
                                        rst_cam = Nothing
                                        Exit Sub

                                    Case "iexplorer", "chome"
                                        If Not IsDBNull(rst_cam.Fields("usuario").Value) Then
                                            If rst_cam.Fields("usuario").Value.ToString <> "" Then
                                                If Not IsDBNull(rst_cam.Fields("password").Value) Then
                                                    If rst_cam.Fields("password").Value.ToString <> "" Then
                                                        form_web1.cargar_web("http://" & rst_cam.Fields("usuario").Value.ToString & ":" & rst_cam.Fields("password").Value.ToString & "@" & rst_cam.Fields("direccion_ip").Value.ToString, Label2.Text, Label4.Text, rst_cam.Fields("area").Value.ToString)
                                                        frm_value_wb = 1
                                                        rst_cam.Close()
                                                        rst_cam = Nothing
                                                        Exit Sub
                                                    Else
                                                        form_web1.cargar_web(rst_cam.Fields("direccion_ip").Value.ToString, Label2.Text, Label4.Text, rst_cam.Fields("area").Value.ToString)
                                                        frm_value_wb = 1
                                                        rst_cam.Close()
                                                        rst_cam = Nothing
                                                        Exit Sub
                                                    End If
                                                End If
                                            Else
                                                form_web1.cargar_web(rst_cam.Fields("direccion_ip").Value.ToString, Label2.Text, Label4.Text, rst_cam.Fields("area").Value.ToString)
                                                frm_value_wb = 1
                                                rst_cam.Close()
                                                rst_cam = Nothing
                                                Exit Sub
                                            End If
                                        End If
                                        form_web1.cargar_web(rst_cam.Fields("direccion_ip").Value.ToString, Label2.Text, Label4.Text, rst_cam.Fields("area").Value.ToString)
                                        frm_value_wb = 1
                                        rst_cam.Close()
                                        rst_cam = Nothing
                                        Exit Sub
                                End Select
                            End If

                        End If
                    Else
                        ' Setting this parameter to False stops the per-row checks for the
                        ' remaining rows and makes the method show the dialog at the end.
                        status = False
                    End If
                End If
                ' The first column holds the id. The double-click handler sends it back to the
                ' database through FocusedItem.Text.
                oitem = ListView1.Items.Add(rst_cam.Fields("id").Value.ToString)
                ' SubItems.Add creates the subitem with the text "1", which is then overwritten
                ' with the area; the next line does the same with "2" and the zone.
                oitem.SubItems.Add(CStr(1)).Text = rst_cam.Fields("area").Value.ToString
                oitem.SubItems.Add(CStr(2)).Text = rst_cam.Fields("zona").Value.ToString
                rst_cam.MoveNext()
            End While
            ' This is reached only when no row opened a viewer.
            rst_cam.Close()
            rst_cam = Nothing
            ' When status stays True and no row matched, the list is filled but this method does
            ' not show the form.
            If status = False Then
                TopLevel = True
                ' ShowDialog blocks until the form closes and triggers Load. At that point
                ' frm_value_wb is normally 0, so the list stays visible.
                ShowDialog()
            End If
        Catch ex As Exception
            ' Any error, such as a non-numeric zone in CInt or a failed query, is shown in a
            ' message box, and the method returns without showing the dialog.
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub Frm_lst_IP_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The recordset may already be Nothing, because carga_IP releases it on every normal exit.
        If Not rst_cam Is Nothing Then
            If rst_cam.State > 0 Then rst_cam.Close()
            rst_cam = Nothing
        End If
    End Sub

    ''' <summary>
    ''' This opens the selected camera in a non-modal viewer, with the same viewer and credential
    ''' rules that carga_IP uses.
    ''' </summary>
    Private Sub ListView1_DoubleClick(sender As System.Object, e As System.EventArgs) Handles ListView1.DoubleClick
        Try
            ' Fresh viewer instances on each double-click let several camera windows stay open
            ' together.
            form_web1 = New Frm_web1
            form_web2 = New Frm_web2
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    Dim rst_aux As New Recordset

                    ' The row is looked up by the account in Label2 and the focused item's id,
                    ' with quotes doubled in both.
                    rst_aux.Open("select * from camaraIP where cuenta_mst = '" & Replace(Label2.Text, "'", "''") & "'and id = '" & Replace(ListView1.FocusedItem.Text, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If Not rst_aux.EOF Then
                        Dim tipo_navegador As String = ""
                        If Not IsDBNull(rst_aux.Fields("chrome").Value) AndAlso rst_aux.Fields("chrome").Value.ToString = "True" Then
                            tipo_navegador = "chome"
                        End If
                        If Not IsDBNull(rst_aux.Fields("vlc_player").Value) AndAlso rst_aux.Fields("vlc_player").Value.ToString = "True" Then
                            tipo_navegador = "vlc_player"
                        End If
                        If tipo_navegador = "" Then
                            tipo_navegador = "iexplorer"
                        End If
                        Select Case tipo_navegador
                            Case "vlc_player"
                                Dim direc_ip As String = rst_aux.Fields("direccion_ip").Value.ToString
                                form_web2.cargar_web(direc_ip, Label2.Text, Label4.Text, rst_aux.Fields("area").Value.ToString)
                                form_web2.Show()

                            Case "iexplorer", "chome"
                                ' mostrado records whether a branch already showed the viewer.
                                ' Without it, a null usuario, or a set usuario with a null
                                ' password, would show nothing.
                                Dim mostrado As Boolean = False
                                If Not IsDBNull(rst_aux.Fields("usuario").Value) Then
                                    If rst_aux.Fields("usuario").Value.ToString <> "" Then
                                        If Not IsDBNull(rst_aux.Fields("password").Value) Then
                                            If rst_aux.Fields("password").Value.ToString <> "" Then
                                                form_web1.cargar_web("http://" & rst_aux.Fields("usuario").Value.ToString & ":" & rst_aux.Fields("password").Value.ToString & "@" & rst_aux.Fields("direccion_ip").Value.ToString, Label2.Text, Label4.Text, rst_aux.Fields("area").Value.ToString)
                                                form_web1.Show()
                                                mostrado = True
                                            Else
                                                form_web1.cargar_web(rst_aux.Fields("direccion_ip").Value.ToString, Label2.Text, Label4.Text, rst_aux.Fields("area").Value.ToString)
                                                form_web1.Show()
                                                mostrado = True
                                            End If
                                        End If
                                    Else
                                        form_web1.cargar_web(rst_aux.Fields("direccion_ip").Value.ToString, Label2.Text, Label4.Text, rst_aux.Fields("area").Value.ToString)
                                        form_web1.Show()
                                        mostrado = True
                                    End If
                                End If
                                ' When nothing was shown yet, the bare direccion_ip is loaded,
                                ' matching the fall-through in carga_IP.
                                If Not mostrado Then
                                    form_web1.cargar_web(rst_aux.Fields("direccion_ip").Value.ToString, Label2.Text, Label4.Text, rst_aux.Fields("area").Value.ToString)
                                    form_web1.Show()
                                End If
                        End Select
                    End If
                    rst_aux.Close()
                    rst_aux = Nothing
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' The language setup runs first, so the text is set before the form is displayed.
    ''' </summary>
    Private Sub Frm_lst_IP_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        lengua.lgj_frm_lst_ip()
        ' This is an unopened recordset. Its State is 0, so the check at the start of carga_IP and
        ' the close handler do not call Close on it.
        rst_cam = New Recordset
        ' When carga_IP already loaded a viewer, this form hides itself and shows that viewer in
        ' its place.
        If frm_value_wb > 0 Then
            Me.Hide()
            If frm_value_wb = 1 Then
                form_web1.Show()
            ElseIf frm_value_wb = 2 Then
                form_web2.Show()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Showing the form makes it visible again after Load hid it, so it is hidden once more when a
    ''' viewer was chosen.
    ''' </summary>
    Private Sub Frm_lst_IP_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        If frm_value_wb > 0 Then Me.Hide()
    End Sub
End Class

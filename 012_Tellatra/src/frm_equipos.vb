' Lets the user browse the devices registered for a client's systems. On load, ComboBox2 is filled
' with clients from the main connection, and a second connection to the reg_equipos database is
' opened into the shared dbs_reg_equipos. Choosing a client fills ComboBox1 with that client's
' systems, and choosing a system fills ListView1 with its devices, one row per device. Both
' queries filter on the last four characters of the ComboBox2 entry, which hold the client
' account. The shared connection is closed when the form closes, so these queries depend on
' running between load and close.
Imports ADODB
Public Class frm_equipos
    Dim lengua As New lenguaje
    ''' <summary>
    ''' Rebuilds ListView1 from the sistemas/dispositivos join for the selected client. When
    ''' ComboBox1 holds a system, it also filters on that system's id; when ComboBox1 is empty,
    ''' every device of every system of the client is listed.
    ''' </summary>
    Private Sub actualiza_lv1()
        Try
            ListView1.Items.Clear()
            Dim ini As New Integer
            Dim fin As New Integer
            Dim dig As New Integer
            Dim resultid As New Integer
            ' The id is cut from a ComboBox1 entry shaped "equipo(id)", as built by carga_cb1, and
            ' a second "(" or ")" is preferred when one exists. For example, "Router(42)" gives
            ' ini 7, fin 10 and dig 3, so Right takes "(42)" and num_text returns 42. Empty text
            ' gives 0, but the unfiltered query below is used in that case.
            ini = InStr(ComboBox1.Text, "(")
            If (InStr(ini + 1, ComboBox1.Text, "(")) <> 0 Then
                ini = InStr(ini + 1, ComboBox1.Text, "(")
            End If
            fin = InStr(ComboBox1.Text, ")")
            If (InStr(fin + 1, ComboBox1.Text, ")")) <> 0 Then
                fin = InStr(fin + 1, ComboBox1.Text, ")")
            End If
            dig = fin - ini
            resultid = num_text(Microsoft.VisualBasic.Right(ComboBox1.Text, dig + 1))

            Dim rs As New ADODB.Recordset
            ' Quotes in the account are doubled so the text can sit inside the SQL string literal,
            ' while resultid is an Integer and is concatenated as it is.
            If ComboBox1.Text <> "" Then
                rs.Open("select lv_tmp1.cuenta_mst,lv_tmp1.id, lv_tmp2.* from sistemas as lv_tmp1 inner join dispositivos as lv_tmp2 on lv_tmp2.id_sistema = lv_tmp1.id  and lv_tmp1.cuenta_mst = '" & Replace(Microsoft.VisualBasic.Right(ComboBox2.Text, 4), "'", "''") & "' and lv_tmp1.id = " & resultid, dbs_reg_equipos, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Else
                rs.Open("select lv_tmp1.cuenta_mst,lv_tmp1.id, lv_tmp2.* from sistemas as lv_tmp1 inner join dispositivos as lv_tmp2 on lv_tmp2.id_sistema = lv_tmp1.id  and lv_tmp1.cuenta_mst = '" & Replace(Microsoft.VisualBasic.Right(ComboBox2.Text, 4), "'", "''") & "'", dbs_reg_equipos, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            End If
            Dim lvi As ListViewItem

            Do While Not rs.EOF
                ' Columns are filled in a fixed order with the device id last at subitem 17, so
                ' the ListView1 column layout has to follow this sequence.
                lvi = Me.ListView1.Items.Add(rs.Fields("nombre").Value.ToString)
                lvi.SubItems.Add(1).Text = rs.Fields("marca").Value.ToString
                lvi.SubItems.Add(2).Text = rs.Fields("serie").Value.ToString
                lvi.SubItems.Add(3).Text = rs.Fields("modelo").Value.ToString
                lvi.SubItems.Add(4).Text = rs.Fields("version").Value.ToString
                lvi.SubItems.Add(5).Text = rs.Fields("direccion_ip").Value.ToString
                lvi.SubItems.Add(6).Text = rs.Fields("mask").Value.ToString
                lvi.SubItems.Add(7).Text = rs.Fields("gateway").Value.ToString
                lvi.SubItems.Add(8).Text = rs.Fields("direccion_mac").Value.ToString
                lvi.SubItems.Add(9).Text = rs.Fields("dns").Value.ToString
                lvi.SubItems.Add(10).Text = rs.Fields("fecha_install").Value.ToString
                lvi.SubItems.Add(11).Text = rs.Fields("cod_activo").Value.ToString
                lvi.SubItems.Add(12).Text = rs.Fields("usuario").Value.ToString
                lvi.SubItems.Add(13).Text = rs.Fields("password").Value.ToString
                lvi.SubItems.Add(14).Text = rs.Fields("ubicacion").Value.ToString
                lvi.SubItems.Add(15).Text = rs.Fields("detalles").Value.ToString
                lvi.SubItems.Add(16).Text = rs.Fields("estado").Value.ToString
                lvi.SubItems.Add(17).Text = rs.Fields("id").Value.ToString
                rs.MoveNext()
            Loop

            If Not rs Is Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If

        Catch ex As System.Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Builds an integer from the digits of the text read left to right, skipping every non-numeric
    ''' character. For example, "(42)" gives 0*10+4 = 4, then 4*10+2 = 42. Text with no digits gives
    ''' 0.
    ''' </summary>
    Private Function num_text(ByVal [text] As String) As Integer
        Dim total As New Integer
        Total = 0
        Dim ca As New Integer
        For ca = 1 To text.Length
            If IsNumeric(Mid(text, ca, 1)) Then
                Total = Total * 10 + CInt(Mid(text, ca, 1))
            End If
        Next
        num_text = Total
    End Function

    Private Sub ToolStripMenuItem1_Click(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Reloads the systems for the newly chosen client. When the client is cleared, ComboBox1 is
    ''' emptied with its SelectedIndexChanged handler detached, so the clear does not run
    ''' ComboBox1_SelectedIndexChanged. The handler is reattached in Finally even if Clear throws.
    ''' </summary>
    Private Sub ComboBox2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox2.SelectedIndexChanged
        Try
            If ComboBox2.Text <> "" Then
                carga_cb1(Microsoft.VisualBasic.Right(ComboBox2.Text, 4))
            Else
                RemoveHandler ComboBox1.SelectedIndexChanged, AddressOf ComboBox1_SelectedIndexChanged
                Try
                    ComboBox1.Items.Clear()
                Finally
                    AddHandler ComboBox1.SelectedIndexChanged, AddressOf ComboBox1_SelectedIndexChanged
                End Try
                ListView1.Items.Clear()
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Fills ComboBox1 with a leading blank entry, which returns actualiza_lv1 to the all-systems
    ''' query when chosen, followed by one "equipo(id)" entry per system. The account filter is read
    ''' from ComboBox2's text, and the query needs dbs_reg_equipos opened by frm_equipos_Load.
    ''' </summary>
    Friend Sub carga_cb1(cuenta As String)
        Try
            If ComboBox2.Text <> "" Then
                ComboBox1.Items.Clear()
                ComboBox1.Items.Add("")

                Dim rs As New ADODB.Recordset
                rs.Open("select cuenta_mst,equipo,id from sistemas where cuenta_mst = '" & Replace(Microsoft.VisualBasic.Right(ComboBox2.Text, 4), "'", "''") & "'", dbs_reg_equipos, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                '''''''ESTA DEBE SER LA DEL REG EQUIPOS
                Do While Not rs.EOF
                    ComboBox1.Items.Add(rs.Fields("equipo").Value.ToString & "(" & rs.Fields("id").Value.ToString & ")")
                    rs.MoveNext()
                Loop

                If Not rs Is Nothing Then
                    If rs.State > 0 Then
                        rs.Close()
                    End If
                    rs = Nothing
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Client entries are stored as "nombre - cuenta". The other handlers rely on this shape when
    ''' they cut the account as the last four characters and the name by dropping the last seven.
    ''' </summary>
    Private Sub frm_equipos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            lengua.lgj_frm_equip_gen()
            ComboBox2.Items.Clear()
            ComboBox2.Items.Add("")
            ComboBox1.Items.Clear()
            Dim rs As New ADODB.Recordset

            rs.Open("select cuenta,nombre from cliente", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Do While Not rs.EOF
                ComboBox2.Items.Add(rs.Fields("nombre").Value.ToString & " - " & rs.Fields("cuenta").Value.ToString)
                rs.MoveNext()
            Loop
            rs.Close()
            rs = Nothing

            ' The connection opened here is shared with carga_cb1 and actualiza_lv1 through
            ' dbs_reg_equipos, and it is released by frm_equipos_FormClosed.
            dbs_reg_equipos = New ADODB.Connection
            carga_db(dbs_reg_equipos, "reg_equipos")

        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lists devices only after a client is chosen; otherwise it warns in English or Spanish
    ''' depending on idioma.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        Try
            If ComboBox2.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Choose the Client", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("Elija un CLiente", MsgBoxStyle.Exclamation)
                End If
            Else
                actualiza_lv1()
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            If ComboBox2.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Choose the Client", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("Elija un CLiente", MsgBoxStyle.Exclamation)
                End If
            Else
                ' Splits the client entry back into name and account. For "Norte - 0012" (length
                ' 12), Left keeps 12-7 = 5 characters, "Norte", and Right takes "0012". The seven
                ' dropped characters are " - " plus the four-character account.
                Frm_system.carga_cliente_device(Microsoft.VisualBasic.Left(ComboBox2.Text, Len(ComboBox2.Text) - 7), Microsoft.VisualBasic.Right(ComboBox2.Text, 4))
                Frm_system.TopLevel = True
                Frm_system.ShowDialog()
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Closes the shared reg_equipos connection only when its State is above zero, meaning it is
    ''' open, and then releases the reference either way.
    ''' </summary>
    Private Sub frm_equipos_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            If Not dbs_reg_equipos Is Nothing Then
                If dbs_reg_equipos.State > 0 Then
                    dbs_reg_equipos.Close()
                End If
                dbs_reg_equipos = Nothing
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
    ''' Shows the report form modally, so control returns here only after it closes.
    ''' </summary>
    Private Sub ReportesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReportesToolStripMenuItem.Click
        Try
            frm_report_eq.TopLevel = True
            frm_report_eq.ShowDialog()
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
End Class

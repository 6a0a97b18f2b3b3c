''' <summary>
''' Lists the stored photos for one account and part number and previews the chosen one. carga_ip is
''' the entry point. It checks base_ver for a schema named images_log and calls carga_db with a new
''' connection. If Existe then returns true, it queries images_hst for at most 1000 rows, fills the
''' list with date, time, file location and id, and shows the form modally. Clicking a row downloads
''' that row's picture over HTTP from port 8031 on host_est.
''' </summary>
Public Class frm_cam_list
    Dim lengua As New lenguaje
    Public Sub carga_ip(ByVal cuenta_mst As String, ByVal num_part As String, ByVal nom_cuenta As String)
        ' Val reads only the leading numeric text, so "12abc" gives 12 and non-numeric text gives
        ' 0. CInt then rounds the result to an Integer.
        Dim part_num_x As Integer = CInt(Val(num_part))
        Dim rec, rec1 As ADODB.Recordset, conx As ADODB.Connection
        Try
            lengua.lgj_frm_img_list()
            Label1.Text = cuenta_mst
            Label2.Text = nom_cuenta
            Try
                conx = New ADODB.Connection
                rec = New ADODB.Recordset
                ' A returned row means the schema is present. EOF means it is absent, and the user
                ' gets a no-photos message in the language held in idioma.
                rec.Open("select schema_name from schemata WHERE schema_name = 'images_log'", base_ver)
                If Not rec.EOF Then
                    If carga_db(conx, "images_log") Then
                    Else
                    End If
                Else
                    If idioma = "English" Then
                        MsgBox("There are no Client Entered Photos", vbExclamation)
                    Else
                        MsgBox("No Existen Fotos Ingresadas del Cliente", vbExclamation)
                    End If
                    If Not conx Is Nothing Then
                        If conx.State > 0 Then
                            conx.Close()
                        End If
                        conx = Nothing
                    End If
                End If
                rec.Close()
                rec = Nothing
                ' The listing step depends only on what Existe returns, not on which branch the
                ' schema check took.
                If Existe("images_hst", "images_log") Then
                    Me.Cursor = Cursors.WaitCursor
                    ListView1.Items.Clear()
                    rec1 = New ADODB.Recordset
                    Dim cmd As New ADODB.Command
                    cmd.ActiveConnection = conx
                    ' Sorting by id descending puts the highest ids first, and the query returns
                    ' at most 1000 rows.
                    cmd.CommandText = "select * from images_hst where cuenta_mst = ? and num_part = " & part_num_x & " order by id desc limit 1000"
                    ' Math.Max keeps the declared parameter size at least 1, so an empty account
                    ' still gets a valid size. Appending "" turns Nothing into an empty string.
                    cmd.Parameters.Append(cmd.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(cuenta_mst)), cuenta_mst & ""))
                    rec1.Open(cmd, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    Do While Not rec1.EOF = True
                        ' Each row becomes one item whose text is fecha. The three Add calls
                        ' create sub-items 1 to 3 (hora, file_ubic, id), so file_ubic sits at
                        ' index 2, where the click handler reads it.
                        Dim item = ListView1.Items.Add(rec1.Fields("fecha").Value.ToString)
                        With item
                            .SubItems.Add(1).Text = CStr(rec1.Fields("hora").Value.ToString)
                            .SubItems.Add(2).Text = CStr(rec1.Fields("file_ubic").Value.ToString)
                            .SubItems.Add(3).Text = CStr(rec1.Fields("id").Value.ToString)
                        End With
                        rec1.MoveNext()
                    Loop
                    If Not rec1 Is Nothing Then
                        If rec1.State > 0 Then
                            rec1.Close()
                        End If
                        rec1 = Nothing
                    End If
                    If Not conx Is Nothing Then
                        If conx.State > 0 Then
                            conx.Close()
                        End If
                        conx = Nothing
                    End If
                    Me.Cursor = Cursors.Default
                    ' ShowDialog blocks until the form closes and runs only after the recordset
                    ' and connection have been released.
                    Me.ShowDialog()
                End If
            Catch ex As Exception
                ' The inner handler releases rec1 and conx and restores the cursor, so a failure
                ' while listing does not leave the wait cursor showing.
                MsgBox(ex.Message)
                If Not rec1 Is Nothing Then
                    If rec1.State > 0 Then
                        rec1.Close()
                    End If
                    rec1 = Nothing
                End If
                If Not conx Is Nothing Then
                    If conx.State > 0 Then
                        conx.Close()
                    End If
                    conx = Nothing
                End If
                Err.Clear()
                Me.Cursor = Cursors.Default
            End Try
        Catch ex As Exception
            ' The outer handler also releases rec, which is still open if the schema lookup itself
            ' fails.
            MsgBox(ex.Message)
            If Not rec Is Nothing Then
                If rec.State > 0 Then
                    rec.Close()
                End If
                rec = Nothing
            End If
            If Not rec1 Is Nothing Then
                If rec1.State > 0 Then
                    rec1.Close()
                End If
                rec1 = Nothing
            End If
            If Not conx Is Nothing Then
                If conx.State > 0 Then
                    conx.Close()
                End If
                conx = Nothing
            End If
            Err.Clear()
        End Try
    End Sub

    Private Sub frm_cam_list_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_img_list()
    End Sub

    Private Sub ListView1_Click(sender As Object, e As EventArgs) Handles ListView1.Click
        Try
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    PictureBox1.Image = Nothing
                    PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
                    PictureBox1.Load("http://" & host_est & ":8031/images/" & ListView1.FocusedItem.SubItems(2).Text)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        ' Closing the form ends ShowDialog and returns control from carga_ip.
        Me.Close()
    End Sub
End Class

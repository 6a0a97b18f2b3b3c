' Lists every partition from the particiones table with a checkbox that shows whether it is linked
' to one route in rutas_asigned, and checking or unchecking a box inserts or deletes that link.
' cargar_evento must run first: it puts the route id in Label1 and the route name in Label2, and
' the check handler reads both back as query values. Every query goes through consulta, which
' binds values to ? placeholders in order. The partition recordset is kept in a field so the close
' handler can release it.
Namespace Rastreador_GPS_Gmap_Tellatra
Public Class frm_aplicar_horarios
    Dim rst_part As ADODB.Recordset
    Dim lengua As New lenguaje
    Dim evento_local As String = ""
    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub frm_aplicar_horarios_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If rst_part IsNot Nothing AndAlso rst_part.State = ADODB.ObjectStateEnum.adStateOpen Then rst_part.Close()
        rst_part = Nothing
    End Sub

    ''' <summary>
    ''' Builds an unexecuted command on the shared connection and appends one adVarWChar input
    ''' parameter per value, bound positionally to the ? marks. For example, values "7" and "2" fill
    ''' the first and second ?. The size is at least 1 so an empty string still gets a valid length.
    ''' Callers either open a recordset on the result or call Execute.
    ''' </summary>
    Private Function consulta(sql As String, ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
        Next
        Return cmd
    End Function

    Friend Sub cargar_evento(id_disp As String, nombre As String)
        Try
            lengua.lgj_frm_aplica_horarios()
            Label1.Text = id_disp
            Label2.Text = nombre
            If idioma = "English" Then
                SalirToolStripMenuItem.Text = "Exit"
                Me.Text = "Client Routes"
                ListView1.Columns(0).Text = "Account"
                ListView1.Columns(1).Text = "Account Name"
                ListView1.Columns(2).Text = "Part Number"
                ListView1.Columns(3).Text = "Partition Name"
            End If
            ListView1.Items.Clear()
            ' Closing any earlier recordset lets cargar_evento be called again to reload the list.
            If rst_part IsNot Nothing AndAlso rst_part.State = ADODB.ObjectStateEnum.adStateOpen Then rst_part.Close()
            rst_part = New ADODB.Recordset
            rst_part.Open("select num_part, particion, cuenta_mst, nom_cuenta from particiones", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do Until rst_part.EOF
                Dim dato As New ADODB.Recordset
                ' The values must follow the placeholder order id_ruta, cuenta_mst, num_part. Any
                ' matching row means this partition is already assigned to the route.
                dato.Open(consulta("select cuenta_mst,num_part,id_ruta from rutas_asigned where id_ruta = ? and cuenta_mst = ? and num_part = ?", Label1.Text, (rst_part.Fields("cuenta_mst").Value).ToString, (rst_part.Fields("num_part").Value).ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not dato.EOF Then
                    Dim cuenta As ListViewItem
                    cuenta = ListView1.Items.Add((rst_part.Fields("cuenta_mst").Value).ToString)
                    cuenta.SubItems.Add(1).Text = (rst_part.Fields("nom_cuenta").Value).ToString
                    cuenta.SubItems.Add(2).Text = (rst_part.Fields("num_part").Value).ToString
                    cuenta.SubItems.Add(3).Text = (rst_part.Fields("particion").Value).ToString
                    ' Setting Checked raises ItemCheck. That handler only writes to the database
                    ' when ListView1.Focus() returns True.
                    cuenta.Checked = True
                Else
                    Dim cuenta As ListViewItem
                    cuenta = ListView1.Items.Add((rst_part.Fields("cuenta_mst").Value).ToString)
                    cuenta.SubItems.Add(1).Text = (rst_part.Fields("nom_cuenta").Value).ToString
                    cuenta.SubItems.Add(2).Text = (rst_part.Fields("num_part").Value).ToString
                    cuenta.SubItems.Add(3).Text = (rst_part.Fields("particion").Value).ToString
                    cuenta.Checked = False
                End If
                dato.Close()
                dato = Nothing
                rst_part.MoveNext()
            Loop
        Catch ex As Exception
            ' If a query fails partway through the loop, the rows already added stay in the list.
            Err.Clear()
            MsgBox("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' ItemCheck fires before the state changes, so Checked still holds the old value. False means
    ''' the box is being checked, which adds the assignment. True means it is being unchecked, which
    ''' removes it.
    ''' </summary>
    Private Sub ListView1_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles ListView1.ItemCheck
        Try
            If ListView1.Items.Count > 0 Then
                If ListView1.Focus Then
                    If ListView1.Items(e.Index).Checked = False Then
                        Dim dato As New ADODB.Recordset
                        dato.Open(consulta("select cuenta_mst,num_part,id_ruta from rutas_asigned where cuenta_mst = ? and num_part = ? and id_ruta = ?", ListView1.Items(e.Index).Text, ListView1.Items(e.Index).SubItems(2).Text, Label1.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        ' The insert runs only when no row exists, so a partition is never
                        ' assigned twice to the same route.
                        If dato.EOF Then
                            ' Columns follow the list layout: account in Text, account name in
                            ' subitem 1, part number in subitem 2 and partition name in subitem 3.
                            ' The route name comes from Label2.
                            consulta("insert into rutas_asigned (cuenta_mst,num_part,id_ruta,nm_ruta,nom_cuenta,particion)values (?,?,?,?,?,?)", ListView1.Items(e.Index).Text, ListView1.Items(e.Index).SubItems(2).Text, Label1.Text, Label2.Text, ListView1.Items(e.Index).SubItems(1).Text, ListView1.Items(e.Index).SubItems(3).Text).Execute()
                        End If
                        dato.Close()
                        dato = Nothing
                    ElseIf ListView1.Items(e.Index).Checked = True Then
                        consulta("delete from rutas_asigned where id_ruta = ? and cuenta_mst = ? and num_part = ?", Label1.Text, ListView1.Items(e.Index).Text, ListView1.Items(e.Index).SubItems(2).Text).Execute()
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub
End Class
End Namespace

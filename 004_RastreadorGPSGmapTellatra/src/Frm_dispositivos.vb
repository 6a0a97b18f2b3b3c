Namespace Rastreador_GPS_Gmap_Tellatra
''' <summary>
''' The GPS devices (disp_gps). A device is known by id_disp, the id its positions carry in gps_reg,
''' and has a name (shown on the map), a phone and the route (rutas) it follows. The route list is
''' reloaded by Frm_rutas when it closes.
''' </summary>
Public Class Frm_dispositivos
    Dim lengua As New lenguaje

    Private Function consulta(sql As String, ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
        Next
        Return cmd
    End Function

    Private Sub Frm_dispositivos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            lengua.lgj_frm_dispositivos()
            TextBox1.Text = ""
            TextBox2.Text = ""
            TextBox3.Text = ""
            carga_cb1()
            acti_lv1()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the route list with "id - nombre" for every row of rutas.
    ''' </summary>
    Friend Sub carga_cb1()
        Try
            ComboBox1.Items.Clear()
            Dim rst As New ADODB.Recordset
            rst.Open("select id, nombre from rutas", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do Until rst.EOF
                ComboBox1.Items.Add(rst.Fields("id").Value.ToString & " - " & rst.Fields("nombre").Value.ToString)
                rst.MoveNext()
            Loop
            rst.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub acti_lv1()
        Try
            ListView1.Items.Clear()
            Dim rst As New ADODB.Recordset
            rst.Open("select id, id_disp, name, phone, nm_ruta from disp_gps", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do Until rst.EOF
                Dim lvi1 As ListViewItem = ListView1.Items.Add(rst.Fields("id").Value.ToString)
                lvi1.SubItems.Add(rst.Fields("id_disp").Value.ToString)
                lvi1.SubItems.Add(rst.Fields("name").Value.ToString)
                lvi1.SubItems.Add(rst.Fields("phone").Value.ToString)
                lvi1.SubItems.Add(rst.Fields("nm_ruta").Value.ToString)
                rst.MoveNext()
            Loop
            rst.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Saves the device: a new id_disp is added, a known one gets the name, phone and route given.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            If TextBox1.Text <> "" And TextBox2.Text <> "" Then
                Dim id_ruta As String = ""
                Dim nm_ruta As String = ""
                If ComboBox1.Text <> "" Then
                    Dim ruta() As String = Split(ComboBox1.Text, " - ", 2)
                    id_ruta = ruta(0)
                    nm_ruta = ruta(1)
                End If
                Dim dato As New ADODB.Recordset
                dato.Open(consulta("select id_disp from disp_gps where id_disp = ?", TextBox1.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If dato.EOF Then
                    consulta("insert into disp_gps (id_disp,name,phone,id_ruta,nm_ruta) values (?,?,?,?,?)", TextBox1.Text, TextBox2.Text, TextBox3.Text, id_ruta, nm_ruta).Execute()
                Else
                    consulta("update disp_gps set name = ?, phone = ?, id_ruta = ?, nm_ruta = ? where id_disp = ?", TextBox2.Text, TextBox3.Text, id_ruta, nm_ruta, TextBox1.Text).Execute()
                End If
                dato.Close()
                dato = Nothing
                TextBox1.Text = ""
                TextBox2.Text = ""
                TextBox3.Text = ""
                ComboBox1.SelectedIndex = -1
                acti_lv1()
            Else
                If idioma = "English" Then
                    MsgBox("You must fill out the required fields")
                Else
                    MsgBox("Debe llenar los campos Obligatorios")
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            If ListView1.SelectedItems.Count > 0 Then
                Dim a1 As MsgBoxResult
                If idioma = "English" Then
                    a1 = MsgBox("You Want to Delete Register", MsgBoxStyle.YesNo, "Delete")
                Else
                    a1 = MsgBox("Desea Eliminar el Registro", MsgBoxStyle.YesNo, "Borrar")
                End If
                If a1 = MsgBoxResult.Yes Then
                    consulta("delete from disp_gps where id = ?", ListView1.SelectedItems(0).Text).Execute()
                    acti_lv1()
                End If
            Else
                If idioma = "English" Then
                    MsgBox("Choose a record to delete")
                Else
                    MsgBox("Elija un registro para eliminar")
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub RutasToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RutasToolStripMenuItem.Click
        Frm_rutas.TopLevel = True
        Frm_rutas.ShowDialog()
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub
End Class
End Namespace

Imports ADODB
''' <summary>
''' The IP cameras of the account open in frm_client (camaraIP): address, area, login, the viewer
''' (chrome / vlc_player flags), the recorder flag and the zone whose alarms open it (Frm_lst_IP,
''' 001). A row picked in the list is edited; otherwise Save adds one.
''' </summary>
Public Class Frm_Cam_IP
    Dim lengua As New lenguaje
    Dim id_cam As String = ""

    Private Function comando_sql(sql As String, ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, valor))
        Next
        Return cmd
    End Function

    Private Sub Frm_Cam_IP_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_camara_ip()
        Label2.Text = frm_client.Label1.Text
        Label4.Text = frm_client.TextBox1.Text
        Try
            limpia()
            ComboBox1.Items.Clear()
            Dim rst As New ADODB.Recordset
            rst.Open(comando_sql("select distinct zona from zonas where cuenta_mst = ? order by zona", Label2.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While Not rst.EOF
                ComboBox1.Items.Add(rst.Fields("zona").Value.ToString)
                rst.MoveNext()
            Loop
            rst.Close()
            actualiza_lv1()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub limpia()
        id_cam = ""
        TextBox1.Text = ""
        TextBox2.Text = ""
        TextBox3.Text = ""
        TextBox4.Text = ""
        ComboBox1.Text = ""
        CheckBox1.Checked = False
        CheckBox2.Checked = False
        CheckBox3.Checked = False
    End Sub

    Private Sub actualiza_lv1()
        ListView1.Items.Clear()
        Dim rst As New ADODB.Recordset
        rst.Open(comando_sql("select * from camaraIP where cuenta_mst = ? order by area", Label2.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
        Do While Not rst.EOF
            Dim item As ListViewItem = ListView1.Items.Add(rst.Fields("area").Value.ToString)
            item.SubItems.Add(rst.Fields("direccion_IP").Value.ToString)
            item.SubItems.Add(rst.Fields("zona").Value.ToString)
            item.SubItems.Add(rst.Fields("id").Value.ToString)
            rst.MoveNext()
        Loop
        rst.Close()
    End Sub

    Private Sub ListView1_Click(sender As Object, e As EventArgs) Handles ListView1.Click
        Try
            If ListView1.FocusedItem Is Nothing Then Exit Sub
            Dim rst As New ADODB.Recordset
            rst.Open(comando_sql("select * from camaraIP where id = ?", ListView1.FocusedItem.SubItems(3).Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If Not rst.EOF Then
                id_cam = rst.Fields("id").Value.ToString
                TextBox1.Text = rst.Fields("direccion_IP").Value.ToString
                TextBox2.Text = rst.Fields("area").Value.ToString
                TextBox3.Text = rst.Fields("usuario").Value.ToString
                TextBox4.Text = rst.Fields("password").Value.ToString
                ComboBox1.Text = rst.Fields("zona").Value.ToString
                CheckBox1.Checked = (rst.Fields("chrome").Value.ToString = "True")
                CheckBox2.Checked = (rst.Fields("vlc_player").Value.ToString = "True")
                CheckBox3.Checked = (rst.Fields("grabador").Value.ToString = "True")
            End If
            rst.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            If TextBox1.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter the Camera Address", MsgBoxStyle.Critical, "Error")
                Else
                    MsgBox("Ingrese la Dirección de la Cámara", MsgBoxStyle.Critical, "Error")
                End If
                Exit Sub
            End If
            Dim valores() As String = {Label4.Text, valida_textbox_cam_ip(TextBox1.Text), TextBox2.Text, TextBox3.Text, valida_textbox_cam_ip(TextBox4.Text), ComboBox1.Text, CStr(CheckBox1.Checked), CStr(CheckBox2.Checked), CStr(CheckBox3.Checked), Label2.Text}
            If id_cam = "" Then
                comando_sql("insert into camaraIP (nom_cuenta, direccion_IP, area, usuario, password, zona, chrome, vlc_player, grabador, cuenta_mst) values (?,?,?,?,?,?,?,?,?,?)", valores).Execute()
            Else
                comando_sql("update camaraIP set nom_cuenta = ?, direccion_IP = ?, area = ?, usuario = ?, password = ?, zona = ?, chrome = ?, vlc_player = ?, grabador = ? where cuenta_mst = ? and id = ?", valores.Concat({id_cam}).ToArray()).Execute()
            End If
            If idioma = "English" Then
                hist_aud(Label2.Text, "001", "CONFIGURATION CHANGE", "IP CAMERA " & TextBox2.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            Else
                hist_aud(Label2.Text, "001", "CAMBIO CONFIGURACION", "CAMARA IP " & TextBox2.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            End If
            limpia()
            actualiza_lv1()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            If ListView1.SelectedItems.Count = 0 Then
                If idioma = "English" Then
                    MsgBox("Choose a Camera to Delete", MsgBoxStyle.Critical, "Error")
                Else
                    MsgBox("Elija una Cámara para Eliminar", MsgBoxStyle.Critical, "Error")
                End If
                Exit Sub
            End If
            comando_sql("delete from camaraIP where cuenta_mst = ? and id = ?", Label2.Text, ListView1.FocusedItem.SubItems(3).Text).Execute()
            If idioma = "English" Then
                hist_aud(Label2.Text, "001", "CONFIGURATION CHANGE", "DELETE IP CAMERA " & ListView1.FocusedItem.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            Else
                hist_aud(Label2.Text, "001", "CAMBIO CONFIGURACION", "ELIMINA CAMARA IP " & ListView1.FocusedItem.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            End If
            limpia()
            actualiza_lv1()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub
End Class

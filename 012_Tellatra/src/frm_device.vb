Imports ADODB
''' <summary>
''' Devices (reg_equipos.dispositivos) of one system of an account, opened from Frm_system's context menu
''' through carga_device; frm_equipos lists them by system.
''' </summary>
Public Class frm_device
    Dim lengua As New lenguaje
    Dim id_sistema As String = ""
    Dim cuenta_device As String = ""
    Dim id_device As String = ""

    Friend Sub carga_device(ByVal sistema As String, ByVal id_sis As String, ByVal cuenta As String, ByVal cliente As String)
        id_sistema = id_sis
        cuenta_device = cuenta
        Label16.Text = sistema
        Label17.Text = cliente & " - " & cuenta
    End Sub

    Private Function comando_sql(sql As String, ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs_reg_equipos
        cmd.CommandText = sql
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 1000, valor))
        Next
        Return cmd
    End Function

    Private Sub frm_device_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_equip_dev()
        limpiar()
    End Sub

    Private Sub limpiar()
        id_device = ""
        For Each t As TextBox In {TextBox1, TextBox2, TextBox3, TextBox4, TextBox5, TextBox6, TextBox7, TextBox8, TextBox9, TextBox10, TextBox11, TextBox12, TextBox13, TextBox14, TextBox15, TextBox16}
            t.Text = ""
        Next
        DateTimePicker1.Value = Now
        actualiza_lv1()
    End Sub

    Private Sub actualiza_lv1()
        Try
            ListView1.Items.Clear()
            Dim rs As New ADODB.Recordset
            rs.Open(comando_sql("select * from dispositivos where id_sistema = ?", id_sistema), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While Not rs.EOF
                Dim lvi As ListViewItem = ListView1.Items.Add(rs.Fields("nombre").Value.ToString)
                For Each campo As String In {"marca", "serie", "modelo", "version", "direccion_ip", "mask", "gateway", "direccion_mac", "dns", "fecha_install", "cod_activo", "usuario", "password", "ubicacion", "detalles", "estado", "id"}
                    lvi.SubItems.Add(rs.Fields(campo).Value.ToString)
                Next
                rs.MoveNext()
            Loop
            rs.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            If TextBox1.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter Device Name", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("Ingrese el Nombre del Dispositivo", MsgBoxStyle.Exclamation)
                End If
                Exit Sub
            End If
            Dim valores() As String = {TextBox1.Text, TextBox2.Text, TextBox3.Text, TextBox4.Text, TextBox5.Text, TextBox6.Text, TextBox7.Text, TextBox8.Text, TextBox9.Text, TextBox10.Text, Format(DateTimePicker1.Value, "dd/MM/yyyy"), TextBox11.Text, TextBox12.Text, TextBox13.Text, TextBox14.Text, TextBox15.Text, TextBox16.Text}
            If id_device = "" Then
                comando_sql("insert into dispositivos (nombre,marca,serie,modelo,version,direccion_ip,mask,gateway,direccion_mac,dns,fecha_install,cod_activo,usuario,password,ubicacion,detalles,estado,id_sistema,estacion) values (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,'0')", valores.Concat({id_sistema}).ToArray).Execute()
            Else
                comando_sql("update dispositivos set nombre = ?, marca = ?, serie = ?, modelo = ?, version = ?, direccion_ip = ?, mask = ?, gateway = ?, direccion_mac = ?, dns = ?, fecha_install = ?, cod_activo = ?, usuario = ?, password = ?, ubicacion = ?, detalles = ?, estado = ? where id = ?", valores.Concat({id_device}).ToArray).Execute()
            End If
            hist_aud(cuenta_device, "001", "EDITA / AGREGA REGISTRO", "EDITA / AGREGA DISPOSITIVO - " & Label16.Text & " - " & TextBox1.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            limpiar()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            If ListView1.SelectedItems.Count = 0 Then
                If idioma = "English" Then
                    MsgBox("Select a Item", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("Elija un Registro", MsgBoxStyle.Exclamation)
                End If
                Exit Sub
            End If
            comando_sql("delete from dispositivos where id = ?", ListView1.FocusedItem.SubItems(17).Text).Execute()
            hist_aud(cuenta_device, "001", "ELIMINA REGISTRO", "ELIMINA DISPOSITIVO - " & Label16.Text & " - " & ListView1.FocusedItem.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            limpiar()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ' Double-click loads the device into the fields; the next save updates it.
    Private Sub ListView1_DoubleClick(sender As Object, e As EventArgs) Handles ListView1.DoubleClick
        If ListView1.SelectedItems.Count = 0 Then Exit Sub
        Dim fila As ListViewItem = ListView1.FocusedItem
        Dim cajas() As TextBox = {TextBox1, TextBox2, TextBox3, TextBox4, TextBox5, TextBox6, TextBox7, TextBox8, TextBox9, TextBox10, Nothing, TextBox11, TextBox12, TextBox13, TextBox14, TextBox15, TextBox16}
        For i As Integer = 0 To 16
            If cajas(i) IsNot Nothing Then cajas(i).Text = fila.SubItems(i).Text
        Next
        Dim fecha As Date
        If Date.TryParseExact(fila.SubItems(10).Text, "dd/MM/yyyy", Nothing, Globalization.DateTimeStyles.None, fecha) Then DateTimePicker1.Value = fecha
        id_device = fila.SubItems(17).Text
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub
End Class

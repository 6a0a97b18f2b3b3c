Imports ADODB

' Users of a partition (table usuarios), opened from frm_client (Button2) for the account and partition shown there;
' frm_aplicar_horarios reads ComboBox1 and TextBox1-9 to apply the user to other partitions.
Public Class frm_usr

    Dim lengua As New lenguaje

    Private Function comando_sql(ByVal sql As String, ByVal ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        cmd.CommandType = CommandTypeEnum.adCmdText
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(Len(valor), 1), valor))
        Next
        Return cmd
    End Function

    Private Sub item_usuarios()
        Try
            Dim usr_mrz As String = ComboBox1.Text
            ComboBox1.Items.Clear()
            Dim rst As New Recordset
            rst.Open(comando_sql("select usr from usuarios where cuenta_mst = ? and num_part = ? order by usr", frm_client.Label1.Text, Label1.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While Not rst.EOF
                If rst.Fields("usr").Value.ToString <> "" Then ComboBox1.Items.Add(rst.Fields("usr").Value.ToString)
                rst.MoveNext()
            Loop
            rst.Close()
            ComboBox1.Text = usr_mrz
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub frm_usr_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lengua.lgj_frm_usr()
        Label1.Text = frm_client.ComboBox3.Text
        Label2.Text = frm_client.TextBox4.Text
        ComboBox1.Text = ""
        ComboBox1_SelectedIndexChanged(ComboBox1, Nothing)
        item_usuarios()
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged, ComboBox1.Leave
        Try
            Dim campos() As TextBox = {TextBox1, TextBox2, TextBox3, TextBox4, TextBox5, TextBox6, TextBox7, TextBox8, TextBox9}
            Dim columnas() As String = {"nombre", "direccion", "telefono1", "titulo1", "telefono2", "titulo2", "cargo", "clave", "nic"}
            Dim rst As New Recordset
            rst.Open(comando_sql("select * from usuarios where cuenta_mst = ? and num_part = ? and usr = ?", frm_client.Label1.Text, Label1.Text, ComboBox1.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            For i As Integer = 0 To 8
                If rst.EOF Then campos(i).Text = "" Else campos(i).Text = rst.Fields(columnas(i)).Value.ToString
            Next
            rst.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            If ComboBox1.Text = "" Or TextBox1.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Complete the Required Information to Create the User")
                Else
                    MsgBox("Complete los Datos Requeridos para Crear el Usuario")
                End If
                Exit Sub
            End If
            Dim rst As New Recordset
            rst.Open(comando_sql("select * from usuarios where cuenta_mst = ? and num_part = ? and usr = ?", frm_client.Label1.Text, Label1.Text, ComboBox1.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Dim existe As Boolean = Not rst.EOF
            rst.Close()
            If existe Then
                comando_sql("update usuarios set nombre = ?, direccion = ?, telefono1 = ?, titulo1 = ?, telefono2 = ?, titulo2 = ?, cargo = ?, clave = ?, nic = ? where cuenta_mst = ? and num_part = ? and usr = ?",
                            TextBox1.Text, TextBox2.Text, TextBox3.Text, TextBox4.Text, TextBox5.Text, TextBox6.Text, TextBox7.Text, TextBox8.Text, TextBox9.Text, frm_client.Label1.Text, Label1.Text, ComboBox1.Text).Execute()
                If idioma = "English" Then
                    hist_aud(frm_client.Label1.Text, Label1.Text, "CONFIGURATION CHANGE", "MODIFIED USER " & TextBox1.Text & " - " & ComboBox1.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                Else
                    hist_aud(frm_client.Label1.Text, Label1.Text, "CAMBIO CONFIGURACION", "MODIFICA USUARIO " & TextBox1.Text & " - " & ComboBox1.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                End If
            Else
                comando_sql("insert into usuarios (cuenta_mst,usr,num_part,nom_cuenta,particion,nombre,direccion,telefono1,telefono2,titulo1,titulo2,cargo,clave,nic) values (?,?,?,?,?,?,?,?,?,?,?,?,?,?)",
                            frm_client.Label1.Text, ComboBox1.Text, Label1.Text, frm_client.TextBox1.Text, Label2.Text, TextBox1.Text, TextBox2.Text, TextBox3.Text, TextBox5.Text, TextBox4.Text, TextBox6.Text, TextBox7.Text, TextBox8.Text, TextBox9.Text).Execute()
                If idioma = "English" Then
                    hist_aud(frm_client.Label1.Text, Label1.Text, "CONFIGURATION CHANGE", "ADD USER " & TextBox1.Text & " - " & ComboBox1.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                Else
                    hist_aud(frm_client.Label1.Text, Label1.Text, "CAMBIO CONFIGURACION", "AGREGA USUARIO " & TextBox1.Text & " - " & ComboBox1.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                End If
            End If
            item_usuarios()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            If ComboBox1.Text = "" Then
                If idioma = "English" Then MsgBox("Enter the User to Delete") Else MsgBox("Ingrese el Usuario a Eliminar")
                Exit Sub
            End If
            If MsgBox(If(idioma = "English", "Want to Delete the User", "Desea Eliminar el Usuario"), vbYesNo) = vbYes Then
                comando_sql("delete from usuarios where cuenta_mst = ? and num_part = ? and usr = ?", frm_client.Label1.Text, Label1.Text, ComboBox1.Text).Execute()
                If idioma = "English" Then
                    hist_aud(frm_client.Label1.Text, Label1.Text, "CONFIGURATION CHANGE", "DELETE USER " & ComboBox1.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                Else
                    hist_aud(frm_client.Label1.Text, Label1.Text, "CAMBIO CONFIGURACION", "ELIMINA USUARIO " & ComboBox1.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                End If
                ComboBox1.Text = ""
                ComboBox1_SelectedIndexChanged(ComboBox1, Nothing)
                item_usuarios()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        If ComboBox1.Text = "" Or TextBox1.Text = "" Then
            If idioma = "English" Then
                MsgBox("Complete the Required Information to Create the User")
            Else
                MsgBox("Complete los Datos Requeridos para Crear el Usuario")
            End If
        Else
            frm_aplicar_horarios.cargar_evento("usuarios")
            frm_aplicar_horarios.TopLevel = True
            frm_aplicar_horarios.ShowDialog()
        End If
    End Sub

    Private Sub CopiarUsuariosToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopiarUsuariosToolStripMenuItem.Click
        Try
            Dim cuenta_cp As String = UCase(InputBox(If(idioma = "English", "Enter Account Number", "Ingrese el número de Cuenta")))
            Dim particion_cp As String = UCase(InputBox(If(idioma = "English", "Enter Partition Number", "Ingrese el Número de Partición")))
            If cuenta_cp = "" Or particion_cp = "" Then
                If idioma = "English" Then MsgBox("Enter Acount and Partition Number to be Copy", MsgBoxStyle.Critical) Else MsgBox("Debe Ingresar la Cuenta y la Partición a Copiar", MsgBoxStyle.Critical)
                Exit Sub
            End If
            Dim rst As New Recordset
            rst.Open(comando_sql("select * from usuarios where cuenta_mst = ? and num_part = ?", cuenta_cp, particion_cp), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While Not rst.EOF
                Dim v(8) As String
                Dim columnas() As String = {"usr", "nombre", "direccion", "telefono1", "telefono2", "titulo1", "titulo2", "cargo", "clave"}
                For i As Integer = 0 To 8
                    v(i) = rst.Fields(columnas(i)).Value.ToString
                Next
                comando_sql("delete from usuarios where cuenta_mst = ? and num_part = ? and usr = ?", frm_client.Label1.Text, Label1.Text, v(0)).Execute()
                comando_sql("insert into usuarios (cuenta_mst,num_part,nom_cuenta,particion,usr,nombre,direccion,telefono1,telefono2,titulo1,titulo2,cargo,clave,nic) values (?,?,?,?,?,?,?,?,?,?,?,?,?,?)",
                            frm_client.Label1.Text, Label1.Text, frm_client.TextBox1.Text, Label2.Text, v(0), v(1), v(2), v(3), v(4), v(5), v(6), v(7), v(8), rst.Fields("nic").Value.ToString).Execute()
                rst.MoveNext()
            Loop
            rst.Close()
            item_usuarios()
            If idioma = "English" Then MsgBox("Copied Users", MsgBoxStyle.Exclamation) Else MsgBox("Usuarios Copiados", MsgBoxStyle.Exclamation)
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

End Class

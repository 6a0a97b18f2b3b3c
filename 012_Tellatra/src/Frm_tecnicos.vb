Imports ADODB
''' <summary>
''' Technicians (tecnicos) whom the digital board (Frm_averia) and the maintenance audits (Frm_mantenimiento)
''' assign; Frm_averia queues its notices to their mail, phone, Telegram and WhatsApp. carg_var names the
''' caller whose technician list is reloaded on close.
''' </summary>
Public Class Frm_tecnicos
    Dim lengua As New lenguaje
    Dim origen As String = ""
    Dim id_tecnico As String = ""

    Friend Sub carg_var(ByVal llamada As String)
        origen = llamada
    End Sub

    Private Function comando_sql(sql As String, ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, valor))
        Next
        Return cmd
    End Function

    Private Sub Frm_tecnicos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_tecnicos()
        limpiar()
    End Sub

    Private Sub limpiar()
        id_tecnico = ""
        TextBox1.Text = ""
        TextBox2.Text = ""
        TextBox3.Text = ""
        TextBox4.Text = ""
        TextBox5.Text = ""
        TextBox6.Text = ""
        actualiza_lv1()
    End Sub

    Private Sub actualiza_lv1()
        Try
            ListView1.Items.Clear()
            Dim rst As New ADODB.Recordset
            rst.Open("select * from tecnicos where estacion = '0' order by nombre", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While Not rst.EOF
                With ListView1.Items.Add(rst.Fields("nombre").Value.ToString)
                    .SubItems.Add(rst.Fields("telefono").Value.ToString)
                    .SubItems.Add(rst.Fields("empresa").Value.ToString)
                    .SubItems.Add(rst.Fields("correo").Value.ToString)
                    .SubItems.Add(rst.Fields("id").Value.ToString)
                End With
                rst.MoveNext()
            Loop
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
                    MsgBox("Enter a Name", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("Ingrese un Nombre", MsgBoxStyle.Exclamation)
                End If
                Exit Sub
            End If
            If id_tecnico = "" Then
                comando_sql("insert into tecnicos (nombre,telefono,correo,empresa,telegram,whatsapp,estacion) values (?,?,?,?,?,?,'0')", TextBox1.Text, TextBox2.Text, TextBox3.Text, TextBox4.Text, TextBox5.Text, TextBox6.Text).Execute()
            Else
                comando_sql("update tecnicos set nombre = ?, telefono = ?, correo = ?, empresa = ?, telegram = ?, whatsapp = ? where id = ?", TextBox1.Text, TextBox2.Text, TextBox3.Text, TextBox4.Text, TextBox5.Text, TextBox6.Text, id_tecnico).Execute()
            End If
            hist_aud("0000", "001", "EDITA / AGREGA REGISTRO", "EDITA / AGREGA TECNICO " & TextBox1.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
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
                    MsgBox("Choose a Register", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("Elija un Registro", MsgBoxStyle.Exclamation)
                End If
                Exit Sub
            End If
            comando_sql("delete from tecnicos where id = ?", ListView1.FocusedItem.SubItems(4).Text).Execute()
            hist_aud("0000", "001", "ELIMINA REGISTRO", "ELIMINA TECNICO " & ListView1.FocusedItem.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            limpiar()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ' Double-click loads the technician into the fields; the next save updates it.
    Private Sub ListView1_DoubleClick(sender As Object, e As EventArgs) Handles ListView1.DoubleClick
        Try
            If ListView1.SelectedItems.Count = 0 Then Exit Sub
            Dim rst As New ADODB.Recordset
            rst.Open(comando_sql("select * from tecnicos where id = ?", ListView1.FocusedItem.SubItems(4).Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If Not rst.EOF Then
                id_tecnico = rst.Fields("id").Value.ToString
                TextBox1.Text = rst.Fields("nombre").Value.ToString
                TextBox2.Text = rst.Fields("telefono").Value.ToString
                TextBox3.Text = rst.Fields("correo").Value.ToString
                TextBox4.Text = rst.Fields("empresa").Value.ToString
                TextBox5.Text = rst.Fields("telegram").Value.ToString
                TextBox6.Text = rst.Fields("whatsapp").Value.ToString
            End If
            rst.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub Frm_tecnicos_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            If origen = "averia" Then Frm_averia.actualiza_cb2()
            If origen = "mantenimiento" Then Frm_mantenimiento.actualiza_cb2()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
End Class

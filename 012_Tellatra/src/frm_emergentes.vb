Imports ADODB

' Emergency contacts of an account (table emergentes), opened from frm_client (Button12) for the account shown there;
' frm_aplicar_horarios reads the focused row of ListView1 (SubItems 1-5: numero, nombre, relacion, prioridad,
' observacion) to apply the contact to other accounts.
Public Class frm_emergentes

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

    Private Sub carga_lv()
        Try
            ListView1.Items.Clear()
            Dim rst As New Recordset
            rst.Open(comando_sql("select * from emergentes where cuenta_mst = ? order by prioridad asc", frm_client.Label1.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While Not rst.EOF
                With ListView1.Items.Add(frm_client.Label1.Text)
                    .SubItems.Add(rst.Fields("numero").Value.ToString)
                    .SubItems.Add(rst.Fields("nombre").Value.ToString)
                    .SubItems.Add(rst.Fields("relacion").Value.ToString)
                    .SubItems.Add(rst.Fields("prioridad").Value.ToString)
                    .SubItems.Add(rst.Fields("observacion").Value.ToString)
                End With
                rst.MoveNext()
            Loop
            rst.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub frm_emergentes_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lengua.lgj_frm_emergente()
        Me.Text = Me.Text.Split(":"c)(0) & ": " & frm_client.Label1.Text & " - " & frm_client.TextBox1.Text
        TextBox1.Text = ""
        TextBox2.Text = ""
        TextBox3.Text = ""
        TextBox4.Text = ""
        ComboBox1.Text = ""
        carga_lv()
    End Sub

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        If ListView1.SelectedItems.Count > 0 Then
            With ListView1.SelectedItems(0)
                TextBox1.Text = .SubItems(1).Text
                TextBox2.Text = .SubItems(2).Text
                TextBox3.Text = .SubItems(3).Text
                ComboBox1.Text = .SubItems(4).Text
                TextBox4.Text = .SubItems(5).Text
            End With
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            If TextBox1.Text = "" Or TextBox2.Text = "" Then
                If idioma = "English" Then MsgBox("Enter the Number and the Name") Else MsgBox("Ingrese el Número y el Nombre")
                Exit Sub
            End If
            Dim rst As New Recordset
            rst.Open(comando_sql("select * from emergentes where cuenta_mst = ? and numero = ?", frm_client.Label1.Text, TextBox1.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Dim existe As Boolean = Not rst.EOF
            rst.Close()
            If existe Then
                comando_sql("update emergentes set nombre = ?, relacion = ?, prioridad = ?, observacion = ? where cuenta_mst = ? and numero = ?", TextBox2.Text, TextBox3.Text, ComboBox1.Text, TextBox4.Text, frm_client.Label1.Text, TextBox1.Text).Execute()
            Else
                comando_sql("insert into emergentes (cuenta_mst,numero,nombre,relacion,prioridad,observacion) values (?,?,?,?,?,?)", frm_client.Label1.Text, TextBox1.Text, TextBox2.Text, TextBox3.Text, ComboBox1.Text, TextBox4.Text).Execute()
            End If
            If idioma = "English" Then
                hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CONFIGURATION CHANGED", "EMERGENT NUMBER ADD / EDIT " & TextBox1.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            Else
                hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CAMBIA CONFIGURACION", "AGREGA / MODIFICA NUMEROS EMERGENTES " & TextBox1.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            End If
            carga_lv()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            If ListView1.FocusedItem Is Nothing Then
                If idioma = "English" Then MsgBox("Choose the Number to Remove") Else MsgBox("Elija el Número a Eliminar")
                Exit Sub
            End If
            Dim numero As String = ListView1.FocusedItem.SubItems(1).Text
            If MsgBox(If(idioma = "English", "Want to Remove the Number ", "Desea Eliminar el Número ") & numero, vbYesNo) = vbYes Then
                comando_sql("delete from emergentes where cuenta_mst = ? and numero = ?", frm_client.Label1.Text, numero).Execute()
                If idioma = "English" Then
                    hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CONFIGURATION CHANGED", "EMERGENT NUMBER REMOVE " & numero, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                Else
                    hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CAMBIA CONFIGURACION", "ELIMINA NUMERO EMERGENTE " & numero, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                End If
                carga_lv()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub AplicarToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AplicarToolStripMenuItem.Click
        If ListView1.FocusedItem Is Nothing Then
            If idioma = "English" Then MsgBox("Choose the Number to Apply") Else MsgBox("Elija el Número a Aplicar")
        Else
            frm_aplicar_horarios.cargar_evento("emergentes")
            frm_aplicar_horarios.TopLevel = True
            frm_aplicar_horarios.ShowDialog()
        End If
    End Sub

    Private Sub SalirToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

End Class

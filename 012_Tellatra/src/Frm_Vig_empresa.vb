Public Class Frm_Vig_empresa
    ''' <summary>
    ''' Guard companies (vigilancia.empresa), offered as "nombre_emp - id" by the guard screens.
    ''' Zero means Guardar inserts; the id loaded by a double click makes it update that row.
    ''' </summary>
    Private indi_emp As Integer = 0
    Private Function cmd_empresa(ByVal sql As String, ByVal ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs_vigilancia
        cmd.CommandText = sql
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
        Next
        Return cmd
    End Function
    Private Sub limpia_ctr()
        TextBox1.Text = ""
        TextBox2.Text = ""
        TextBox3.Text = ""
        indi_emp = 0
    End Sub
    Private Sub actualiza_lv1()
        Try
            ListView1.Items.Clear()
            Dim rs As New ADODB.Recordset
            rs.Open("select * from empresa order by nombre_emp asc", dbs_vigilancia, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While Not rs.EOF
                With ListView1.Items.Add(rs.Fields("nombre_emp").Value.ToString)
                    .SubItems.Add(1).Text = rs.Fields("telefonos").Value.ToString
                    .SubItems.Add(2).Text = rs.Fields("correo").Value.ToString
                    .SubItems.Add(3).Text = rs.Fields("id").Value.ToString
                End With
                rs.MoveNext()
            End While
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            If TextBox1.Text <> "" Then
                If indi_emp = 0 Then
                    Dim rs As New ADODB.Recordset
                    rs.Open(cmd_empresa("select id from empresa where nombre_emp = ?", TextBox1.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Dim existe As Boolean = Not rs.EOF
                    rs.Close()
                    If existe Then
                        If idioma = "English" Then
                            MsgBox("Already Exists Register")
                        Else
                            MsgBox("El Registro Ya Existe")
                        End If
                        Exit Sub
                    End If
                    cmd_empresa("insert into empresa(nombre_emp,telefonos,correo,estacion) values (?,?,?,'0')", TextBox1.Text, TextBox2.Text, TextBox3.Text).Execute()
                Else
                    cmd_empresa("update empresa set nombre_emp = ?, telefonos = ?, correo = ? where id = ?", TextBox1.Text, TextBox2.Text, TextBox3.Text, indi_emp.ToString).Execute()
                End If
                actualiza_lv1()
                limpia_ctr()
            Else
                If idioma = "English" Then
                    MsgBox("You must enter the name ", MsgBoxStyle.OkOnly)
                Else
                    MsgBox("Debe Ingresar el Nombre", MsgBoxStyle.OkOnly)
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            If ListView1.Items.Count > 0 And ListView1.SelectedItems.Count > 0 Then
                Dim answ As String = ""
                If idioma = "English" Then
                    answ = MsgBox("You want to delete the registry??", MsgBoxStyle.YesNo)
                Else
                    answ = MsgBox("Desea borrar el registro??", MsgBoxStyle.YesNo)
                End If
                If answ = vbYes Then
                    cmd_empresa("delete from empresa where id = ?", ListView1.FocusedItem.SubItems(3).Text).Execute()
                    actualiza_lv1()
                    limpia_ctr()
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ListView1_DoubleClick(sender As Object, e As EventArgs) Handles ListView1.DoubleClick
        If ListView1.Items.Count > 0 And ListView1.SelectedItems.Count > 0 Then
            TextBox1.Text = ListView1.FocusedItem.Text
            TextBox2.Text = ListView1.FocusedItem.SubItems(1).Text
            TextBox3.Text = ListView1.FocusedItem.SubItems(2).Text
            indi_emp = CInt(ListView1.FocusedItem.SubItems(3).Text)
        End If
    End Sub

    Private Sub Frm_Vig_empresa_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        limpia_ctr()
        actualiza_lv1()
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        TextBox1.Text = valida_textbox(TextBox1.Text)
    End Sub
End Class

Public Class frm_batones
    ''' <summary>
    ''' GPRS patrol tags (tag_gprs). ListView1 columns: id, tag, nombre, correo, sms, puerto, cuenta_mst,
    ''' num_part; frm_aplicar_horarios reads SubItems(1) and (2) of the focused row. Zero in indi_tag
    ''' means Guardar inserts; the id loaded by a double click makes it update that row.
    ''' </summary>
    Dim lengua As New lenguaje
    Private indi_tag As Integer = 0
    Private Function cmd_tag(ByVal sql As String, ByVal ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
        Next
        Return cmd
    End Function
    Friend Sub actualiza_lv1()
        Try
            ListView1.Items.Clear()
            Dim rs As New ADODB.Recordset
            rs.Open("select * from tag_gprs order by tag asc", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While Not rs.EOF
                With ListView1.Items.Add(rs.Fields("id").Value.ToString)
                    .SubItems.Add(1).Text = rs.Fields("tag").Value.ToString
                    .SubItems.Add(2).Text = rs.Fields("nombre").Value.ToString
                    .SubItems.Add(3).Text = rs.Fields("correo").Value.ToString
                    .SubItems.Add(4).Text = rs.Fields("sms").Value.ToString
                    .SubItems.Add(5).Text = rs.Fields("puerto").Value.ToString
                    .SubItems.Add(6).Text = rs.Fields("cuenta_mst").Value.ToString
                    .SubItems.Add(7).Text = rs.Fields("num_part").Value.ToString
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
    Private Sub limpia_ctr()
        TextBox1.Text = ""
        TextBox2.Text = ""
        indi_tag = 0
    End Sub
    ''' <summary>
    ''' The contact screens and the partition assignment work on the focused tag.
    ''' </summary>
    Private Function elegido() As Boolean
        If ListView1.Items.Count > 0 AndAlso ListView1.SelectedItems.Count > 0 Then Return True
        If idioma = "English" Then
            MsgBox("You Must Choose a Register ", MsgBoxStyle.OkOnly)
        Else
            MsgBox("Debes Elegir un Registro", MsgBoxStyle.OkOnly)
        End If
        Return False
    End Function

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            If TextBox1.Text <> "" And TextBox2.Text <> "" Then
                If indi_tag = 0 Then
                    Dim rs As New ADODB.Recordset
                    rs.Open(cmd_tag("select id from tag_gprs where tag = ?", TextBox1.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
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
                    cmd_tag("insert into tag_gprs(tag,nombre,cuenta_mst,num_part) values (?,?,'','')", TextBox1.Text, TextBox2.Text).Execute()
                Else
                    cmd_tag("update tag_gprs set tag = ?, nombre = ? where id = ?", TextBox1.Text, TextBox2.Text, indi_tag.ToString).Execute()
                End If
                actualiza_lv1()
                limpia_ctr()
            Else
                If idioma = "English" Then
                    MsgBox("Complete the Required Information to Create the Register")
                Else
                    MsgBox("Complete los Datos Requeridos para Crear el Registro")
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            If elegido() Then
                Dim answ As String = ""
                If idioma = "English" Then
                    answ = MsgBox("You want to delete the registry??", MsgBoxStyle.YesNo)
                Else
                    answ = MsgBox("Desea borrar el registro??", MsgBoxStyle.YesNo)
                End If
                If answ = vbYes Then
                    cmd_tag("delete from tag_gprs where id = ?", ListView1.FocusedItem.Text).Execute()
                    actualiza_lv1()
                    limpia_ctr()
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Button18_Click(sender As Object, e As EventArgs) Handles Button18.Click
        If elegido() Then
            frm_correos_tag_gprs.cargar_correo(ListView1.FocusedItem.SubItems(1).Text, ListView1.FocusedItem.SubItems(2).Text)
            frm_correos_tag_gprs.TopLevel = True
            frm_correos_tag_gprs.ShowDialog()
        End If
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If elegido() Then
            frm_sms_tag_gprs.cargar_sms(ListView1.FocusedItem.SubItems(1).Text, ListView1.FocusedItem.SubItems(2).Text)
            frm_sms_tag_gprs.TopLevel = True
            frm_sms_tag_gprs.ShowDialog()
        End If
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        If elegido() Then
            frm_whats_tag_gprs.cargar_sms(ListView1.FocusedItem.SubItems(1).Text, ListView1.FocusedItem.SubItems(2).Text)
            frm_whats_tag_gprs.TopLevel = True
            frm_whats_tag_gprs.ShowDialog()
        End If
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        If elegido() Then
            frm_aplicar_horarios.cargar_evento("bastones")
            frm_aplicar_horarios.TopLevel = True
            frm_aplicar_horarios.ShowDialog()
        End If
    End Sub

    Private Sub ListView1_DoubleClick(sender As Object, e As EventArgs) Handles ListView1.DoubleClick
        If ListView1.Items.Count > 0 And ListView1.SelectedItems.Count > 0 Then
            indi_tag = CInt(ListView1.FocusedItem.Text)
            TextBox1.Text = ListView1.FocusedItem.SubItems(1).Text
            TextBox2.Text = ListView1.FocusedItem.SubItems(2).Text
        End If
    End Sub

    Private Sub frm_batones_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_bastones()
        limpia_ctr()
        actualiza_lv1()
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub TextBox2_TextChanged(sender As Object, e As EventArgs) Handles TextBox2.TextChanged
        TextBox2.Text = valida_textbox(TextBox2.Text)
    End Sub
End Class

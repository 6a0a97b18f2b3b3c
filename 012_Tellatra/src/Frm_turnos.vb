Public Class Frm_turnos
    ''' <summary>
    ''' Shifts of each client (vigilancia.turnos), offered by the guard screens for the chosen account.
    ''' Zero means Guardar inserts; the id loaded by a double click makes it update that row.
    ''' </summary>
    Private indi_tur As Integer = 0
    Private Function cmd_turnos(ByVal sql As String, ByVal ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs_vigilancia
        cmd.CommandText = sql
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
        Next
        Return cmd
    End Function
    Private Sub cb_cliente()
        Try
            ComboBox1.Items.Clear()
            ComboBox1.Items.Add("")
            Dim rs As New ADODB.Recordset
            rs.Open("select cuenta, nombre from cliente order by nombre asc", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While Not rs.EOF
                ComboBox1.Items.Add(rs.Fields("nombre").Value.ToString & " - " & rs.Fields("cuenta").Value.ToString)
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
        Try
            ComboBox1.SelectedIndex = 0
            TextBox1.Text = ""
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    Private Sub actualiza_lv1(ByVal cliente As String)
        Try
            ListView1.Items.Clear()
            Dim rs As New ADODB.Recordset
            If cliente <> "" Then
                rs.Open(cmd_turnos("select * from turnos where cuenta_mst = ?", cliente), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Else
                rs.Open("select * from turnos", dbs_vigilancia, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            End If
            While Not rs.EOF
                With ListView1.Items.Add(rs.Fields("turno").Value.ToString)
                    .SubItems.Add(1).Text = rs.Fields("cliente").Value.ToString
                    .SubItems.Add(2).Text = rs.Fields("id").Value.ToString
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
            If ComboBox1.Text <> "" And TextBox1.Text <> "" Then
                ' Combo entries read "nombre - cuenta": the account is the last four characters.
                Dim cta As String = Microsoft.VisualBasic.Right(ComboBox1.Text, 4)
                If indi_tur = 0 Then
                    Dim rs As New ADODB.Recordset
                    rs.Open(cmd_turnos("select id from turnos where cuenta_mst = ? and turno = ?", cta, TextBox1.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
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
                    cmd_turnos("insert into turnos(cuenta_mst,cliente,turno,estacion) values (?,?,?,'0')", cta, ComboBox1.Text, TextBox1.Text).Execute()
                Else
                    cmd_turnos("update turnos set cuenta_mst = ?, cliente = ?, turno = ? where id = ?", cta, ComboBox1.Text, TextBox1.Text, indi_tur.ToString).Execute()
                End If
                indi_tur = 0
                Call actualiza_lv1("")
                Call limpia_ctr()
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
            If ListView1.Items.Count > 0 And ListView1.SelectedItems.Count > 0 Then
                Dim answ As String = ""
                If idioma = "English" Then
                    answ = MsgBox("You want to delete the registry??", MsgBoxStyle.YesNo)
                Else
                    answ = MsgBox("Desea borrar el registro??", MsgBoxStyle.YesNo)
                End If
                If answ = vbYes Then
                    cmd_turnos("delete from turnos where id = ?", ListView1.FocusedItem.SubItems(2).Text).Execute()
                    Call actualiza_lv1("")
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Frm_turnos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            indi_tur = 0
            Call cb_cliente()
            Call actualiza_lv1("")
            Call limpia_ctr()
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        Try
            Call actualiza_lv1(Microsoft.VisualBasic.Right(ComboBox1.Text, 4))
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ListView1_DoubleClick(sender As Object, e As EventArgs) Handles ListView1.DoubleClick
        Try
            If ListView1.Items.Count > 0 And ListView1.SelectedItems.Count > 0 Then
                Dim rs As New ADODB.Recordset
                rs.Open(cmd_turnos("select * from turnos where id = ?", ListView1.FocusedItem.SubItems(2).Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs.EOF Then
                    Dim id As Integer = CInt(rs.Fields("id").Value)
                    ' Setting the combo refilters the list, so the row is read before.
                    TextBox1.Text = rs.Fields("turno").Value.ToString
                    ComboBox1.Text = rs.Fields("cliente").Value.ToString
                    indi_tur = id
                End If
                rs.Close()
                rs = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
End Class

Imports ADODB
''' <summary>
''' The event types of one account that 001 forwards to the external application: one
''' app_ext_web_tipo row (cuenta, tipo) per ticked type.
''' </summary>
Public Class Frm_App_Ext_Tipo
    Dim lengua As New lenguaje
    Dim val_check As Integer = 0

    Private Function comando_sql(sql As String, ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, valor))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Entry point: lists every type of tipos, ticked where the account already forwards it.
    ''' </summary>
    Friend Sub cargar_app_ext(ByVal cuenta As String, ByVal nom_cuenta As String)
        lengua.lgj_frm_app_ext_tipo()
        Label1.Text = cuenta
        Label2.Text = nom_cuenta
        ListView2.Items.Clear()
        Dim rst_tipos As New ADODB.Recordset
        Dim rst_app As New ADODB.Recordset
        rst_app.Open(comando_sql("select tipo from app_ext_web_tipo where cuenta = ?", cuenta), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
        Dim marcados As New List(Of String)
        Do While Not rst_app.EOF
            marcados.Add(rst_app.Fields("tipo").Value.ToString)
            rst_app.MoveNext()
        Loop
        rst_app.Close()
        rst_tipos.Open("select * from tipos order by nombre asc", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
        Do While Not rst_tipos.EOF
            Dim item As ListViewItem = ListView2.Items.Add(rst_tipos.Fields("nombre").Value.ToString)
            If marcados.Contains(item.Text) Then
                val_check = 1
                item.Checked = True
            End If
            rst_tipos.MoveNext()
        Loop
        rst_tipos.Close()
        val_check = 0
    End Sub

    ''' <summary>
    ''' ItemCheck fires before the box changes: Checked = False means the type is being ticked.
    ''' </summary>
    Private Sub ListView2_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles ListView2.ItemCheck
        Try
            If val_check = 0 Then
                Dim tipo As String = ListView2.Items(e.Index).Text
                If ListView2.Items(e.Index).Checked = False Then
                    comando_sql("insert into app_ext_web_tipo (cuenta, tipo) select ?, ? from dual where not exists (select * from app_ext_web_tipo where cuenta = ? and tipo = ?)", Label1.Text, tipo, Label1.Text, tipo).Execute()
                Else
                    comando_sql("delete from app_ext_web_tipo where cuenta = ? and tipo = ?", Label1.Text, tipo).Execute()
                End If
            End If
            val_check = 0
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub
End Class

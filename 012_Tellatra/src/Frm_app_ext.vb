''' <summary>
''' The external application's address and its on/off switch: the single row of app_ext_web, whose
''' address 001 posts each event to while enable is "True".
''' </summary>
Public Class Frm_app_ext
    Dim lengua As New lenguaje

    Private Sub Frm_app_ext_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_app_ext()
        Try
            TextBox1.Text = ""
            CheckBox1.Checked = False
            Dim rst As New ADODB.Recordset
            rst.Open("select * from app_ext_web", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rst.EOF Then
                TextBox1.Text = rst.Fields("address").Value.ToString
                CheckBox1.Checked = (rst.Fields("enable").Value.ToString = "True")
            End If
            rst.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            Dim rst As New ADODB.Recordset
            rst.Open("select * from app_ext_web", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Dim vacia As Boolean = rst.EOF
            rst.Close()
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = dbs
            cmd.CommandText = If(vacia, "insert into app_ext_web (address, enable) values (?, ?)", "update app_ext_web set address = ?, enable = ?")
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(TextBox1.Text)), TextBox1.Text))
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 10, CStr(CheckBox1.Checked)))
            cmd.Execute()
            If idioma = "English" Then
                hist_aud("0000", "001", "CONFIGURATION CHANGE", "MODIFY APP EXTERNAL", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            Else
                hist_aud("0000", "001", "CAMBIO CONFIGURACION", "MODIFICA APP EXTERNA", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            End If
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub Frm_app_ext_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub
End Class

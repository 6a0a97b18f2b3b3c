Imports ADODB
''' <summary>
''' The alarm panel of the account open in frm_client: one row of panel per account (make, model,
''' phones, codes), as frm_dat_ev and the panel listing read it. Saved on leaving the screen.
''' </summary>
Public Class Frm_panel
    Dim lengua As New lenguaje

    Private Function comando_sql(sql As String, ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 500, valor))
        Next
        Return cmd
    End Function

    Private Sub Frm_panel_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_panel()
        Label9.Text = frm_client.Label1.Text
        Label10.Text = frm_client.TextBox1.Text
        For Each caja As TextBox In {TextBox1, TextBox2, TextBox3, TextBox4, TextBox5, TextBox7, TextBox8, TextBox11, TextBox12, TextBox13, TextBox14, TextBox15, TextBox16}
            caja.Text = ""
        Next
        DateTimePicker1.Value = Now
        Try
            Dim rst As New ADODB.Recordset
            rst.Open(comando_sql("select * from panel where cuenta_mst = ?", Label9.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If Not rst.EOF Then
                TextBox1.Text = rst.Fields("marca").Value.ToString
                TextBox2.Text = rst.Fields("modelo").Value.ToString
                TextBox3.Text = rst.Fields("version").Value.ToString
                TextBox4.Text = rst.Fields("ubicacion").Value.ToString
                TextBox5.Text = rst.Fields("numero").Value.ToString
                TextBox7.Text = rst.Fields("bkp_numero").Value.ToString
                TextBox8.Text = rst.Fields("observaciones").Value.ToString
                TextBox11.Text = rst.Fields("direccion_ip").Value.ToString
                TextBox12.Text = rst.Fields("install_cod").Value.ToString
                TextBox13.Text = rst.Fields("master_cod").Value.ToString
                TextBox14.Text = rst.Fields("dls_cod").Value.ToString
                TextBox15.Text = rst.Fields("coaccion_cod").Value.ToString
                TextBox16.Text = rst.Fields("tecnico").Value.ToString
                Dim fecha As Date
                If Date.TryParseExact(rst.Fields("fecha_inst").Value.ToString, "dd/MM/yyyy", Nothing, Globalization.DateTimeStyles.None, fecha) Then DateTimePicker1.Value = fecha
            End If
            rst.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the account's panel row with what the screen shows.
    ''' </summary>
    Private Sub graba_panel()
        comando_sql("delete from panel where cuenta_mst = ?", Label9.Text).Execute()
        comando_sql("insert into panel (cuenta_mst, nom_cuenta, marca, modelo, version, ubicacion, numero, bkp_numero, fecha_inst, observaciones, direccion_ip, install_cod, master_cod, dls_cod, coaccion_cod, tecnico) values (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", _
                    Label9.Text, Label10.Text, TextBox1.Text, TextBox2.Text, TextBox3.Text, TextBox4.Text, TextBox5.Text, TextBox7.Text, Format(DateTimePicker1.Value, "dd/MM/yyyy"), TextBox8.Text, TextBox11.Text, TextBox12.Text, TextBox13.Text, TextBox14.Text, TextBox15.Text, TextBox16.Text).Execute()
        If idioma = "English" Then
            hist_aud(Label9.Text, "001", "CONFIGURATION CHANGE", "PANEL DATA", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
        Else
            hist_aud(Label9.Text, "001", "CAMBIO CONFIGURACION", "DATOS DEL PANEL", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
        End If
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub Frm_panel_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            If Label9.Text <> "" Then graba_panel()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub
End Class

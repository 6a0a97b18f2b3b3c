''' <summary>
''' The SMS service's modems: row n edits puerton, velocidadn, num_bitsn (data bits), pariedadn, bitsn
''' (stop bits) and pin_codn of the sms_conf row, and empresa heads each message. Leaving the screen
''' saves it, as on the mail server screen.
''' </summary>
Public Class frm_conf_sms
    Dim lengua As New lenguaje

    Private Function combo(ByVal modem As Integer, ByVal columna As Integer) As ComboBox
        Return Me.Controls("ComboBox" & ((modem - 1) * 5 + columna))
    End Function

    Private Sub frm_conf_sms_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_conf_sms()
        Try
            Dim rst As New ADODB.Recordset
            rst.Open("select * from sms_conf", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            TextBox1.Text = If(rst.EOF, "", rst.Fields("empresa").Value.ToString)
            For n As Integer = 1 To 4
                combo(n, 1).Items.Clear()
                combo(n, 1).Items.Add("")
                For i As Integer = 1 To 20
                    combo(n, 1).Items.Add("COM" & i)
                Next
                combo(n, 2).Items.Clear()
                combo(n, 2).Items.AddRange(New Object() {"1200", "2400", "4800", "9600", "19200", "38400", "57600", "115200"})
                combo(n, 3).Items.Clear()
                combo(n, 3).Items.AddRange(New Object() {"7", "8"})
                combo(n, 4).Items.Clear()
                combo(n, 4).Items.AddRange(New Object() {"Ninguno", "Impar", "Par", "Marca", "Espacio"})
                combo(n, 5).Items.Clear()
                combo(n, 5).Items.AddRange(New Object() {"1", "2"})
                If rst.EOF Then
                    combo(n, 1).SelectedItem = ""
                    combo(n, 2).SelectedItem = "9600"
                    combo(n, 3).SelectedItem = "8"
                    combo(n, 4).SelectedItem = "Ninguno"
                    combo(n, 5).SelectedItem = "1"
                    Me.Controls("TextBox" & (n + 1)).Text = ""
                Else
                    combo(n, 1).SelectedItem = rst.Fields("puerto" & n).Value.ToString
                    combo(n, 2).SelectedItem = rst.Fields("velocidad" & n).Value.ToString
                    combo(n, 3).SelectedItem = rst.Fields("num_bits" & n).Value.ToString
                    combo(n, 4).SelectedItem = rst.Fields("pariedad" & n).Value.ToString
                    combo(n, 5).SelectedItem = rst.Fields("bits" & n).Value.ToString
                    Me.Controls("TextBox" & (n + 1)).Text = rst.Fields("pin_cod" & n).Value.ToString
                End If
            Next
            rst.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Try
            Dim rst As New ADODB.Recordset
            rst.Open("select * from sms_conf", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rst.EOF Then dbs.Execute("insert into sms_conf (empresa) values (null)")
            rst.Close()
            Dim valores As New List(Of String) From {TextBox1.Text}
            Dim sql As String = "update sms_conf set empresa = ?"
            For n As Integer = 1 To 4
                sql = sql & ", puerto" & n & " = ?, velocidad" & n & " = ?, num_bits" & n & " = ?, pariedad" & n & " = ?, bits" & n & " = ?, pin_cod" & n & " = ?"
                valores.AddRange({combo(n, 1).Text, combo(n, 2).Text, combo(n, 3).Text, combo(n, 4).Text, combo(n, 5).Text, Me.Controls("TextBox" & (n + 1)).Text})
            Next
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = dbs
            cmd.CommandText = sql
            For Each valor As String In valores
                cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
            Next
            cmd.Execute()
            If idioma = "English" Then
                hist_aud("0000", "001", "CONFIGURATION CHANGE", "MODIFY SMS MODEMS", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            Else
                hist_aud("0000", "001", "CAMBIO CONFIGURACION", "MODIFICA MODEMS SMS", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            End If
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub frm_conf_sms_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub
End Class

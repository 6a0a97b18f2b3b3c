''' <summary>
''' The serial receivers' ports: row n edits puerton, velocidadn, Num_bitsn (data bits), pariedadn,
''' bitsn (stop bits) and the receiver protocol (one of surgardn, sian, d6500n, fbin, ademcon, silentn
''' is "True") of the puerto table's first row. Saving a row sets conectarn to "True", so the receiver
''' service opens the port again with the new settings.
''' </summary>
Public Class frm_conf_ser
    Dim lengua As New lenguaje
    ReadOnly protocolos() As String = {"surgard", "sia", "d6500", "fbi", "ademco", "silent"}

    Private Function combo(ByVal puerto As Integer, ByVal columna As Integer) As ComboBox
        Return Me.Controls("ComboBox" & ((puerto - 1) * 6 + columna))
    End Function

    Private Sub frm_conf_ser_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_conf_ser()
        Try
            Dim rst As New ADODB.Recordset
            rst.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            For n As Integer = 1 To 8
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
                combo(n, 4).Items.AddRange(New Object() {"None", "Odd", "Pair", "Mark", "Space"})
                combo(n, 5).Items.Clear()
                combo(n, 5).Items.AddRange(New Object() {"1", "2"})
                combo(n, 6).Items.Clear()
                combo(n, 6).Items.AddRange(New Object() {"", "Surgard", "SIA", "D6500", "FBI", "Ademco", "Silent"})
                If rst.EOF Then
                    combo(n, 1).SelectedItem = ""
                    combo(n, 2).SelectedItem = "9600"
                    combo(n, 3).SelectedItem = "8"
                    combo(n, 4).SelectedItem = "None"
                    combo(n, 5).SelectedItem = "1"
                    combo(n, 6).SelectedItem = ""
                Else
                    combo(n, 1).SelectedItem = rst.Fields("puerto" & n).Value.ToString
                    combo(n, 2).SelectedItem = rst.Fields("velocidad" & n).Value.ToString
                    combo(n, 3).SelectedItem = rst.Fields("Num_bits" & n).Value.ToString
                    combo(n, 4).SelectedItem = rst.Fields("pariedad" & n).Value.ToString
                    combo(n, 5).SelectedItem = rst.Fields("bits" & n).Value.ToString
                    combo(n, 6).SelectedIndex = 0
                    For p As Integer = 0 To 5
                        If rst.Fields(protocolos(p) & n).Value.ToString = "True" Then combo(n, 6).SelectedIndex = p + 1
                    Next
                End If
            Next
            rst.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub guarda(ByVal n As Integer)
        Try
            Dim rst As New ADODB.Recordset
            rst.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rst.EOF Then dbs.Execute("insert into puerto (puerto1) values (null)")
            rst.Close()
            Dim valores As New List(Of String) From {combo(n, 1).Text, combo(n, 2).Text, combo(n, 3).Text, combo(n, 4).Text, combo(n, 5).Text}
            Dim sql As String = "update puerto set puerto" & n & " = ?, velocidad" & n & " = ?, Num_bits" & n & " = ?, pariedad" & n & " = ?, bits" & n & " = ?"
            For p As Integer = 0 To 5
                sql = sql & ", " & protocolos(p) & n & " = ?"
                valores.Add(CStr(combo(n, 6).SelectedIndex = p + 1))
            Next
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = dbs
            cmd.CommandText = sql & ", conectar" & n & " = 'True'"
            For Each valor As String In valores
                cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
            Next
            cmd.Execute()
            If idioma = "English" Then
                hist_aud("0000", "001", "CONFIGURATION CHANGE", "MODIFY SERIAL RECEIVER " & n, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            Else
                hist_aud("0000", "001", "CAMBIO CONFIGURACION", "MODIFICA RECEIBER SERIAL " & n, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button_Click(sender As Object, e As EventArgs) Handles Button1.Click, Button2.Click, Button3.Click, Button4.Click, Button5.Click, Button6.Click, Button7.Click, Button8.Click
        guarda(CInt(CType(sender, Button).Name.Substring(6)))
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub frm_conf_ser_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub
End Class

''' <summary>
''' Lists, adds and removes the station numbers stored in estaciones_cli for one client account,
''' whose value is copied from frm_client.Label1 into Label10 on load. Every query filters on that
''' account and goes through crea_comando, which binds values to ? placeholders on the shared dbs
''' connection. After each successful insert or delete, actualiza_lv1 reloads the list and hist_aud
''' writes an audit entry. The idioma value chooses English or Spanish for messages and audit text.
''' </summary>
Public Class Frm_estacion
    Dim cuenta_tmp As String
    Private Sub Frm_estacion_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Label10 must be filled before actualiza_lv1 runs, because each query binds its text
            ' as cuenta_mst.
            Label10.Text = frm_client.Label1.Text
            Label9.Text = frm_client.TextBox1.Text
            ComboBox2.Items.Clear()
            ' The blank first entry lets the combo stay empty, and Button1 treats empty text as
            ' nothing chosen.
            ComboBox2.Items.Add("")
            ' The choices are 1 through 9999, each added as text.
            For i = 1 To 9999
                ComboBox2.Items.Add(CStr(i))
            Next
            actualiza_lv1()
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Values are appended as positional adVarChar input parameters in argument order, so they must
    ''' match the ? marks from left to right. Size is the value's length, for example 2 for "42",
    ''' and an empty string gets size 1 instead of 0.
    ''' </summary>
    Private Function crea_comando(ByVal sql As String, ByVal ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        ' dbs must already be open when the command runs.
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter(, ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
        Next
        Return cmd
    End Function
    Private Sub actualiza_lv1()
        Dim rec As ADODB.Recordset
        Try
            ListView1.Items.Clear()
            rec = New ADODB.Recordset
            rec.Open(crea_comando("select * from estaciones_cli where cuenta_mst = ? order by numero desc", Label10.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While rec.EOF = False
                ' Column 0 holds the row id, and Button2 later reads it back through
                ' FocusedItem.Text as the key to delete.
                Dim agregar As ListViewItem = ListView1.Items.Add(rec.Fields("id").Value.ToString)
                ' SubItems.Add(1) creates a subitem with text "1", which is then replaced at once
                ' by numero.
                agregar.SubItems.Add(1).Text = rec.Fields("numero").Value.ToString
                rec.MoveNext()
            Loop
            If Not rec Is Nothing Then
                ' A State above zero means the recordset is still open.
                If rec.State > 0 Then rec.Close()
                rec = Nothing
            End If
        Catch ex As Exception
            ' Errors here are shown; the list keeps any rows added before the failure.
            Err.Clear()
            MsgBox(ex.Message)
            If Not rec Is Nothing Then
                If rec.State > 0 Then rec.Close()
                rec = Nothing
            End If
        End Try
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim rec As ADODB.Recordset
        Try
            If ComboBox2.Text <> "" Then
                rec = New ADODB.Recordset
                ' A matching row for this account and number means a duplicate, so no insert is
                ' made.
                rec.Open(crea_comando("select * from estaciones_cli where cuenta_mst = ? and numero = ?", Label10.Text, ComboBox2.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rec.EOF Then
                    If idioma = "English" Then
                        MsgBox("Number is already exists")
                    Else
                        MsgBox("El número ya existe")
                    End If
                Else
                    ' The insert runs, then the list is reloaded and the change is audited. The
                    ' combo is cleared only on this path.
                    crea_comando("insert into estaciones_cli (cuenta_mst,numero) values (?,?)", Label10.Text, ComboBox2.Text).Execute()
                    actualiza_lv1()
                    If idioma = "English" Then
                        ' Audit arguments are the account, ComboBox3 text, event, detail, hour and
                        ' operator text, and the two Frmmon labels.
                        hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CONFIGURATION CHANGED", "STATION NUMBER ADD ", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    Else
                        hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CAMBIA CONFIGURACION", "AGREGA NUMERO ESTACION", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    End If
                    ComboBox2.Text = ""
                End If
                If Not rec Is Nothing Then
                    If rec.State > 0 Then rec.Close()
                    rec = Nothing
                End If
            Else
                If idioma = "English" Then
                    MsgBox("Select Number List")
                Else
                    MsgBox("Elija un número de la Lista")
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim borrar As String = ""
        Try
            ' An empty list or no selection returns without any message.
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    If idioma = "English" Then
                        ' The MsgBoxResult is stored as its numeric text, so Yes becomes "6", and
                        ' CDbl turns it back to 6 to compare with vbYes.
                        borrar = MsgBox("Want to Delete the Record?", MsgBoxStyle.YesNo, "Remove")
                    Else
                        borrar = MsgBox("Desea Eliminar el Registro?", MsgBoxStyle.YesNo, "Eliminar")
                    End If
                    If CDbl(borrar) = vbYes Then
                        ' The id comes from the focused item. The account filter limits the delete
                        ' to rows of this account.
                        crea_comando("DELETE from estaciones_cli where cuenta_mst = ? and id = ?", Label10.Text, ListView1.FocusedItem.Text).Execute()
                        actualiza_lv1()
                        If idioma = "English" Then
                            hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CONFIGURATION CHANGED", "REMOVE STATION NUMBER", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                        Else
                            hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CAMBIA CONFIGURACION", "ELIMINA NUMERO ESTACION", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                        End If
                        ComboBox2.Text = ""
                    End If
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub
End Class

' Lists web access accounts from the accesso_php table in a ListView: a read-only recordset is
' opened on form load, reloaded into the list, and closed when the form closes. Double-clicking a
' row passes its id and user to frm_acceso_web, which is shown as a modal dialog. Right-clicking a
' selected row builds a one-entry context menu in the current language. Choosing that entry
' deletes the row by id and reloads the list from the same recordset.
Imports ADODB

Public Class Frm_cuentas
    Dim lengua As New lenguaje
    ''' <summary>
    ''' Opened in Load and kept open for the form's lifetime so actualiza_lv1 can requery it;
    ''' FormClosed closes it, so nothing may use it after that.
    ''' </summary>
    Private rst_accesoweb As ADODB.Recordset
    Private Sub Frm_cuentas_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        rst_accesoweb.Close()
        rst_accesoweb = Nothing
    End Sub

    Private Sub Frm_cuentas_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        lengua.gj_frm_cuentas()
        rst_accesoweb = New ADODB.Recordset
        ' The recordset must be open before actualiza_lv1 runs, because that method calls Requery
        ' on it rather than opening its own.
        rst_accesoweb.Open("select * from accesso_php", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
        actualiza_lv1()
    End Sub

    ''' <summary>
    ''' Rebuilds the list from scratch. It clears the list, then requeries so that deletions made
    ''' through dbs show up. Each record whose usuario is neither null nor empty becomes one row,
    ''' and other records are skipped.
    ''' </summary>
    Private Sub actualiza_lv1()
        ListView1.Items.Clear()
        rst_accesoweb.Requery()
        While Not rst_accesoweb.EOF
            If Not IsDBNull(rst_accesoweb.Fields("usuario").Value) Then
                If rst_accesoweb.Fields("usuario").Value.ToString <> "" Then
                    ' Column order is id, usuario, "apellidos nombres" and correo; the
                    ' double-click handler relies on id being the item text and usuario being
                    ' subitem 1.
                    With ListView1.Items.Add(rst_accesoweb.Fields("id").Value.ToString)
                        .SubItems.Add(1).Text = rst_accesoweb.Fields("usuario").Value.ToString
                        .SubItems.Add(2).Text = rst_accesoweb.Fields("apellidos").Value.ToString & " " & rst_accesoweb.Fields("nombres").Value.ToString
                        .SubItems.Add(3).Text = rst_accesoweb.Fields("correo").Value.ToString
                        ' A non-empty clave is appended as one more subitem after correo; rows
                        ' without one end at correo.
                        If Not IsDBNull(rst_accesoweb.Fields("clave").Value) Then
                            If rst_accesoweb.Fields("clave").Value.ToString <> "" Then
                                .SubItems.Add(3).Text = rst_accesoweb.Fields("clave").Value.ToString
                            End If
                        End If
                    End With
                End If
            End If
            ' MoveNext runs for skipped records too, so the loop always advances toward EOF.
            rst_accesoweb.MoveNext()
        End While
    End Sub

    ''' <summary>
    ''' Uses FocusedItem rather than the selection, so the row passed on is the one holding focus.
    ''' </summary>
    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        If ListView1.Items.Count > 0 Then
            If ListView1.SelectedItems.Count > 0 Then
                frm_acceso_web.cargar_web(ListView1.FocusedItem.Text, ListView1.FocusedItem.SubItems(1).Text)
                frm_acceso_web.TopLevel = True
                frm_acceso_web.ShowDialog()
            End If
        End If
    End Sub

    Private Sub SalirToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub ListView1_MouseCaptureChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.MouseCaptureChanged

    End Sub

    Private Sub ListView1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseClick
        ' The menu is cleared and rebuilt on every right-click, so its single entry always matches
        ' the current idioma value.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    ContextMenuStrip1.Items.Clear()
                    With ContextMenuStrip1.Items
                        If idioma = "English" Then
                            .Add("Delete Register")
                        Else
                            .Add("Eliminar Registro")
                        End If
                    End With
                    ContextMenuStrip1.Show(ListView1, e.Location)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The clicked text is compared with the same literal strings added in the MouseClick handler,
    ''' so each pair must change together or the delete never runs.
    ''' </summary>
    Private Sub ContextMenuStrip1_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ContextMenuStrip1.ItemClicked
        Try
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    If idioma = "English" Then
                        If e.ClickedItem.Text.ToString = "Delete Register" Then
                            If MsgBox("You Want to Delete Register", MsgBoxStyle.YesNo, "Delete Register") = vbYes Then
                                Dim cmd As New ADODB.Command
                                cmd.ActiveConnection = dbs
                                cmd.CommandText = "delete from accesso_php where id = ?"
                                ' The id is bound as a varchar parameter of up to 255 characters,
                                ' taken from the focused row's item text.
                                cmd.Parameters.Append(cmd.CreateParameter("id", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, ListView1.FocusedItem.Text))
                                cmd.Execute()
                                ' Reloading requeries the shared recordset, so the deleted row
                                ' disappears from the list.
                                actualiza_lv1()
                            End If
                        End If
                    Else
                        If e.ClickedItem.Text.ToString = "Eliminar Registro" Then
                            If MsgBox("Desdea Borrar el Registro", MsgBoxStyle.YesNo, "Eliminar Registro") = vbYes Then
                                Dim cmd As New ADODB.Command
                                cmd.ActiveConnection = dbs
                                cmd.CommandText = "delete from accesso_php where id = ?"
                                cmd.Parameters.Append(cmd.CreateParameter("id", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, ListView1.FocusedItem.Text))
                                cmd.Execute()
                                actualiza_lv1()
                            End If
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            ' A failure, such as a database error during the delete, is only shown to the user,
            ' and the list is not reloaded in that case.
            MsgBox(ex.Message)
            Err.Clear()
        End Try

    End Sub
End Class

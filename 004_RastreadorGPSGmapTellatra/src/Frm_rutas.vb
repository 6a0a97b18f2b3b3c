' frm_rutas.cs written in Visual Basic (see Frm_rutas.Designer.vb).
Namespace Rastreador_GPS_Gmap_Tellatra
Public Class Frm_rutas
    Private rst_rutas As ADODB.Recordset
    Dim lengua As New lenguaje

    ''' <summary>
    ''' Runs once per form load. Clears both inputs and opens the routes recordset that every
    ''' later refresh requeries. If the open fails, the message box shows and the form stays up
    ''' without a recordset.
    ''' </summary>
    Private Sub Frm_rutas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            lengua.lgj_frm_rutas()

            TextBox1.Text = ""
            TextBox2.Text = ""

            rst_rutas = New ADODB.Recordset
            rst_rutas.Open("select * from rutas", dbs, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

            acti_lv1()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the list from scratch. Column 0 holds id, column 1 holds nombre and column 2
    ''' holds descripcion. The other handlers read FocusedItem.Text and SubItems(1) by these
    ''' positions.
    ''' </summary>
    Private Sub acti_lv1()
        Try
            ListView1.Items.Clear()

            ' Requery rereads the table, so rows added or deleted through dbs.Execute show up.
            ' Without it the static cursor would keep showing the rows as they were when it was
            ' opened.
            rst_rutas.Requery()

            Do Until rst_rutas.EOF
                Dim lvi1 As ListViewItem = ListView1.Items.Add(rst_rutas.Fields("id").Value.ToString)
                ' The string passed to Add is overwritten at once by Text, so the visible value is
                ' always the database field.
                lvi1.SubItems.Add(1).Text = rst_rutas.Fields("nombre").Value.ToString
                lvi1.SubItems.Add(2).Text = rst_rutas.Fields("descripcion").Value.ToString

                rst_rutas.MoveNext()
            Loop
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Accepts letters, digits, control keys such as backspace, separators and punctuation
    ''' other than the single and double quote. Lowercase letters are turned to uppercase as
    ''' they are typed. Any other character, such as a symbol, is swallowed.
    ''' </summary>
    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
            If Char.IsLower(e.KeyChar) Then
                e.KeyChar = UCase(e.KeyChar)
                Exit Sub
            End If
        Else
            If Char.IsControl(e.KeyChar) Then
                e.Handled = False
                Exit Sub
            End If
            If Char.IsSeparator(e.KeyChar) Then
                e.Handled = False
                Exit Sub
            End If
            If Char.IsPunctuation(e.KeyChar) Then
                ' e.Handled is False on entry, so each comparison is True only for the quote it
                ' names, and that quote is swallowed.
                If e.Handled = Not (e.KeyChar = "'"c) Then
                    e.Handled = True
                    Exit Sub
                End If
                If e.Handled = Not (e.KeyChar = """"c) Then
                    e.Handled = True
                    Exit Sub
                End If
                e.Handled = False
                Exit Sub
            End If
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Same filter as TextBox1_KeyPress, applied to the description field.
    ''' </summary>
    Private Sub TextBox2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox2.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
            If Char.IsLower(e.KeyChar) Then
                e.KeyChar = UCase(e.KeyChar)
                Exit Sub
            End If
        Else
            If Char.IsControl(e.KeyChar) Then
                e.Handled = False
                Exit Sub
            End If
            If Char.IsSeparator(e.KeyChar) Then
                e.Handled = False
                Exit Sub
            End If
            If Char.IsPunctuation(e.KeyChar) Then
                If e.Handled = Not (e.KeyChar = "'"c) Then
                    e.Handled = True
                    Exit Sub
                End If
                If e.Handled = Not (e.KeyChar = """"c) Then
                    e.Handled = True
                    Exit Sub
                End If
                e.Handled = False
                Exit Sub
            End If
            e.Handled = True
        End If
    End Sub

    Private Sub Frm_rutas_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            ' The recordset is Nothing if the form never finished loading, so this check keeps
            ' Close from being called on nothing. A State above zero means the recordset is open.
            If Not rst_rutas Is Nothing Then
                If rst_rutas.State > 0 Then
                    rst_rutas.Close()
                End If
                rst_rutas = Nothing
            End If
            ' Reloads a combo box on the devices form, so a route added or deleted here shows
            ' there after this form closes.
            Frm_dispositivos.carga_cb1()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Try
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    ' Passes the focused row's id and name. MultiSelect is off, so the focused
                    ' row is normally the selected one.
                    frm_aplicar_horarios.cargar_evento(ListView1.FocusedItem.Text, ListView1.FocusedItem.SubItems(1).Text)

                    frm_aplicar_horarios.TopLevel = True
                    frm_aplicar_horarios.ShowDialog()
                Else
                    If idioma = "English" Then
                        MsgBox("Select Item")
                    Else
                        MsgBox("Elija Registro")
                    End If
                End If
            Else
                If idioma = "English" Then
                    MsgBox("No Items")
                Else
                    MsgBox("Sin Registros")
                End If
            End If
        Catch ex As Exception
            ' Errors here are cleared without any message, unlike the other handlers, which show
            ' the exception text.
            Err.Clear()
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            ' Both fields are required. A value of only spaces still counts as filled.
            If TextBox1.Text <> "" And TextBox2.Text <> "" Then
                ' Doubling each single quote keeps the quote inside the SQL string literal. For
                ' example, O'HARA becomes O''HARA.
                Dim nombre As String = TextBox1.Text.Replace("'", "''")
                Dim descripcion As String = TextBox2.Text.Replace("'", "''")
                Dim rec_de As New ADODB.Recordset
                rec_de.Open("select nombre from rutas where nombre = '" & nombre & "'", dbs, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                ' EOF on the lookup means no route has this name yet. The name match follows the
                ' database's own comparison rules.
                If rec_de.EOF = True Then
                    dbs.Execute("insert into rutas (nombre,descripcion) values ('" & nombre & "','" & descripcion & "')")
                Else
                    If idioma = "English" Then
                        MsgBox("The Entered Route Already Exists ")
                    Else
                        MsgBox("La Ruta Ingresada ya Existe")
                    End If
                End If
                ' The inputs are cleared and the list is refreshed whether or not the insert
                ' happened.
                rec_de.Close()
                rec_de = Nothing
                TextBox1.Text = ""
                TextBox2.Text = ""
                acti_lv1()
            Else
                If idioma = "English" Then
                    MsgBox("You must fill out the required fields")
                Else
                    MsgBox("Debe llenar los campos Obligatorios")
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            ' When the list is empty, nothing happens and no message is shown.
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    Dim a1 As String
                    If idioma = "English" Then
                        a1 = MsgBox("You Want to Delete Register", MsgBoxStyle.YesNo, "Delete Zone")
                    Else
                        a1 = MsgBox("Desea Eliminar el Registro", MsgBoxStyle.YesNo, "Borrar Zona")
                    End If
                    ' The result goes through a string to a number before the comparison with
                    ' MsgBoxResult.Yes.
                    If a1 = MsgBoxResult.Yes Then
                        ' The id is sent as a quoted string literal, with any quotes doubled, and
                        ' the database compares it against the id column.
                        dbs.Execute("delete from rutas where id = '" & ListView1.FocusedItem.Text.Replace("'", "''") & "'")
                    End If

                    ' The list is refreshed after either answer, Yes or No.
                    TextBox1.Text = ""
                    TextBox2.Text = ""
                    acti_lv1()
                Else
                    If idioma = "English" Then
                        MsgBox("Choose a record to delete")
                    Else
                        MsgBox("Elija un registro para eliminar")
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Close()
    End Sub
End Class
End Namespace

''' <summary>
''' Edits the mail-server configuration kept in the smtp table. Loading reads the first row of
''' "select * from smtp" into the text boxes and check box, and the Salir menu item writes them back
''' and closes the form. Saving requeries the recordset opened at load to choose between an insert,
''' when the table is empty, and an update. Every value goes through ejecutar_smtp as a positional
''' string parameter, and an audit entry follows, worded by the idioma setting. The KeyPress
''' handlers reject apostrophes, double quotes and symbols in the text boxes, and allow digits only
''' in the port box.
''' </summary>
Public Class Frm_smtp
    Dim rst_smtp As New ADODB.Recordset 'Recordset de la tabla SMTP
    Dim lengua As New lenguaje
    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Try
            ' Requery reuses the recordset opened by Frm_smtp_Load and refreshes its rows, so a
            ' row added since the form opened is seen and gets updated instead of inserted again.
            rst_smtp.Requery()
            If rst_smtp.EOF Then
                ' Values bind to the ? marks by position, so their order must match the column
                ' list. The check box is sent as CStr of a Boolean, "True" or "False", which
                ' Frm_smtp_Load turns back with CBool.
                ejecutar_smtp("insert into smtp (server,puerto,usuario,clave,correo,empresa,mensaje,ssl_1,server_url) values (?,?,?,?,?,?,?,?,?)", _
                TextBox1.Text, TextBox2.Text, TextBox3.Text, TextBox4.Text, TextBox5.Text, TextBox6.Text, TextBox7.Text, CStr(CheckBox1.Checked), TextBox13.Text)
            Else
                ' Here ssl_1 comes before mensaje, unlike in the insert, so the arguments swap
                ' order too. With no WHERE clause the update rewrites every row of smtp.
                ejecutar_smtp("update smtp set server = ?, puerto = ?,usuario = ?, clave = ?,correo = ?,empresa = ?, ssl_1 = ?, mensaje = ?, server_url = ?", _
                TextBox1.Text, TextBox2.Text, TextBox3.Text, TextBox4.Text, TextBox5.Text, TextBox6.Text, CStr(CheckBox1.Checked), TextBox7.Text, TextBox13.Text)
            End If

            If idioma = "English" Then
                ' Right("0000", 4) yields "0000" unchanged. Only the literal texts differ between
                ' the two branches.
                hist_aud(Microsoft.VisualBasic.Right("0000", 4), "001", "CONFIGURATION CHANGE", "MODIFY MAIL SERVER", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            Else
                hist_aud(Microsoft.VisualBasic.Right("0000", 4), "001", "CAMBIO CONFIGURACION", "MODIFICA SERVIDOR CORREO", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            End If

            ' The form closes only when the write and the audit call both succeed. A failed save
            ' leaves it open with the user's input intact.
            Me.Close()
        Catch ex As Exception
            ' If the audit call fails, the row has already been written, although the form stays
            ' open.
            MsgBox(ex.Message)
            Err.Clear()
            Exit Sub
        End Try
    End Sub

    'Ejecuta una sentencia con sus valores como parametros
    Private Sub ejecutar_smtp(sql As String, ParamArray valores() As String)
        ' A new command on the shared connection dbs is built for each call. Callers must pass
        ' exactly as many values as the statement has ? marks.
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As String In valores
            ' Each parameter is a Unicode varchar sized to its value, with a floor of 1 for empty
            ' boxes: "" gives size 1, and "smtp.host" gives 9.
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
        Next
        cmd.Execute()
    End Sub

    Private Sub Frm_smtp_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' The recordset stays closed if Open failed in Frm_smtp_Load, and Close on a closed
        ' recordset raises an error, hence the state check.
        If rst_smtp.State = ADODB.ObjectStateEnum.adStateOpen Then rst_smtp.Close()
        rst_smtp = Nothing
    End Sub

    Private Sub Frm_smtp_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Escape closes without saving; only the Salir item writes to the table.
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub Frm_smtp_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        lengua.lgj_frm_smtp()
        Try
            TextBox1.Text = ""
            TextBox2.Text = ""
            TextBox3.Text = ""
            TextBox4.Text = ""
            TextBox5.Text = ""
            TextBox6.Text = ""
            TextBox7.Text = ""
            TextBox13.Text = ""

            ' This replaces the recordset created with the field. It must be open for the Requery
            ' in the save handler to work.
            rst_smtp = New ADODB.Recordset
            rst_smtp.Open("select * from smtp", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If rst_smtp.EOF Then
            Else
                ' ToString on a DBNull field gives an empty string, so null columns show as blank
                ' boxes.
                TextBox1.Text = rst_smtp.Fields("server").Value.ToString
                TextBox2.Text = rst_smtp.Fields("Puerto").Value.ToString
                TextBox3.Text = rst_smtp.Fields("Usuario").Value.ToString
                TextBox4.Text = rst_smtp.Fields("clave").Value.ToString
                TextBox5.Text = rst_smtp.Fields("correo").Value.ToString
                TextBox6.Text = rst_smtp.Fields("empresa").Value.ToString
                TextBox7.Text = rst_smtp.Fields("mensaje").Value.ToString
                ' CBool accepts the "True"/"False" text the save writes. A null or other text
                ' makes it throw, which jumps to the Catch and leaves server_url unread.
                CheckBox1.Checked = CBool(rst_smtp.Fields("ssl_1").Value.ToString)
                ' TextBox13 stays at the blank set above unless server_url holds non-empty text.
                If Not IsDBNull(rst_smtp.Fields("server_url").Value) Then
                    If rst_smtp.Fields("server_url").Value.ToString <> "" Then
                        TextBox13.Text = rst_smtp.Fields("server_url").Value.ToString
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Letters, digits, control keys such as Backspace, and separators such as space pass through.
    ''' Punctuation passes except apostrophe and double quote, and anything else is blocked through
    ''' Handled.
    ''' </summary>
    Private Sub TextBox1_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
            Exit Sub
        End If
        If Char.IsControl(e.KeyChar) Then
            e.Handled = False
            Exit Sub
        End If
        If Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
            Exit Sub
        End If
        If Char.IsPunctuation(e.KeyChar) Then
            ' The = compares rather than assigns. Handled arrives False, so this test is true only
            ' for an apostrophe, and the next one only for a double quote. For example, ' gives
            ' False = Not True, which is true, so the key is dropped, while . fails both tests and
            ' reaches the Else.
            If e.Handled = Not (e.KeyChar = "'"c) Then 'apostrofe
                e.Handled = True
            ElseIf e.Handled = Not (e.KeyChar = """"c) Then 'comillas
                e.Handled = True
            Else
                e.Handled = False
            End If
            Exit Sub
        End If
        ' Reached by characters outside the allowed categories, for example + or $, which Char
        ' classes as symbols, not punctuation; @ counts as punctuation, so mail addresses can be
        ' typed.
        e.Handled = True 'para evitar cualquier otro caracter
    End Sub

    ''' <summary>
    ''' This is the same filter as TextBox1_KeyPress, as are the handlers for TextBox4 to TextBox7,
    ''' so a change to the allowed characters has to be made in each copy.
    ''' </summary>
    Private Sub TextBox3_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
            Exit Sub
        End If
        If Char.IsControl(e.KeyChar) Then
            e.Handled = False
            Exit Sub
        End If
        If Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
            Exit Sub
        End If
        If Char.IsPunctuation(e.KeyChar) Then
            If e.Handled = Not (e.KeyChar = "'"c) Then 'apostrofe
                e.Handled = True
            ElseIf e.Handled = Not (e.KeyChar = """"c) Then 'comillas
                e.Handled = True
            Else
                e.Handled = False
            End If
            Exit Sub
        End If
        e.Handled = True 'para evitar cualquier otro caracter
    End Sub
    Private Sub TextBox4_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
            Exit Sub
        End If
        If Char.IsControl(e.KeyChar) Then
            e.Handled = False
            Exit Sub
        End If
        If Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
            Exit Sub
        End If
        If Char.IsPunctuation(e.KeyChar) Then
            If e.Handled = Not (e.KeyChar = "'"c) Then 'apostrofe
                e.Handled = True
            ElseIf e.Handled = Not (e.KeyChar = """"c) Then 'comillas
                e.Handled = True
            Else
                e.Handled = False
            End If
            Exit Sub
        End If
        e.Handled = True 'para evitar cualquier otro caracter
    End Sub
    Private Sub TextBox5_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox5.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
            Exit Sub
        End If
        If Char.IsControl(e.KeyChar) Then
            e.Handled = False
            Exit Sub
        End If
        If Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
            Exit Sub
        End If
        If Char.IsPunctuation(e.KeyChar) Then
            If e.Handled = Not (e.KeyChar = "'"c) Then 'apostrofe
                e.Handled = True
            ElseIf e.Handled = Not (e.KeyChar = """"c) Then 'comillas
                e.Handled = True
            Else
                e.Handled = False
            End If
            Exit Sub
        End If
        e.Handled = True 'para evitar cualquier otro caracter
    End Sub
    Private Sub TextBox6_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox6.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
            Exit Sub
        End If
        If Char.IsControl(e.KeyChar) Then
            e.Handled = False
            Exit Sub
        End If
        If Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
            Exit Sub
        End If
        If Char.IsPunctuation(e.KeyChar) Then
            If e.Handled = Not (e.KeyChar = "'"c) Then 'apostrofe
                e.Handled = True
            ElseIf e.Handled = Not (e.KeyChar = """"c) Then 'comillas
                e.Handled = True
            Else
                e.Handled = False
            End If
            Exit Sub
        End If
        e.Handled = True 'para evitar cualquier otro caracter
    End Sub
    Private Sub TextBox7_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox7.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
            Exit Sub
        End If
        If Char.IsControl(e.KeyChar) Then
            e.Handled = False
            Exit Sub
        End If
        If Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
            Exit Sub
        End If
        If Char.IsPunctuation(e.KeyChar) Then
            If e.Handled = Not (e.KeyChar = "'"c) Then 'apostrofe
                e.Handled = True
            ElseIf e.Handled = Not (e.KeyChar = """"c) Then 'comillas
                e.Handled = True
            Else
                e.Handled = False
            End If
            Exit Sub
        End If
        e.Handled = True 'para evitar cualquier otro caracter
    End Sub

    ''' <summary>
    ''' Only digits and control keys are allowed in the port box, so spaces, signs and punctuation
    ''' are dropped. Pasted text does not raise KeyPress and is not filtered.
    ''' </summary>
    Private Sub TextBox2_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        If Char.IsDigit(e.KeyChar) Then
            e.Handled = False
            Exit Sub
        End If
        If Char.IsControl(e.KeyChar) Then
            e.Handled = False
            Exit Sub
        End If
        e.Handled = True
    End Sub

End Class

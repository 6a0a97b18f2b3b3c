' Maintains numbered code tables stored in two database tables: "tablas" holds each table number
' and its name, and "tabla" holds the codes of each table with description, event type, priority,
' procedure text and five boolean flags. The user types a two-digit table number in ComboBox1.
' Leaving that box looks up or creates the "tablas" row and fills ComboBox2 with the table's
' codes. Choosing a code loads its row into the editors. Button1 then inserts or updates the row,
' Button2 or F2 deletes it, and the copy menu clones every missing code from another table. Most
' methods open a fresh Recordset into the shared rst_tabla or rst_tablas field on the global dbs
' connection and close it before returning. Every saved change is also passed to hist_aud.
Imports System.Windows.Forms
Imports ADODB
Public Class frm_tabla
    Dim lengua As New lenguaje()
    ''' <summary>
    ''' Table-header recordset used by Load and ComboBox1_Leave. It is replaced by a new instance
    ''' before each Open, and ComboBox1_SelectedIndexChanged uses a local of the same name instead.
    ''' </summary>
    Dim rst_tablas As New Recordset
    ''' <summary>
    ''' Code-row recordset shared by item_codigo, Button1, ComboBox1_Leave and
    ''' ComboBox2_SelectedIndexChanged. Each of them assigns a new Recordset before opening it.
    ''' Button1's Catch inspects whatever instance was assigned last; item_tabla shadows it with a
    ''' local.
    ''' </summary>
    Dim rst_tabla As New Recordset

    ''' <summary>
    ''' Doubles every single quote so a value can sit inside the quoted literals of the concatenated
    ''' SQL; for example O'NEIL becomes O''NEIL. Checkbox values are concatenated without it because
    ''' they become the text True or False.
    ''' </summary>
    Private Function sql_txt(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Rebuilds the ComboBox1 list from every non-empty table number in "tablas", then resets the
    ''' whole code editor. It empties ComboBox2's items, and item_codigo is expected to refill them
    ''' afterwards.
    ''' </summary>
    Private Sub item_tabla()
        Try
            Dim tabla_temp As String
            Dim rst_tabla As New Recordset

            ' The typed table number is saved before Items.Clear and written back after the
            ' refill, so the user's entry survives the reload even when it is not yet in the list.
            tabla_temp = ComboBox1.Text
            ComboBox1.Items.Clear()
            rst_tabla.Open("select * from tablas", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Do While Not rst_tabla.EOF
                ' And evaluates both sides, but DBNull.ToString returns an empty string, so the
                ' second test does not throw for null values.
                If Not (IsDBNull(rst_tabla.Fields("tabla").Value)) And rst_tabla.Fields("tabla").Value.ToString <> "" Then
                    ComboBox1.Items.Add(rst_tabla.Fields("tabla").Value.ToString)
                End If
                rst_tabla.MoveNext()
            Loop
            rst_tabla.Close()
            ComboBox1.Text = tabla_temp
            ComboBox2.Items.Clear()
            ComboBox3.Text = ""
            TextBox2.Text = ""
            TextBox1.Text = ""
            ComboBox4.Text = ""
            CheckBox1.Checked = False
            CheckBox2.Checked = False
            CheckBox3.Checked = False
            CheckBox4.Checked = False
            CheckBox5.Checked = False

            ComboBox2.Focus()

        Catch ex As Exception
            ' Every error is only reported in a message box; Err.Clear resets the legacy Err
            ' object so a stale error does not remain.
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Lists the codes stored for the table number currently in ComboBox1 and clears the detail
    ''' editors. It runs after a leave, a save, a delete and a copy so that the list matches the
    ''' database.
    ''' </summary>
    Private Sub item_codigo()
        Try
            Dim rst_tabla_temp As String

            ' Kept for the same reason as in item_tabla: the code text is restored after the items
            ' are replaced.
            rst_tabla_temp = ComboBox2.Text
            ComboBox2.Items.Clear()
            rst_tabla = New Recordset
            rst_tabla.Open("select codigo from tabla where tabla = '" & sql_txt(ComboBox1.Text) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Do While Not rst_tabla.EOF
                If Not (IsDBNull(rst_tabla.Fields("codigo").Value)) And rst_tabla.Fields("codigo").Value.ToString <> "" Then
                    ComboBox2.Items.Add(rst_tabla.Fields("codigo").Value.ToString)
                End If
                rst_tabla.MoveNext()
            Loop
            rst_tabla.Close()
            ComboBox2.Text = rst_tabla_temp
            ' Detail fields are cleared here. After a save, Button1 calls
            ' ComboBox2_SelectedIndexChanged right after this method to load them back from the
            ' stored row.
            ComboBox3.Text = ""
            TextBox2.Text = ""
            TextBox1.Text = ""
            ComboBox4.Text = ""
            CheckBox1.Checked = False
            CheckBox2.Checked = False
            CheckBox3.Checked = False
            CheckBox4.Checked = False
            CheckBox5.Checked = False
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Saves the current code. The checks run in a fixed order: table, code, description, event
    ''' type, priority. Only the first failing check is reported. When all pass, the row is updated
    ''' if it exists and inserted if it does not.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            If ComboBox1.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter a Table Number")
                Else
                    MsgBox("Ingrese un Nùmero de tabla")
                End If
            ElseIf ComboBox2.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter Code")
                Else
                    MsgBox("Ingrese el Código")
                End If
            ElseIf TextBox2.Text = "" And CheckBox2.Checked = False And CheckBox3.Checked = False And CheckBox4.Checked = False Then
                If idioma = "English" Then
                    MsgBox("Enter Description")
                Else
                    MsgBox("Debe Ingresar la Descripción")
                End If
            ElseIf ComboBox3.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter Event Type")
                Else
                    MsgBox("Ingrese el Tipo de Evento")
                End If
            ElseIf ComboBox4.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter the Priority of Event")
                Else
                    MsgBox("Ingrese la prioridad del Evento")
                End If
            Else
                ' The existence of a row with this table and code decides between update and
                ' insert. The recordset is only read for that decision; the write itself goes
                ' through dbs.Execute.
                rst_tabla = New Recordset
                rst_tabla.Open("select * from tabla where tabla = '" & sql_txt(ComboBox1.Text) & "' and codigo = '" & sql_txt(ComboBox2.Text) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Not rst_tabla.EOF Then
                    ' Checked values are written as the quoted strings True or False.
                    ' ComboBox2_SelectedIndexChanged turns them back into booleans with CBool.
                    Dbs.Execute("update tabla set descripcion = '" & sql_txt(TextBox2.Text) & "', tipo = '" & sql_txt(ComboBox3.Text) & "', prioridad = '" & sql_txt(ComboBox4.Text) & "', nin_tra = '" & CheckBox1.Checked & "', autotest = '" & CheckBox2.Checked & "', entrada = '" & CheckBox3.Checked & "', salida = '" & CheckBox4.Checked & "', procedimiento = '" & sql_txt(TextBox1.Text) & "', no_busca_zona = '" & CheckBox5.Checked & "' where codigo = '" & sql_txt(ComboBox2.Text) & "' and tabla = '" & sql_txt(ComboBox1.Text) & "'")
                    If idioma = "English" Then
                        ' hist_aud receives the fixed values 0000 and 001, a change category, a
                        ' message naming table and code, the time and operator, and the text of
                        ' two labels on Frmmon. Only the wording changes with the language.
                        hist_aud("0000", "001", "CONFIGURATION CHANGE", "MODIFIED CODE OF TABLE " & ComboBox1.Text & " - " & ComboBox2.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    Else
                        hist_aud("0000", "001", "CAMBIO CONFIGURACION", "MODIFICA CODIGO DE TABLA " & ComboBox1.Text & " - " & ComboBox2.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    End If
                Else
                    Dbs.Execute("insert into tabla (tabla,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,salida,procedimiento,no_busca_zona) values ('" & sql_txt(ComboBox1.Text) & "','" & sql_txt(ComboBox2.Text) & "','" & sql_txt(TextBox2.Text) & "','" & sql_txt(ComboBox3.Text) & "','" & sql_txt(ComboBox4.Text) & "','" & CheckBox1.Checked & "','" & CheckBox2.Checked & "','" & CheckBox3.Checked & "','" & CheckBox4.Checked & "','" & sql_txt(TextBox1.Text) & "','" & CheckBox5.Checked & "')")
                    If idioma = "English" Then
                        hist_aud("0000", "001", "CONFIGURATION CHANGE", "ADD CODE TABLE " & ComboBox1.Text & " - " & ComboBox2.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    Else
                        hist_aud("0000", "001", "CAMBIO CONFIGURACION", "AGREGA CODIGO DE TABLA " & ComboBox1.Text & " - " & ComboBox2.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    End If
                End If
                ' After the save, the code list is refreshed and the editors are reloaded from the
                ' stored row. The call passes Nothing as event arguments, which that handler does
                ' not read.
                rst_tabla.Close()
                item_codigo()
                ComboBox2_SelectedIndexChanged(ComboBox2, Nothing)
            End If
        Catch ex As Exception
            ' When the shared recordset is on a record with an edit pending (EditMode greater than
            ' zero), the edit is cancelled, its filter cleared and the recordset closed before the
            ' error is shown.
            If Not rst_tabla.BOF And Not rst_tabla.EOF Then
                If Not rst_tabla.BOF And Not rst_tabla.EOF Then
                    If rst_tabla.EditMode > 0 Then
                        rst_tabla.CancelUpdate()
                        rst_tabla.Filter = ""
                        rst_tabla.Close()
                    End If
                End If
            End If
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub frm_tabla_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
    End Sub

    ''' <summary>
    ''' F2 runs the same delete path as Button2, including its confirmation, and Escape closes the
    ''' form.
    ''' </summary>
    Private Sub frm_tabla_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F2 Then
            Button2_Click(Button2, Nothing)
        End If
        If e.KeyCode = Keys.Escape Then
            Close()
        End If
    End Sub

    Private Sub frm_tabla_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' This call is outside the Try, so an exception raised by it is not caught by this
        ' handler.
        lengua.lgj_frm_tabla()
        Try
            TextBox2.Text = ""
            TextBox1.Text = ""
            CheckBox1.Checked = False
            CheckBox2.Checked = False
            CheckBox3.Checked = False
            CheckBox4.Checked = False
            CheckBox5.Checked = False

            ComboBox1.Items.Clear()
            ComboBox2.Items.Clear()
            ComboBox3.Items.Clear()
            ComboBox4.Items.Clear()
            ' Each combo starts with one empty item so that a blank choice stays available in the
            ' drop-down list.
            ComboBox1.Items.Add("")
            ComboBox2.Items.Add("")
            ComboBox3.Items.Add("")
            ComboBox4.Items.Add("")
            ComboBox1.Text = ""
            ComboBox2.Text = ""
            ComboBox3.Text = ""
            ComboBox4.Text = ""
            ' The priority list is 1 through 9, after the blank entry.
            For x As Integer = 1 To 9
                ComboBox4.Items.Add(CStr(x))
            Next
            ' Requery re-runs rst21's query so its current rows are read from the first record.
            ' Each non-empty "nombre" becomes a choice in the event-type list.
            rst21.Requery()
            Do While Not rst21.EOF
                If Not (IsDBNull(rst21.Fields("nombre").Value)) And rst21.Fields("nombre").Value.ToString <> "" Then
                    ComboBox3.Items.Add(rst21.Fields("nombre").Value.ToString)
                End If
                rst21.MoveNext()
            Loop
            ' Table numbers come from "tablas", which holds one row per table number.
            rst_tablas = New Recordset
            rst_tablas.Open("select * from tablas", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Do While Not rst_tablas.EOF
                If Not (IsDBNull(rst_tablas.Fields("tabla").Value)) And rst_tablas.Fields("tabla").Value.ToString <> "" Then
                    ComboBox1.Items.Add(rst_tablas.Fields("tabla").Value.ToString)
                End If
                rst_tablas.MoveNext()
            Loop
            rst_tablas.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Only digits and control characters such as Backspace reach the table box; every other key is
    ''' swallowed by setting Handled.
    ''' </summary>
    Private Sub ComboBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ComboBox1.KeyPress
        If Char.IsDigit(e.KeyChar) Then
            e.Handled = False
            Return

        End If
        If Char.IsControl(e.KeyChar) Then
            e.Handled = False
            Return
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Validates and resolves the typed table number when focus leaves ComboBox1. A number shorter
    ''' than two characters only gets a warning; for example "7" is rejected and "07" goes on to the
    ''' lookup.
    ''' </summary>
    Private Sub ComboBox1_Leave(sender As Object, e As EventArgs) Handles ComboBox1.Leave
        Try
            If Len(ComboBox1.Text) < 2 Then
                If idioma = "English" Then
                    MsgBox("Enter 2 Digits for Table", vbExclamation)
                Else
                    MsgBox("Ingrese 2 Dígitos para la Tabla", vbExclamation)
                End If
                Return
            End If
            rst_tablas = New Recordset
            rst_tablas.Open("select * from tablas where tabla = '" & sql_txt(ComboBox1.Text) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            ' The table exists. If it has no name, the user is asked for one. A non-empty answer
            ' is written back through the open optimistic recordset with Update and shown in
            ' Label7; an empty answer leaves the row unnamed and Label7 shows No Name.
            If Not rst_tablas.EOF Then
                If IsDBNull(rst_tablas.Fields("nombre").Value) Or rst_tablas.Fields("nombre").Value.ToString = "" Then
                    Dim tablas_num As String

                    If idioma = "English" Then
                        tablas_num = InputBox("Enter a Name for the Table", "Table Name")
                    Else
                        tablas_num = InputBox("Ingrese un Nombre para la Tabla", "Nombre de la Tabla")
                    End If
                    If tablas_num <> "" Then
                        rst_tablas.Fields("nombre").Value = tablas_num
                        rst_tablas.Update()
                        Label7.Text = tablas_num
                    Else
                        If idioma = "English" Then
                            Label7.Text = "No Name"
                        Else
                            Label7.Text = "Sin Nombre"
                        End If
                    End If
                End If
                ' Adds the table's codes to ComboBox2 without clearing it first. item_tabla and
                ' item_codigo below replace the list again.
                rst_tabla = New Recordset
                rst_tabla.Open("select * from tabla where tabla = '" & sql_txt(ComboBox1.Text) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                Do While Not rst_tabla.EOF
                    If Not (IsDBNull(rst_tabla.Fields("codigo").Value)) And rst_tabla.Fields("codigo").Value.ToString <> "" Then
                        ComboBox2.Items.Add(rst_tabla.Fields("codigo").Value.ToString)
                    End If
                    rst_tabla.MoveNext()
                Loop
                rst_tabla.Close()
            Else
                ' MsgBox returns a MsgBoxResult. Stored in a String it becomes its numeric text,
                ' so Val gives 6 when the user answers Yes.
                Dim resp As String
                If idioma = "English" Then
                    resp = MsgBox("Table does not Exist want to Create it?", vbYesNo, "Create Tables?")
                Else
                    resp = MsgBox("La Tabla no Existe Desea Crearla", vbYesNo, "Crear Tablas?")
                End If
                If Val(resp) = 6 Then
                    Label7.Text = ""
                    Dim tablas_num As String
                    If idioma = "English" Then
                        tablas_num = InputBox("Enter the Name for the Table", "Table Name")
                    Else
                        tablas_num = InputBox("Ingrese el Nombre para la Tabla", "Nombre de la Tabla")
                    End If
                    ' An empty name cancels the creation: no "tablas" row is inserted, focus
                    ' returns to ComboBox1, and the refresh below is skipped.
                    If tablas_num = "" Then
                        If idioma = "English" Then
                            MsgBox("Enter a Name for the Table", vbInformation)
                        Else
                            MsgBox("Debe Ingresar un Nombre para la Tabla", vbInformation)
                        End If
                        ComboBox1.Focus()
                        Return
                    Else
                        Label7.Text = tablas_num
                        ' The new table gets only its number and name; its codes are added later
                        ' through Button1 or the copy menu.
                        dbs.Execute("insert into tablas (tabla,nombre) values ('" & sql_txt(ComboBox1.Text) & "','" & sql_txt(tablas_num) & "')")
                    End If
                End If
            End If
            ' Both lists are rebuilt whether the table was found, created or declined.
            rst_tablas.Close()
            item_tabla()
            item_codigo()
        Catch ex As Exception
            MsgBox(ex.Message)
            ' State greater than zero means the recordset is still open, so only open recordsets
            ' are closed after an error.
            If rst_tablas.State > 0 Then
                rst_tablas.Close()
            End If
            If rst_tabla.State > 0 Then
                rst_tabla.Close()
            End If
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Filters keys in the code box. Letters and digits pass, and lower case is turned into upper
    ''' case by replacing KeyChar, so "a" arrives as "A". Control keys and separators such as space
    ''' pass.
    ''' </summary>
    Private Sub ComboBox2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ComboBox2.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
            If Char.IsLower(e.KeyChar) Then
                e.KeyChar = UCase(e.KeyChar)
                Return
            End If
            Return
        End If
        If Char.IsControl(e.KeyChar) Then
            e.Handled = False
            Return
        End If
        If Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
            Return
        End If
        ' Within punctuation, Not binds to the character test. Handled is still False at this
        ' point, so the first test matches only an apostrophe and the second only a double quote;
        ' both are blocked. Other punctuation such as "-" passes.
        If Char.IsPunctuation(e.KeyChar) Then
            If e.Handled = Not e.KeyChar = "'" Then
                e.Handled = True
                Return
            End If
            If e.Handled = Not e.KeyChar = """" Then
                e.Handled = True
                Return
            End If
            e.Handled = False
            Return
        End If
        ' Any remaining character, such as a math or currency symbol, is rejected.
        e.Handled = True
        Return
    End Sub

    ''' <summary>
    ''' Leaving the code box runs the same lookup as picking a code from the list, so typed codes
    ''' are resolved too.
    ''' </summary>
    Private Sub ComboBox2_Leave(sender As Object, e As EventArgs) Handles ComboBox2.Leave
        ComboBox2_SelectedIndexChanged(ComboBox2, Nothing)
    End Sub

    ''' <summary>
    ''' Loads the row for the current table and code into the editors. If there is no such row, the
    ''' user is asked whether to add it; Yes clears the editors for a new entry and No leaves them
    ''' unchanged. Nothing happens while the code text is empty.
    ''' </summary>
    Private Sub ComboBox2_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBox2.SelectedIndexChanged
        Try
            If ComboBox2.Text <> "" Then
                If ComboBox1.Text = "" Then
                    If idioma = "English" Then
                        MsgBox("Enter a Table Number")
                    Else
                        MsgBox("Ingrese un nùmero de tabla")
                    End If
                Else
                    ' The procedure box is cleared first because it is assigned below only when
                    ' the stored value is non-empty. The description is not cleared here, so an
                    ' empty stored description leaves TextBox2 as it was.
                    TextBox1.Text = ""
                    rst_tabla = New Recordset
                    rst_tabla.Open("select * from tabla where tabla = '" & sql_txt(ComboBox1.Text) & "' and codigo = '" & sql_txt(ComboBox2.Text) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If Not rst_tabla.EOF Then
                        If Not (IsDBNull(rst_tabla.Fields("descripcion").Value)) AndAlso rst_tabla.Fields("descripcion").Value.ToString <> "" Then
                            TextBox2.Text = rst_tabla.Fields("descripcion").Value.ToString
                        End If
                        If Not (IsDBNull(rst_tabla.Fields("procedimiento").Value)) AndAlso rst_tabla.Fields("procedimiento").Value.ToString <> "" Then
                            TextBox1.Text = rst_tabla.Fields("procedimiento").Value.ToString
                        End If
                        If Not (IsDBNull(rst_tabla.Fields("no_busca_zona").Value)) Then
                            If rst_tabla.Fields("no_busca_zona").Value.ToString <> "" Then
                                ' The flag is stored as text such as True or False, which CBool
                                ' converts; a null or empty value unchecks the box.
                                CheckBox5.Checked = CBool(rst_tabla.Fields("no_busca_zona").Value)
                            Else
                                CheckBox5.Checked = False
                            End If
                        Else
                            CheckBox5.Checked = False
                        End If
                        ' Type and priority are assigned without a null check; a conversion error
                        ' here ends in the Catch below.
                        Me.ComboBox3.Text = rst_tabla.Fields("tipo").Value
                        Me.ComboBox4.Text = rst_tabla.Fields("prioridad").Value
                        ' These flags are converted without a null check; their values come from
                        ' the True and False strings that Button1 writes.
                        Me.CheckBox1.Checked = CBool(rst_tabla.Fields("nin_tra").Value)
                        Me.CheckBox2.Checked = CBool(rst_tabla.Fields("autotest").Value)
                        Me.CheckBox3.Checked = CBool(rst_tabla.Fields("entrada").Value)
                        Me.CheckBox4.Checked = CBool(rst_tabla.Fields("salida").Value)
                    Else
                        Dim resp2 As String
                        If idioma = "English" Then
                            resp2 = MsgBox("The Code does not Exist you want to Add?", vbYesNo, "Create Tables?")
                        Else
                            resp2 = MsgBox("El Código no Existe Desea Agregarlo", vbYesNo, "Crear Tablas?")
                        End If
                        ' resp2 holds the MsgBoxResult as text, so "6" compared with 6 means the
                        ' user answered Yes.
                        If resp2 = 6 Then
                            TextBox2.Text = ""
                            ComboBox3.Text = ""
                            ComboBox4.Text = ""
                            TextBox1.Text = ""
                            CheckBox1.Checked = False
                            CheckBox2.Checked = False
                            CheckBox3.Checked = False
                            CheckBox4.Checked = False
                            CheckBox5.Checked = False
                        End If
                    End If
                    rst_tabla.Close()
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub


    ''' <summary>
    ''' Deletes the row for the current table and code after confirmation, passes the change to
    ''' hist_aud and refreshes the code list. Only the code box is checked for emptiness.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        Try
            If ComboBox2.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter the Code to Delete")
                Else
                    MsgBox("ingrese el Código a Eliminar")
                End If
            Else
                Dim resp_dl As String
                If idioma = "English" Then
                    resp_dl = MsgBox("Want to Delete the Code", vbYesNo, "Code Delete")
                Else
                    resp_dl = MsgBox("Desea Eliminar el Código", vbYesNo, "Borrar Código")
                End If
                If resp_dl = vbYes Then
                    ' Both code and table are in the WHERE clause, so the same code in other
                    ' tables is not affected.
                    Dbs.Execute("delete from tabla where codigo = '" & sql_txt(ComboBox2.Text) & "' and tabla = '" & sql_txt(ComboBox1.Text) & "'")
                    If idioma = "English" Then
                        hist_aud("0000", "001", "CONFIGURATION CHANGE", "REMOVES CODE TABLE " & ComboBox1.Text & " - " & ComboBox2.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    Else
                        hist_aud("0000", "001", "CAMBIO CONFIGURACION", "ELIMINA CODIGO DE TABLA " & ComboBox1.Text & " - " & ComboBox2.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    End If
                    item_codigo()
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

    ''' <summary>
    ''' Applies the same key filter as the code box: letters in upper case, digits, control keys,
    ''' separators and punctuation except the two quote characters.
    ''' </summary>
    Private Sub TextBox2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox2.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
            If Char.IsLower(e.KeyChar) Then
                e.KeyChar = UCase(e.KeyChar)
                Return

            End If
            Return
        End If
        If Char.IsControl(e.KeyChar) Then
            e.Handled = False
            Return
        End If
        If Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
            Return
        End If
        If Char.IsPunctuation(e.KeyChar) Then
            If e.Handled = Not e.KeyChar = "'" Then
                e.Handled = True
                Return
            End If
            If e.Handled = Not e.KeyChar = """" Then
                e.Handled = True
                Return
            End If
            e.Handled = False
            Return
        End If
        e.Handled = True
        Return
    End Sub

    ''' <summary>
    ''' Typing a description while a table is chosen but no code is chosen shows a warning, clears
    ''' both text editors and sends focus to the code box. With no table chosen, nothing happens.
    ''' </summary>
    Private Sub TextBox2_KeyUp(sender As Object, e As KeyEventArgs) Handles TextBox2.KeyUp
        If ComboBox2.Text = "" And ComboBox1.Text <> "" Then
            If idioma = "English" Then
                MsgBox(" Choose a Code", vbInformation)
            Else
                MsgBox(" Elija un Código", vbInformation)
            End If
            TextBox2.Text = ""
            TextBox1.Text = ""
            ComboBox2.Focus()
            Return
        End If
    End Sub

    Private Sub ComboBox1_RightToLeftChanged(sender As Object, e As EventArgs) Handles ComboBox1.RightToLeftChanged

    End Sub

    ''' <summary>
    ''' Shows the selected table's name in Label7. If the name is missing, it offers to enter one
    ''' and stores the answer in the "tablas" row and in the nombre column of every "tabla" row of
    ''' that table. When no "tablas" row matches, Label7 keeps its previous text.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        Try
            Dim tablas_num As String
            ' A local recordset that shadows the rst_tablas field, so this handler does not
            ' disturb the field's instance.
            Dim rst_tablas As New Recordset

            rst_tablas.Open("select * from tablas where tabla = '" & sql_txt(ComboBox1.Text) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not rst_tablas.EOF Then
                If Not (IsDBNull(rst_tablas.Fields("nombre").Value)) And rst_tablas.Fields("nombre").Value.ToString <> "" Then
                    Label7.Text = rst_tablas.Fields("nombre").Value.ToString
                Else
                    Dim res As String
                    If idioma = "English" Then
                        res = MsgBox("Want to Enter Name?", vbYesNo, "Table Name")
                    Else
                        res = MsgBox("Desea Ingresar Nombre", vbYesNo, "Nombre de Tabla")
                    End If
                    If res = 6 Then
                        If idioma = "English" Then
                            tablas_num = InputBox("Table Name", "Table Name")
                        Else
                            tablas_num = InputBox("Nombre de la Tabla", "Nombre de la Tabla")
                        End If
                        rst_tablas.Fields("nombre").Value = tablas_num
                        rst_tablas.Update()
                        Label7.Text = tablas_num
                        dbs.Execute("update tabla set nombre = '" & sql_txt(tablas_num) & "' where tabla = '" & sql_txt(ComboBox1.Text) & "'")
                    Else
                        If idioma = "English" Then
                            Label7.Text = "No Name"
                        Else
                            Label7.Text = "Sin Nombre"
                        End If
                    End If
                End If
            End If
            rst_tablas.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Copies codes from a source table, named in an input box, into the table in ComboBox1. The
    ''' source must exist in rst19, checked through a filter on tabla. Codes already in the
    ''' destination are skipped. For example, copying source 05 with codes A1 and B2 into 07, which
    ''' already has B2, inserts only A1.
    ''' </summary>
    Private Sub CopiarTablaToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopiarTablaToolStripMenuItem.Click
        Try
            If ComboBox1.Text <> "" Then
                Dim tabla_copy As String
                If idioma = "English" Then
                    tabla_copy = InputBox("Enter Table for Copy", "Copy Table")
                Else
                    tabla_copy = InputBox("Ingrese la Tabla para Copiar", "Copiar Tabla")
                End If

                ' Requery makes the filter see current rows; the filter is cleared again after a
                ' successful copy.
                rst19.Requery()
                rst19.Filter = "tabla = '" & sql_txt(tabla_copy) & "'"
                If Not rst19.EOF Then
                    Dim rst_copy As New Recordset
                    Dim rst_temp As New Recordset
                    Dim noZona As String


                    rst_copy.Open("select * from tabla where tabla = '" & sql_txt(tabla_copy) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    Do While Not rst_copy.EOF
                        rst_temp = New Recordset
                        ' A null procedure leaves that column out of the insert; otherwise it is
                        ' copied.
                        If IsDBNull(rst_copy.Fields("procedimiento").Value) Then
                            ' When Label7 shows Sin Nombre or No Name, the nombre column is left
                            ' out; the other branches write Label7's text as nombre.
                            If Label7.Text = "Sin Nombre" Or Label7.Text = "No Name" Then
                                rst_temp.Open("Select * from tabla where codigo = '" & sql_txt(rst_copy.Fields("codigo").Value.ToString) & "' and tabla = '" & sql_txt(ComboBox1.Text) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                                If rst_temp.EOF Then
                                    ' no_busca_zona defaults to False when the source value is
                                    ' null or empty; otherwise its text is copied unchanged.
                                    noZona = "False"
                                    If Not (IsDBNull(rst_copy.Fields("no_busca_zona").Value)) AndAlso rst_copy.Fields("no_busca_zona").Value.ToString <> "" Then
                                        noZona = rst_copy.Fields("no_busca_zona").Value.ToString
                                    End If
                                    dbs.Execute("insert into tabla (tabla,codigo,descripcion,prioridad,tipo,autotest,entrada,salida,nin_tra,no_busca_zona) values ('" & sql_txt(ComboBox1.Text) & "','" & sql_txt(rst_copy.Fields("codigo").Value.ToString) & "','" & sql_txt(rst_copy.Fields("descripcion").Value.ToString) & "','" & sql_txt(rst_copy.Fields("prioridad").Value.ToString) & "','" & sql_txt(rst_copy.Fields("tipo").Value.ToString) & "','" & sql_txt(rst_copy.Fields("autotest").Value.ToString) & "','" & sql_txt(rst_copy.Fields("entrada").Value.ToString) & "','" & sql_txt(rst_copy.Fields("salida").Value.ToString) & "','" & sql_txt(rst_copy.Fields("nin_tra").Value.ToString) & "','" & sql_txt(noZona) & "')")
                                End If
                            Else
                                If Label7.Text <> "Sin Nombre" Or Label7.Text <> "" Or Label7.Text <> "No Name" Then
                                    rst_temp.Open("Select * from tabla where codigo = '" & sql_txt(rst_copy.Fields("codigo").Value.ToString) & "' and tabla = '" & sql_txt(ComboBox1.Text) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                                    If rst_temp.EOF Then
                                        noZona = "False"
                                        If Not (IsDBNull(rst_copy.Fields("no_busca_zona").Value)) AndAlso rst_copy.Fields("no_busca_zona").Value.ToString <> "" Then
                                            noZona = rst_copy.Fields("no_busca_zona").Value.ToString
                                        End If
                                        dbs.Execute("insert into tabla (tabla,codigo,descripcion,prioridad,tipo,autotest,entrada,salida,nin_tra,nombre,no_busca_zona) values ('" & sql_txt(ComboBox1.Text) & "','" & sql_txt(rst_copy.Fields("codigo").Value.ToString) & "','" & sql_txt(rst_copy.Fields("descripcion").Value.ToString) & "','" & sql_txt(rst_copy.Fields("prioridad").Value.ToString) & "','" & sql_txt(rst_copy.Fields("tipo").Value.ToString) & "','" & sql_txt(rst_copy.Fields("autotest").Value.ToString) & "','" & sql_txt(rst_copy.Fields("entrada").Value.ToString) & "','" & sql_txt(rst_copy.Fields("salida").Value.ToString) & "','" & sql_txt(rst_copy.Fields("nin_tra").Value.ToString) & "','" & sql_txt(Label7.Text) & "','" & sql_txt(noZona) & "')")
                                    End If
                                End If
                            End If
                        Else
                            If Label7.Text = "Sin Nombre" Or Label7.Text = "No Name" Then
                                rst_temp.Open("Select * from tabla where codigo = '" & sql_txt(rst_copy.Fields("codigo").Value.ToString) & "' and tabla = '" & sql_txt(ComboBox1.Text) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                                If rst_temp.EOF Then
                                    noZona = "False"
                                    If Not (IsDBNull(rst_copy.Fields("no_busca_zona").Value)) AndAlso rst_copy.Fields("no_busca_zona").Value.ToString <> "" Then
                                        noZona = rst_copy.Fields("no_busca_zona").Value.ToString
                                    End If
                                    dbs.Execute("insert into tabla (tabla,codigo,descripcion,prioridad,tipo,autotest,entrada,salida,nin_tra,procedimiento,no_busca_zona) values ('" & sql_txt(ComboBox1.Text) & "','" & sql_txt(rst_copy.Fields("codigo").Value.ToString) & "','" & sql_txt(rst_copy.Fields("descripcion").Value.ToString) & "','" & sql_txt(rst_copy.Fields("prioridad").Value.ToString) & "','" & sql_txt(rst_copy.Fields("tipo").Value.ToString) & "','" & sql_txt(rst_copy.Fields("autotest").Value.ToString) & "','" & sql_txt(rst_copy.Fields("entrada").Value.ToString) & "','" & sql_txt(rst_copy.Fields("salida").Value.ToString) & "','" & sql_txt(rst_copy.Fields("nin_tra").Value.ToString) & "','" & sql_txt(rst_copy.Fields("procedimiento").Value.ToString) & "','" & sql_txt(noZona) & "')")
                                End If
                            Else
                                If Label7.Text <> "Sin Nombre" Or Label7.Text <> "" Or Label7.Text <> "No Name" Then
                                    rst_temp.Open("Select * from tabla where codigo = '" & sql_txt(rst_copy.Fields("codigo").Value.ToString) & "' and tabla = '" & sql_txt(ComboBox1.Text) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                                    If rst_temp.EOF Then
                                        noZona = "False"
                                        If Not (IsDBNull(rst_copy.Fields("no_busca_zona").Value)) AndAlso rst_copy.Fields("no_busca_zona").Value.ToString <> "" Then
                                            noZona = rst_copy.Fields("no_busca_zona").Value.ToString
                                        End If
                                        dbs.Execute("insert into tabla (tabla,codigo,descripcion,prioridad,tipo,autotest,entrada,salida,nin_tra,nombre,procedimiento,no_busca_zona) values ('" & sql_txt(ComboBox1.Text) & "','" & sql_txt(rst_copy.Fields("codigo").Value.ToString) & "','" & sql_txt(rst_copy.Fields("descripcion").Value.ToString) & "','" & sql_txt(rst_copy.Fields("prioridad").Value.ToString) & "','" & sql_txt(rst_copy.Fields("tipo").Value.ToString) & "','" & sql_txt(rst_copy.Fields("autotest").Value.ToString) & "','" & sql_txt(rst_copy.Fields("entrada").Value.ToString) & "','" & sql_txt(rst_copy.Fields("salida").Value.ToString) & "','" & sql_txt(rst_copy.Fields("nin_tra").Value.ToString) & "','" & sql_txt(Label7.Text) & "','" & sql_txt(rst_copy.Fields("procedimiento").Value.ToString) & "','" & sql_txt(noZona) & "')")
                                    End If
                                End If
                            End If
                        End If
                        ' Each source row gets its own lookup recordset, which is closed and
                        ' released before moving to the next row.
                        rst_temp.Close()
                        rst_temp = Nothing
                        rst_copy.MoveNext()
                    Loop
                    rst_copy.Close()
                    rst_copy = Nothing
                    rst19.Filter = ""
                    ' The code list is refreshed so the copied codes appear right away.
                    item_codigo()
                    If idioma = "English" Then
                        MsgBox("Table Copied")
                    Else
                        MsgBox("Tabla Copiada")
                    End If
                Else
                    If idioma = "English" Then
                        MsgBox("There is no Table Entered", vbCritical)
                    Else
                        MsgBox(" No Existe La Tabla Ingresada", vbCritical)
                    End If
                    Return
                End If
            Else
                If idioma = "English" Then
                    MsgBox("You Must Add the New Table Before Copy", vbCritical)
                Else
                    MsgBox("Debe agregar la Nueva Tabla Antes de Copiar", vbCritical)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' The five flag handlers set the Enabled state of all five boxes from their own box alone, so
    ''' the last change wins. Checking CheckBox1 disables CheckBox2 and CheckBox5; unchecking it
    ''' enables all five, even if another flag is still checked.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked Then
            CheckBox2.Enabled = False
            CheckBox3.Enabled = True
            CheckBox4.Enabled = True
            CheckBox1.Enabled = True
            CheckBox5.Enabled = False
        Else
            CheckBox1.Enabled = True
            CheckBox2.Enabled = True
            CheckBox3.Enabled = True
            CheckBox4.Enabled = True
            CheckBox5.Enabled = True
        End If
    End Sub

    Private Sub CheckBox2_CursorChanged(sender As Object, e As EventArgs) Handles CheckBox2.CursorChanged

    End Sub

    ''' <summary>
    ''' Checking CheckBox3 disables CheckBox2, CheckBox4 and CheckBox5. For example, checking
    ''' CheckBox3 and then CheckBox1 enables CheckBox4 again, because CheckBox1's handler enables 3
    ''' and 4.
    ''' </summary>
    Private Sub CheckBox3_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox3.CheckedChanged
        If CheckBox3.Checked Then
            CheckBox1.Enabled = True
            CheckBox2.Enabled = False
            CheckBox3.Enabled = True
            CheckBox4.Enabled = False
            CheckBox5.Enabled = False
        Else
            CheckBox1.Enabled = True
            CheckBox2.Enabled = True
            CheckBox4.Enabled = True
            CheckBox3.Enabled = True
            CheckBox5.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Checking CheckBox4 disables CheckBox2, CheckBox3 and CheckBox5; unchecking it enables all
    ''' five.
    ''' </summary>
    Private Sub CheckBox4_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox4.CheckedChanged
        If CheckBox4.Checked Then
            CheckBox1.Enabled = True
            CheckBox2.Enabled = False
            CheckBox3.Enabled = False
            CheckBox4.Enabled = True
            CheckBox5.Enabled = False
        Else
            CheckBox1.Enabled = True
            CheckBox2.Enabled = True
            CheckBox3.Enabled = True
            CheckBox4.Enabled = True
            CheckBox5.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Checking CheckBox2 disables CheckBox1, CheckBox3, CheckBox4 and CheckBox5; unchecking it
    ''' enables all five.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged
        If CheckBox2.Checked Then
            CheckBox2.Enabled = True
            CheckBox1.Enabled = False
            CheckBox3.Enabled = False
            CheckBox4.Enabled = False
            CheckBox5.Enabled = False
        Else
            CheckBox2.Enabled = True
            CheckBox1.Enabled = True
            CheckBox3.Enabled = True
            CheckBox4.Enabled = True
            CheckBox5.Enabled = True
        End If
    End Sub

    Private Sub CheckBox1_Leave(sender As Object, e As EventArgs) Handles CheckBox1.Leave

    End Sub

    ''' <summary>
    ''' Every change passes the text through valida_textbox and writes the result back into the box.
    ''' TextBox2 and ComboBox2 below do the same.
    ''' </summary>
    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        TextBox1.Text = valida_textbox(TextBox1.Text)
    End Sub

    Private Sub TextBox2_TextChanged(sender As Object, e As EventArgs) Handles TextBox2.TextChanged
        TextBox2.Text = valida_textbox(TextBox2.Text)
    End Sub

    Private Sub ComboBox2_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBox2.TextChanged
        ComboBox2.Text = valida_textbox(ComboBox2.Text)
    End Sub

    ''' <summary>
    ''' Checking CheckBox5 disables the other four flags; unchecking it enables all five.
    ''' </summary>
    Private Sub CheckBox5_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox5.CheckedChanged
        If CheckBox5.Checked Then
            CheckBox2.Enabled = False
            CheckBox1.Enabled = False
            CheckBox3.Enabled = False
            CheckBox4.Enabled = False
            CheckBox5.Enabled = True
        Else
            CheckBox2.Enabled = True
            CheckBox1.Enabled = True
            CheckBox3.Enabled = True
            CheckBox4.Enabled = True
            CheckBox5.Enabled = True
        End If
    End Sub
End Class

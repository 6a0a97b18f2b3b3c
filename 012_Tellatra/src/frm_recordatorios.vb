''' <summary>
''' Manages reminder messages for one client account, storing them in a recordatorio table with a
''' start date, an end date and an auto-numbered indice. On load the form takes the account key and
''' name from frm_client, creates the table if it is absent, opens a recordset over it and fills the
''' list. Every save or delete goes through ejecuta_sql as a parameterized command, and then
''' actualiza_lv1 requeries the shared recordset and rebuilds the list for the account. Selecting a
''' row copies its dates and message back into the editors, and the save button uses them to choose
''' between updating that row and inserting a new one.
''' </summary>
Public Class Frm_Recordatorios
    ''' <summary>
    ''' Opened once in Load over the whole table and kept for the form's lifetime; it is only read,
    ''' because writes go through separate commands, so actualiza_lv1 must requery it to see them.
    ''' </summary>
    Dim rst_recordatorio As New ADODB.Recordset
    Dim lengua As New lenguaje

    ''' <summary>
    ''' Binds each value, in order, to the next ? placeholder, so the order of the arguments must
    ''' match the order of the placeholders in the SQL text.
    ''' </summary>
    Private Sub ejecuta_sql(ByVal sql As String, ByVal ParamArray valores() As Object)
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
        cmd.CommandText = sql
        For Each valor As Object In valores
            ' Integers are bound as 4-byte integers; everything else is converted to text, so a
            ' Nothing value becomes an empty string.
            If TypeOf valor Is Integer Then
                cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 4, valor))
            Else
                ' The size is the text length with a floor of 1, so an empty message or label
                ' still gets a positive size; for example "abc" gives 3 and "" gives 1.
                cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(CStr(valor))), CStr(valor)))
            End If
        Next
        cmd.Execute()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            ' The pickers are checked before the message, so a bad range is reported even when the
            ' message is also empty.
            If DateTimePicker1.Value > DateTimePicker2.Value Then
                If idioma = "English" Then
                    MsgBox("The Date Range is Wrong")
                Else
                    MsgBox("El intervalo de Fechas es Incorrecto")
                End If
            ElseIf TextBox1.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter the Message", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("Ingrese el Mensaje", MsgBoxStyle.Exclamation)
                End If
            Else
                ' Dates are saved as short-date strings, and the same strings are compared against
                ' the list's columns, so the match below is textual.
                Dim fini As String = FormatDateTime(DateTimePicker1.Value, DateFormat.ShortDate)
                Dim ffin As String = FormatDateTime(DateTimePicker2.Value, DateFormat.ShortDate)
                If ListView1.Items.Count > 0 Then
                    If ListView1.SelectedItems.Count > 0 Then
                        ' Updates the selected row only when both dates still equal that row's
                        ' dates; for example, a row shown as 01/03 to 05/03 with the end picker
                        ' moved to 06/03 is left untouched, and a new row is inserted instead.
                        If ListView1.FocusedItem.SubItems(1).Text = fini And ListView1.FocusedItem.SubItems(2).Text = ffin Then
                            ' Only the message changes here; the indice shown in the list's first
                            ' column identifies the row and is bound as an integer, together with
                            ' the account key from Label5.
                            ejecuta_sql("update recordatorio set mensaje = ? where cuenta_mst = ? and indice = ?", TextBox1.Text, Label5.Text, CInt(ListView1.FocusedItem.Text))
                            Call actualiza_lv1()
                            DateTimePicker1.Value = FormatDateTime(fecha_mon, DateFormat.ShortDate)
                            DateTimePicker2.Value = FormatDateTime(fecha_mon, DateFormat.ShortDate)
                            TextBox1.Text = ""
                        Else
                            'registrar
                            ejecuta_sql("insert into recordatorio (cuenta_mst,nom_cuenta,fecha_ini,fecha_fin,mensaje) VALUES (?,?,?,?,?)", Label5.Text, Label6.Text, fini, ffin, TextBox1.Text)
                            ' The list is rebuilt before the audit call, so a new row appears even
                            ' if hist_aud throws and the catch block shows its message.
                            Call actualiza_lv1()
                            If idioma = "English" Then
                                hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CONFIGURATION CHANGED", "ADD / EDIT REMINDER", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                            Else
                                hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CAMBIA CONFIGURACION", "AGREGA / MODIFICA RECORDATORIO", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                            End If

                            DateTimePicker1.Value = fecha_mon
                            DateTimePicker2.Value = fecha_mon
                            TextBox1.Text = ""

                        End If
                    Else
                        'registrar
                        ejecuta_sql("insert into recordatorio (cuenta_mst,nom_cuenta,fecha_ini,fecha_fin,mensaje) VALUES (?,?,?,?,?)", Label5.Text, Label6.Text, fini, ffin, TextBox1.Text)
                        Call actualiza_lv1()
                        If idioma = "English" Then
                            hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CONFIGURATION CHANGED", "ADD / EDIT REMINDER", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                        Else
                            hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CAMBIA CONFIGURACION", "AGREGA / MODIFICA RECORDATORIO", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                        End If

                        DateTimePicker1.Value = fecha_mon
                        DateTimePicker2.Value = fecha_mon
                        TextBox1.Text = ""
                    End If
                Else
                    'registrar
                    ejecuta_sql("insert into recordatorio (cuenta_mst,nom_cuenta,fecha_ini,fecha_fin,mensaje) VALUES (?,?,?,?,?)", Label5.Text, Label6.Text, fini, ffin, TextBox1.Text)
                    Call actualiza_lv1()
                    If idioma = "English" Then

                        hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CONFIGURATION CHANGED", "ADD / EDIT REMINDER", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    Else
                        hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CAMBIA CONFIGURACION", "AGREGA / MODIFICA RECORDATORIO", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    End If

                    DateTimePicker1.Value = fecha_mon
                    DateTimePicker2.Value = fecha_mon
                    TextBox1.Text = ""
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            ' With an empty list the button does nothing and shows no message.
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    Dim msg As String
                    If idioma = "English" Then
                        msg = MsgBox("Want to Delete the Record?", vbYesNo, "Remove")
                    Else
                        msg = MsgBox("Desea Eliminar el Registro?", vbYesNo, "Eliminar")
                    End If
                    If msg = vbYes Then
                        ' Deletes by account and indice, using the focused item, which the
                        ' selection check above expects to be the selected row.
                        ejecuta_sql("DELETE from recordatorio where cuenta_mst = ? and indice = ?", Label5.Text, CInt(ListView1.FocusedItem.Text))
                        actualiza_lv1()
                        If idioma = "English" Then

                            hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CONFIGURATION CHANGED", "REMOVE REMINDER", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                        Else
                            hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CAMBIA CONFIGURACION", "ELIMINA RECORDATORIO", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                        End If
                        DateTimePicker1.Value = fecha_mon
                        DateTimePicker2.Value = fecha_mon
                        TextBox1.Text = ""
                    End If
                Else
                    If idioma = "English" Then
                        MsgBox("Select the Register to Remove", MsgBoxStyle.Exclamation)
                    Else
                        MsgBox("Seleccione el Registro a Eliminar", MsgBoxStyle.Exclamation)
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub Frm_Recordatorios_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' A State above zero means the recordset is still open, so it is closed only in that case,
        ' which avoids an error on closing one that never opened.
        If rst_recordatorio.State > 0 Then rst_recordatorio.Close()
        rst_recordatorio = Nothing
    End Sub

    Private Sub Frm_Recordatorios_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_recordatprios()

        Try
            TextBox1.Text = ""
            rst_recordatorio = New ADODB.Recordset
            ' Label5 holds the account key that filters every query and is stored in each insert;
            ' Label6 holds the name stored alongside it.
            Label5.Text = frm_client.Label1.Text
            Label6.Text = frm_client.TextBox1.Text
            ListView1.Items.Clear()

            DateTimePicker1.Value = fecha_mon
            DateTimePicker2.Value = fecha_mon
            TextBox1.Text = ""
            ' The table must exist before the select on the next statement opens the recordset;
            ' the dates are plain text columns and indice is numbered by the database.
            dbs.Execute("CREATE TABLE if not exists recordatorio (" _
           & "cuenta_mst  VARCHAR(255)  NULL," _
           & "nom_cuenta  VARCHAR(255)  NULL," _
           & "fecha_ini  VARCHAR(255)  NULL," _
           & "indice  serial," _
           & "fecha_fin  VARCHAR(255)  NULL," _
           & "mensaje  TEXT  NULL)")
            rst_recordatorio.Open("select * from recordatorio", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            Call actualiza_lv1()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub
    Private Sub actualiza_lv1()
        Try
            ListView1.Items.Clear()
            ' Requery picks up rows changed through ejecuta_sql, which the open recordset would
            ' not otherwise show.
            rst_recordatorio.Requery()
            ' The account text is put inside quotes in the filter, so the filter is built from the
            ' account value as it stands.
            rst_recordatorio.Filter = "cuenta_mst = '" & Label5.Text & "'"
            Do While rst_recordatorio.EOF = False
                Dim dtp1 As String = rst_recordatorio.Fields("fecha_ini").Value.ToString()
                Dim datp2 As String = rst_recordatorio.Fields("fecha_fin").Value.ToString()
                Dim itm = ListView1.Items.Add(rst_recordatorio.Fields("indice").Value.ToString)
                ' Add(1) creates a subitem whose text is then replaced, so columns 1, 2 and 3 hold
                ' start date, end date and message, which are the indexes that the selection
                ' handler and the save button read back.
                itm.SubItems.Add(1).Text = dtp1
                itm.SubItems.Add(2).Text = datp2
                itm.SubItems.Add(3).Text = rst_recordatorio.Fields("mensaje").Value.ToString
                rst_recordatorio.MoveNext()
            Loop
            ' Clearing the filter leaves the shared recordset showing every account again before
            ' the next requery.
            rst_recordatorio.Filter = ""
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then

                    ListView1.SelectedItems.Clear()
                End If
            End If


        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub ListView1_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs) Handles ListView1.ItemSelectionChanged
        If ListView1.Items.Count > 0 Then
            If ListView1.SelectedItems.Count > 0 Then
                ' The stored date strings are converted back into picker values, so a row saved in
                ' a different short-date format can throw here.
                DateTimePicker1.Value = ListView1.FocusedItem.SubItems(1).Text
                DateTimePicker2.Value = ListView1.FocusedItem.SubItems(2).Text
                TextBox1.Text = ListView1.FocusedItem.SubItems(3).Text
            End If
        End If
    End Sub


    Private Sub TextBox1_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyDown
        Dim objword = New Object()
        Dim trash As String

        Try
            If e.KeyCode = Keys.F7 Then
                Dim spellcheck As String
                ' F7 starts Word through late-bound COM; if Word cannot be created, the error goes
                ' to the catch block and the text stays as it was.
                objword = CreateObject("Word.Application")
                objword.WordBasic.FileNew()
                objword.WordBasic.Insert(TextBox1.Text)
                objword.WordBasic.ToolsSpelling()
                objword.WordBasic.EditSelectAll()
                ' The checked text is read back through a document variable after the spelling
                ' dialog closes and all the text is selected.
                objword.WordBasic.SetDocumentVar("MyVar", objword.WordBasic.Selection)
                objword.Visible = (False)
                spellcheck = objword.WordBasic.GetDocumentVar("MyVar")
                ' Drops the last character, which is the paragraph mark that ends the Word
                ' document; for example, "helo" corrected becomes "hello" plus the mark, and this
                ' leaves "hello".
                TextBox1.Text = Microsoft.VisualBasic.Left(spellcheck, Len(spellcheck) - 1)

                ' Zero closes the document without saving before Word quits, so no Word instance
                ' or file is left behind.
                objword.Documents.Close(0)
                objword.Quit()
                objword = Nothing
                TextBox1.Focus()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Allows letters, digits, control keys such as Backspace, spaces and most punctuation; symbols
    ''' such as + or $ reach the last branch and are blocked.
    ''' </summary>
    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            ' Handled is still False on entry, so this test holds only for an apostrophe, and the
            ' next one only for a double quote; both are blocked, and any other punctuation
            ' reaches the else branch and is allowed.
            If e.Handled = (Not (e.KeyChar = "'"c)) Then
                e.Handled = True
            ElseIf e.Handled = (Not (e.KeyChar = """"c)) Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged

        ' Runs on every change, including pasted text that KeyPress never sees, and also when the
        ' code clears the box or fills it from a selected row.
        TextBox1.Text = valida_textbox(TextBox1.Text)

    End Sub
End Class

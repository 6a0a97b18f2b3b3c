' Holds the handlers behind a maintenance form that work through the connection held in dbs and
' choose message text by idioma. One list edits tiempo_temp (a type with a time value), another
' edits the names in clacificar, and a checkbox stores one True/False flag in clacifi_obl. Each
' save or delete runs a parameterized command built by cmd_param_misc and then reloads its
' ListView from the table, so the lists show stored rows rather than local edits. A purge routine
' checks the date range and the chosen database, then starts worker threads. create_bat writes and
' runs a mysqlcheck batch for one database using the connection details in server_rst.
Imports ADODB
Imports System.Threading
Partial Public Class frm_misc
    Inherits System.Windows.Forms.Form

    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents ListView7 As System.Windows.Forms.ListView
    Friend WithEvents TextBox16 As System.Windows.Forms.TextBox
    Friend WithEvents Button31 As System.Windows.Forms.Button
    Friend WithEvents Button32 As System.Windows.Forms.Button
    Friend WithEvents DateTimePicker3 As System.Windows.Forms.DateTimePicker
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents DateTimePicker4 As System.Windows.Forms.DateTimePicker
    Friend WithEvents ComboBox5 As System.Windows.Forms.ComboBox

    ''' <summary>
    ''' Holds whichever purge worker was started last; each start overwrites it, so it never refers
    ''' to more than one thread.
    ''' </summary>
    Dim thread_debug_db As Thread

    ''' <summary>
    ''' Builds a command on dbs whose values bind in order to the ? placeholders, so text from the
    ''' user is never pasted into the SQL. Each value becomes an input varchar whose size is its
    ''' length, with a minimum of 1 because ADO rejects a variable-length parameter of size zero.
    ''' For example, "ABC" gets size 3 and "" gets size 1. The caller runs Execute or opens a
    ''' Recordset on the returned command.
    ''' </summary>
    Private Function cmd_param_misc(ByVal sql As String, ByVal ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
        Next
        Return cmd
    End Function

    Private Sub Button29_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button29.Click
        Try
            ' Both checks must pass before anything is written; each failure shows a message in
            ' the current language and stops.
            If ComboBox4.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Chosse a Type")
                Else
                    MsgBox("Elija un Tipo")
                End If

                Exit Sub
            End If
            If DateTimePicker2.Text = "00:00:00" Then
                If idioma = "English" Then
                    MsgBox("Chosse a Time")
                Else
                    MsgBox("Elija el Tiempo")
                End If

                Exit Sub
            End If
            ' Duplicates are detected against the type column (subitem 1) of the list already on
            ' screen, not by a database query, so this check is only as current as the last
            ' reload.
            If ListView6.Items.Count > 0 Then
                For i = 0 To ListView6.Items.Count - 1
                    If ListView6.Items.Item(i).SubItems(1).Text = ComboBox4.Text Then
                        If idioma = "English" Then
                            MsgBox("Type already exists")

                        Else
                            MsgBox("El tipo ya esta asignado")
                        End If

                        Exit Sub
                    End If
                Next
            End If
            ' The time is stored in short time format, so the picker's date part is dropped.
            cmd_param_misc("insert into tiempo_temp ( tipo,tiempo) values (?,?)", ComboBox4.Text, FormatDateTime(DateTimePicker2.Value, DateFormat.ShortTime)).Execute()
            ComboBox4.Text = ""
            ' Today carries a midnight time of day, which resets the picker before the next entry.
            DateTimePicker2.Value = Today
            actualiza_lv6()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Reloads ListView6 from every tiempo_temp row sorted by type: column 0 holds the id that the
    ''' delete handler uses as its key, then the type, then the time as HH:mm:ss. Errors are
    ''' swallowed, so a failure partway leaves only the rows read so far.
    ''' </summary>
    Private Sub actualiza_lv6()
        Try
            ListView6.Items.Clear()
            Dim rs_lv1 As New Recordset
            rs_lv1.Open("select * from tiempo_temp order by tipo", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            While rs_lv1.EOF = False
                Dim X As ListViewItem = ListView6.Items.Add(rs_lv1.Fields("id").Value.ToString())
                ' Add(1) creates the subitem with the text "1", which is replaced at once by the
                ' field value.
                X.SubItems.Add(1).Text = rs_lv1.Fields("tipo").Value.ToString
                X.SubItems.Add(2).Text = Format(rs_lv1.Fields("tiempo").Value, "HH:mm:ss")
                rs_lv1.MoveNext()
            End While
            rs_lv1.Close()
            rs_lv1 = Nothing
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub Button30_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button30.Click
        Try

            If ListView6.Items.Count > 0 Then

                ' Nothing happens when the list is empty; the confirmation only appears when a row
                ' is selected.
                If ListView6.SelectedItems.Count > 0 Then
                    Dim Titulo As String
                    Dim texto As String

                    If idioma = "English" Then
                        texto = "You want to delete the registry"
                        Titulo = "Delete the Registry"
                    Else
                        texto = "Eliminar Registro"
                        Titulo = "Desea Eliminar el Registro"
                    End If
                    If MsgBox(texto, MsgBoxStyle.YesNo, Titulo) = MsgBoxResult.Yes Then
                        ' The id shown in column 0 of the focused row is the key passed to the
                        ' delete.
                        cmd_param_misc("delete from tiempo_temp where id = ?", ListView6.FocusedItem.Text).Execute()
                        actualiza_lv6()
                    End If
                Else
                    If idioma = "English" Then
                        MsgBox("Choose to Record")
                    Else
                        MsgBox("Elija un Registro")
                    End If
                End If
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub TextBox15_ForeColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox15.ForeColorChanged

    End Sub

    Private Sub TextBox16_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox16.TextChanged

    End Sub

    ''' <summary>
    ''' Allows letters and digits, turning lowercase into uppercase, plus control keys such as
    ''' Backspace and separators such as space. Every other character that is not punctuation is
    ''' rejected.
    ''' </summary>
    Private Sub TextBox16_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox16.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
            If Char.IsLower(e.KeyChar) Then
                e.KeyChar = UCase(e.KeyChar)
            End If
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            ' e.Handled starts False here, so the first test is true only for an apostrophe and
            ' the second only for a double quote. Both are blocked, and other punctuation is
            ' accepted.
            If e.Handled = (e.KeyChar <> "'"c) Then
                e.Handled = True
            ElseIf e.Handled = (e.KeyChar <> Chr(34)) Then
                e.Handled = True
            Else : e.Handled = False
            End If
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Puts the form into new-entry mode: the input is cleared and focused, and only Button31
    ''' (save) stays enabled.
    ''' </summary>
    Private Sub Button32_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button32.Click
        Button32.Enabled = False
        Button31.Enabled = True
        TextBox16.Enabled = True
        TextBox16.Text = ""
        TextBox16.Focus()
    End Sub

    ''' <summary>
    ''' Saves the name typed in TextBox16 into clacificar unless a row with the same name already
    ''' exists, then clears the input and reloads ListView7. Whether the name was inserted or
    ''' rejected, the buttons are switched back to the state where Button32 starts a new entry.
    ''' </summary>
    Private Sub Button31_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button31.Click
        Try
            Button32.Enabled = True
            Button31.Enabled = False
            TextBox16.Enabled = True
            Dim rs_lv7 As New Recordset
            ' No connection is passed because the command built by cmd_param_misc already carries
            ' dbs.
            rs_lv7.Open(cmd_param_misc("select nombre from clacificar where nombre = ?", TextBox16.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If rs_lv7.EOF = True Then
                cmd_param_misc("insert into clacificar (nombre) values (?)", TextBox16.Text).Execute()
            Else
                If idioma = "English" Then
                    MsgBox("The Type Already Exists", MsgBoxStyle.Information)
                Else
                    MsgBox("El Tipo ya fue Ingresado", MsgBoxStyle.Information)
                End If

            End If
            ' Closes the recordset only if it is still open (State > 0), so cleanup does not fail
            ' on one that never opened.
            If Not rs_lv7 Is Nothing Then
                If rs_lv7.State > 0 Then
                    rs_lv7.Close()
                End If
                rs_lv7 = Nothing
            End If
            TextBox16.Text = ""
            lv7_upt()
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads ListView7 with every name in clacificar, skipping null and empty values so blank
    ''' rows never show as items.
    ''' </summary>
    Private Sub lv7_upt()
        Try
            ListView7.Items.Clear()
            Dim rs_lv7 As New Recordset
            rs_lv7.Open("select nombre from Clacificar", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            While rs_lv7.EOF = False
                If Not IsDBNull(rs_lv7.Fields("nombre").Value) Then
                    If rs_lv7.Fields("nombre").Value.ToString <> "" Then
                        ListView7.Items.Add(rs_lv7.Fields("nombre").Value.ToString)
                    End If
                End If
                rs_lv7.MoveNext()
            End While
            If Not rs_lv7 Is Nothing Then
                If rs_lv7.State > 0 Then
                    rs_lv7.Close()

                End If
                rs_lv7 = Nothing

            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Copies the focused name into the input and disables Button31, so picking a row shows it
    ''' without letting it be saved again as a duplicate.
    ''' </summary>
    Private Sub ListView7_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView7.SelectedIndexChanged
        Try
            If ListView7.Items.Count > 0 Then
                If ListView7.SelectedItems.Count > 0 Then
                    Button32.Enabled = True
                    Button31.Enabled = False
                    TextBox16.Text = ListView7.FocusedItem.Text

                End If

            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Does the same as a selection change, so a double-click also loads the name.
    ''' </summary>
    Private Sub ListView7_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView7.DoubleClick
        Try
            If ListView7.Items.Count > 0 Then
                If ListView7.SelectedItems.Count > 0 Then
                    Button32.Enabled = True
                    Button31.Enabled = False
                    TextBox16.Text = ListView7.FocusedItem.Text

                End If

            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Treats clacifi_obl as a one-flag setting stored as the text 'True' or 'False'. If any row
    ''' exists, every row is updated; otherwise one row is inserted. Because the insert only happens
    ''' when the table is empty, repeated toggles keep a single row.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Try
            Dim rs_cl_ob As New Recordset
            rs_cl_ob.Open("select obligatorio from clacifi_obl", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not rs_cl_ob.EOF Then
                If CheckBox1.Checked Then
                    dbs.Execute("update clacifi_obl set obligatorio = 'True'")
                Else
                    dbs.Execute("update clacifi_obl set obligatorio = 'False'")
                End If
            Else
                If CheckBox1.Checked Then
                    dbs.Execute("insert into clacifi_obl (obligatorio) values('True')")
                Else
                    dbs.Execute("insert into clacifi_obl (obligatorio) values('False')")
                End If

            End If
            rs_cl_ob.Close()

        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Purges records from a chosen store after a Yes answer, using the DateTimePicker3 to
    ''' DateTimePicker4 interval. Each worker receives an array of four slots, of which three are
    ''' filled: the target name, the start date and the end date, each as text.
    ''' </summary>
    Private Sub Button20_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim dato_dstring As String = ""
            If idioma = "English" Then
                ' MsgBox returns a MsgBoxResult and it is stored as text, so Yes (6) becomes "6"
                ' and the comparison below converts it back to a number.
                dato_dstring = MsgBox("Do delete Registers Before selected date??", MsgBoxStyle.YesNo)
            Else
                dato_dstring = MsgBox("Desea Eliminar los Registros Anteriores a la Fecha Señalada??", MsgBoxStyle.YesNo)
            End If
            'eliminar historicos
            If dato_dstring = 6 Then 'si
                ' The start date must be strictly earlier than the end date; equal dates are
                ' rejected too.
                If DateTimePicker3.Value >= DateTimePicker4.Value Then
                    If idioma = "English" Then
                        MsgBox("Correct Between Dates!!")
                    Else
                        MsgBox("Corrija Intervalo de Fechas")
                    End If

                    Exit Sub
                End If
                If ComboBox5.Text = "" Then 'valid if choose a type db 
                    If idioma = "English" Then
                        MsgBox("Choose Database")
                    Else
                        MsgBox("Elija una Base de Datos")
                    End If

                    Exit Sub
                End If
                ' The temp folder and its check subfolder under %PUBLIC% are where create_bat
                ' writes its batch files and where the batch changes directory before running
                ' mysqlcheck.
                If Not IO.Directory.Exists(Environ("public") & "\tellatra_temp") Then 'crear directorio temporal para los archivos necesarios
                    IO.Directory.CreateDirectory(Environ("public") & "\tellatra_temp")
                End If
                If Not IO.Directory.Exists(Environ("public") & "\tellatra_temp\check") Then
                    IO.Directory.CreateDirectory(Environ("public") & "\tellatra_temp\check")
                End If

                ' mysqlcheck.exe is copied from the application folder only once; later runs reuse
                ' the copy.
                If Not FileIO.FileSystem.FileExists((Environ("public") & "\tellatra_temp\mysqlcheck.exe")) Then 'copiar ejecutable mysqlcheck en el directorio temporal
                    FileSystem.FileCopy(AppDomain.CurrentDomain.BaseDirectory & "\mysqlcheck.exe", (Environ("public") & "\tellatra_temp\mysqlcheck.exe"))
                End If
                Dim rs_tab_count As New Recordset

                ' The progress bar's maximum is the current number of rows in cliente, and the bar
                ' is reset to zero before any worker starts.
                rs_tab_count = dbs.Execute("SELECT Count(*) as Total_Filas FROM cliente")
                ProgressBar1.Maximum = CDbl(Val(rs_tab_count.Fields("total_filas").Value.ToString))
                ProgressBar1.Value = 0
                rs_tab_count.Close()
                rs_tab_count = Nothing
                ' The worker is chosen by the exact text in ComboBox5; text matching none of the
                ' five names starts no worker in this branch.
                If ComboBox5.Text = "HISTORICOS" Then
                    Dim servers_debug(3) As String
                    servers_debug(0) = ("hst_tellatra")
                    servers_debug(1) = (DateTimePicker3.Value.ToString)
                    servers_debug(2) = (DateTimePicker4.Value.ToString)
                    ' Thread.Start with an argument passes the array as an Object, so the worker
                    ' method must take a single Object parameter.
                    thread_debug_db = New Thread(AddressOf depura_db_hst)
                    thread_debug_db.Start(servers_debug)
                ElseIf ComboBox5.Text = "BITACORA" Then
                    Dim servers_debug(3) As String
                    servers_debug(0) = ("bit_tellatra")
                    servers_debug(1) = (DateTimePicker3.Value.ToString)
                    servers_debug(2) = (DateTimePicker4.Value.ToString)
                    thread_debug_db = New Thread(AddressOf depura_db_bit)
                    thread_debug_db.Start(servers_debug)
                ElseIf ComboBox5.Text = "MENSAJES" Then
                    Dim servers_debug(3) As String
                    servers_debug(0) = ("sms_msj_hst")
                    servers_debug(1) = (DateTimePicker3.Value.ToString)
                    servers_debug(2) = (DateTimePicker4.Value.ToString)
                    thread_debug_db = New Thread(AddressOf depura_db_msj)
                    thread_debug_db.Start(servers_debug)
                ElseIf ComboBox5.Text = "MANTENIMIENTO" Then
                    Dim servers_debug(3) As String
                    servers_debug(0) = ("mantenimiento")
                    servers_debug(1) = (DateTimePicker3.Value.ToString)
                    servers_debug(2) = (DateTimePicker4.Value.ToString)
                    thread_debug_db = New Thread(AddressOf depura_db_man)
                    thread_debug_db.Start(servers_debug)
                ElseIf ComboBox5.Text = "VIGILANCIA" Then
                    Dim servers_debug(3) As String
                    servers_debug(0) = ("vigilancia")
                    servers_debug(1) = (DateTimePicker3.Value.ToString)
                    servers_debug(2) = (DateTimePicker4.Value.ToString)
                    thread_debug_db = New Thread(AddressOf depura_db_vig)
                    thread_debug_db.Start(servers_debug)
                End If
                ' An errors_log worker is started in every case after the branch above and
                ' replaces the reference held in thread_debug_db, so two workers can run at the
                ' same time.
                Dim servers_debug2(3) As String
                servers_debug2(0) = ("errors_log")
                servers_debug2(1) = (DateTimePicker3.Value.ToString)
                servers_debug2(2) = (DateTimePicker4.Value.ToString)
                thread_debug_db = New Thread(AddressOf depura_db_err)
                thread_debug_db.Start(servers_debug2)
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Writes a batch file named after the database that switches to the C: root, then to the temp
    ''' folder holding mysqlcheck.exe, and runs it with --auto-repair --optimize against that
    ''' database. Host, port and user come from the current row of server_rst. The method then runs
    ''' the batch hidden, waits for it to finish and deletes it.
    ''' </summary>
    Private Sub create_bat(ByVal base)
        Try
            ' OpenTextFileWriter below appends, so any old batch with the same name is deleted
            ' first to keep the file to these four lines.
            If FileIO.FileSystem.FileExists((Environ("public") & "\tellatra_temp\check\" & base & ".bat")) Then 'crear un archivo .bat con la consulta 
                FileIO.FileSystem.DeleteFile((Environ("public") & "\tellatra_temp\check\" & base & ".bat"))
            End If
            Dim sw As System.IO.StreamWriter = FileIO.FileSystem.OpenTextFileWriter((Environ("public") & "\tellatra_temp\check\" & base & ".bat"), True)
            sw.WriteLine("c:")
            sw.WriteLine("cd \")
            sw.WriteLine("cd %public%\tellatra_temp")
            sw.WriteLine("mysqlcheck.exe --host=" & CType(server_rst.Fields("campo_srv").Value, Object).ToString & " --port=" & CType(server_rst.Fields("campo_port").Value, Object).ToString & " --user=" & CType(server_rst.Fields("campo_usr").Value, Object).ToString & " --databases " & base & " --auto-repair --optimize")
            sw.Close()
            sw = Nothing
            ' The inner Try reports a failure to run the batch on its own; the outer Try covers
            ' writing the file.
            Try

                Dim proc_bk As New Process
                proc_bk.StartInfo.FileName = (Environ("public") & "\tellatra_temp\check\" & base & ".bat")
                ' UseShellExecute must be False for the EnvironmentVariables setting below to take
                ' effect.
                proc_bk.StartInfo.UseShellExecute = False
                ' The password goes to the process through MYSQL_PWD, which MySQL client tools
                ' read, so it is never written into the batch file on disk.
                proc_bk.StartInfo.EnvironmentVariables("MYSQL_PWD") = CType(server_rst.Fields("campo_psw").Value, Object).ToString
                proc_bk.StartInfo.RedirectStandardError = False
                proc_bk.StartInfo.RedirectStandardInput = False
                proc_bk.StartInfo.RedirectStandardOutput = False
                proc_bk.StartInfo.UseShellExecute = False
                proc_bk.StartInfo.CreateNoWindow = True
                proc_bk.StartInfo.ErrorDialog = False
                proc_bk.Start()
                ' Blocks the calling thread until mysqlcheck exits, so the batch is deleted only
                ' after the check has finished.
                proc_bk.WaitForExit()
                proc_bk.Close()
                If FileIO.FileSystem.FileExists((Environ("public") & "\tellatra_temp\check\" & base & ".bat")) Then 'borra archivo bat una vez ejecutado
                    FileIO.FileSystem.DeleteFile((Environ("public") & "\tellatra_temp\check\" & base & ".bat"))
                End If
            Catch ex As Exception
                Err.Clear()
                MsgBox(ex.Message)
            End Try
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try

    End Sub
End Class

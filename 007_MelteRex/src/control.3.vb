' Dumps a fixed set of MySQL schemas to disk once a configured number of days has passed.
' backup_db reads the schedule in the backup table and compares its stored date with fecha_mon.
' When a backup is due, it chooses a destination folder, records today's date and copies mysqldump
' and its DLLs into %public%\tellatra_temp. It then writes one batch file per schema through
' create_bat and runs each one through backup. arg_bat quotes every value placed on the batch
' command line, and valida_path1 normalises a configured folder. Host, port, user and password
' come from the current row of the shared server_rst recordset; the password travels only as an
' environment variable.
Imports ADODB

Partial Module control
    ''' <summary>
    ''' Returns True after a complete pass, including a pass where no backup is due. Any exception
    ''' caught by either handler is logged, and the function then ends without a Return, giving
    ''' False.
    ''' </summary>
    Friend Function backup_db() As Boolean
        Dim rst_control As Recordset = Nothing
        Dim RST_sch As Recordset = Nothing
        Try
            Dim archivo As String
            ' Left as Nothing, fecha_ini is Date.MinValue, so a missing or unparseable stored date
            ' makes the day difference huge and forces a backup.
            Dim fecha_ini As Date = Nothing
            ' fecha_mon must be text in dd/MM/yyyy form; a parse failure here reaches only the
            ' outermost handler, which writes "Error Backup Function" to the event log.
            Dim fecha_actual As Date = Date.ParseExact(fecha_mon, "dd/MM/yyyy", Nothing)
            Dim fecha_mk As String = Format(Now.ToUniversalTime().ToLocalTime(), "Myyyy")
            Dim fecha_val As Long = 0
            Dim intervalo As Integer = 0
            Dim fecha_dif As Long = 0
            Dim en_base As Integer = 0
            Try
                Try
                    ' A failure in resta_db_fecha is logged and ignored, so the backup check still
                    ' runs.
                    resta_db_fecha()
                Catch ex As Exception
                    Err.Clear()
                    eventlog_control.WriteEntry("Error Resta Fecha DB")
                End Try

                archivo = ""
                rst_control = New Recordset
                ' Only the first row of backup is read: its interval in days, its last backup date
                ' and an optional destination folder.
                rst_control.Open("select * from backup", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                ' en_base records whether a schedule row exists, which later decides between
                ' UPDATE and INSERT.
                If Not rst_control.EOF Then
                    en_base = 1
                    If Not IsDBNull(rst_control.Fields("intervalo").Value) Then
                        If Not rst_control.Fields("intervalo").Value.ToString() = "" Then
                            Try
                                ' Val keeps only the leading number, so "7 dias" gives 7 and text
                                ' with no leading digits gives 0.
                                intervalo = Val(rst_control.Fields("intervalo").Value.ToString())
                            Catch ex As Exception
                                Err.Clear()
                                eventlog_control.WriteEntry("Inicia Backup dia =" & intervalo & " - " & ex.Message)
                            End Try

                            If Not IsDBNull(rst_control.Fields("fecha").Value) Then
                                If Not rst_control.Fields("fecha").Value.ToString() = "" Then
                                    Try
                                        ' If the stored date is not in dd/MM/yyyy form, the error
                                        ' is logged and fecha_ini stays Date.MinValue, which makes
                                        ' a backup due.
                                        fecha_ini = Date.ParseExact(rst_control.Fields("fecha").Value.ToString(), "dd/MM/yyyy", Nothing)
                                    Catch ex As Exception
                                        Err.Clear()
                                        eventlog_control.WriteEntry("Error Backup fecha_ini =" & fecha_ini & " - " & ex.Message)
                                    End Try
                                End If
                            End If
                            fecha_dif = 0
                            Try
                                ' DateDiff counts calendar days from the stored date to fecha_mon.
                                ' With a stored date 9 days earlier and intervalo 7, the result is
                                ' 9 and 9 > 7, so a backup is due; with a date 7 days earlier it
                                ' is not.
                                fecha_val = DateDiff(DateInterval.Day, fecha_ini, fecha_actual)
                                fecha_dif = DateDiff(DateInterval.Day, fecha_ini, fecha_actual)
                            Catch ex As Exception
                                Err.Clear()
                                eventlog_control.WriteEntry("Error Backup backup_db fecha_dif =" & fecha_dif & " - " & ex.Message)
                                errors_log(ex.Message, "Servicio Control - control - backup_db fecha_dif")
                            End Try

                            ' The second test only matters for a negative interval: with intervalo
                            ' -5 and the same date, 0 > -5 passes but 0 > 0 fails, so no backup
                            ' runs.
                            If fecha_val > intervalo And fecha_dif > 0 Then
                                ' A configured folder is created if absent and has forward slashes
                                ' turned into backslashes. The appended backslash lets create_bat
                                ' add the file name directly.
                                If Not IsDBNull(rst_control.Fields("ubicacion_back").Value) AndAlso Not rst_control.Fields("ubicacion_back").Value.ToString() = "" Then
                                    If Not IO.Directory.Exists(rst_control.Fields("ubicacion_back").Value.ToString()) Then
                                        IO.Directory.CreateDirectory(rst_control.Fields("ubicacion_back").Value.ToString())
                                    End If
                                    archivo = valida_path1(rst_control.Fields("ubicacion_back").Value.ToString()) & "\"
                                Else
                                    ' With no configured folder, dumps go to the default folder
                                    ' under the Public profile.
                                    If Not IO.Directory.Exists(Environ("public") & "\backup_Tellatra") Then
                                        IO.Directory.CreateDirectory(Environ("public") & "\backup_Tellatra")
                                    End If
                                    archivo = Environ("public") & "\backup_Tellatra" & "\"
                                End If
                            End If

                        Else
                            ' An empty interval defaults to 30 days. Here a malformed date is not
                            ' caught locally; the handler below logs it and the function returns
                            ' False.
                            intervalo = 30
                            If Not IsDBNull(rst_control.Fields("fecha").Value) Then
                                If Not rst_control.Fields("fecha").Value.ToString() = "" Then
                                    fecha_ini = Date.ParseExact(rst_control.Fields("fecha").Value.ToString(), "dd/MM/yyyy", Nothing)
                                End If
                            End If
                            fecha_val = DateDiff(DateInterval.Day, fecha_ini, fecha_actual)
                            Dim fecha_dif1 As Long = DateDiff(DateInterval.Day, fecha_ini, fecha_actual)
                            If fecha_val > intervalo And fecha_dif1 > 0 Then
                                If Not IO.Directory.Exists(Environ("public") & "\backup_Tellatra") Then
                                    IO.Directory.CreateDirectory(Environ("public") & "\backup_Tellatra")
                                End If
                                archivo = Environ("public") & "\backup_Tellatra" & "\"
                            End If
                        End If
                    Else
                        ' A NULL interval takes the same 30-day default as an empty one.
                        intervalo = 30
                        If Not IsDBNull(rst_control.Fields("fecha").Value) Then
                            If Not rst_control.Fields("fecha").Value.ToString() = "" Then
                                fecha_ini = Date.ParseExact(rst_control.Fields("fecha").Value.ToString(), "dd/MM/yyyy", Nothing)
                            End If
                        End If
                        fecha_val = DateDiff(DateInterval.Day, fecha_ini, fecha_actual)
                        Dim fecha_dif2 As Long = DateDiff(DateInterval.Day, fecha_ini, fecha_actual)
                        If fecha_val > intervalo And fecha_dif2 > 0 Then
                            If Not IO.Directory.Exists(Environ("public") & "\backup_Tellatra") Then
                                IO.Directory.CreateDirectory(Environ("public") & "\backup_Tellatra")
                            End If
                            archivo = Environ("public") & "\backup_Tellatra" & "\"
                        End If
                    End If
                Else
                    ' With no schedule row, a backup runs at once to the default folder, and a row
                    ' with a 30-day interval and today's date is inserted below.
                    intervalo = 30
                    en_base = 0
                    If Not IO.Directory.Exists(Environ("public") & "\backup_Tellatra") Then
                        IO.Directory.CreateDirectory(Environ("public") & "\backup_Tellatra")
                    End If
                    archivo = Environ("public") & "\backup_Tellatra" & "\"
                End If
                rst_control.Close()
                rst_control = Nothing

                ' archivo stays empty unless a backup is due, so everything below is skipped
                ' otherwise.
                If archivo <> "" Then
                    If en_base = 0 Then
                        Dim cmd_backup As New Command
                        cmd_backup.ActiveConnection = dbs
                        cmd_backup.CommandText = "insert into backup (intervalo,fecha)values(?,?)"
                        ' The interval is stored as text in a varchar parameter of up to 50
                        ' characters.
                        cmd_backup.Parameters.Append(cmd_backup.CreateParameter("intervalo", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 50, CStr(intervalo)))
                        cmd_backup.Parameters.Append(cmd_backup.CreateParameter("fecha", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 50, fecha_mon))
                        cmd_backup.Execute()
                    ElseIf en_base = 1 Then
                        Dim cmd_backup As New Command
                        cmd_backup.ActiveConnection = dbs
                        ' There is no WHERE clause, so every row of backup gets today's date. The
                        ' date is written before any dump runs, so the next due check counts from
                        ' today whatever the dumps produce.
                        cmd_backup.CommandText = "update backup set fecha = ?"
                        cmd_backup.Parameters.Append(cmd_backup.CreateParameter("fecha", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 50, fecha_mon))
                        cmd_backup.Execute()
                    End If

                    ' The temp folder holds the batch files and the copied tools; it is separate
                    ' from the destination of the .sql files.
                    If Not IO.Directory.Exists(Environ("public") & "\tellatra_temp") Then
                        IO.Directory.CreateDirectory(Environ("public") & "\tellatra_temp")
                    End If

                    ' The default folder is created even when a configured destination is in use.
                    If Not IO.Directory.Exists(Environ("public") & "\backup_Tellatra") Then
                        IO.Directory.CreateDirectory(Environ("public") & "\backup_Tellatra")
                    End If

                    ' Each tool is copied from the application folder only when absent, so an
                    ' existing copy is never refreshed. A missing source file raises and ends the
                    ' pass in the handler below.
                    If Not FileIO.FileSystem.FileExists(Environ("public") & "\tellatra_temp\libcrypto-1_1-x64.dll") Then
                        FileCopy(AppDomain.CurrentDomain.BaseDirectory & "\libcrypto-1_1-x64.dll", Environ("public") & "\tellatra_temp\libcrypto-1_1-x64.dll")
                    End If
                    If Not FileIO.FileSystem.FileExists(Environ("public") & "\tellatra_temp\libssl-1_1-x64.dll") Then
                        FileCopy(AppDomain.CurrentDomain.BaseDirectory & "\libssl-1_1-x64.dll", Environ("public") & "\tellatra_temp\libssl-1_1-x64.dll")
                    End If
                    If Not FileIO.FileSystem.FileExists(Environ("public") & "\tellatra_temp\mysqldump.exe") Then
                        FileCopy(AppDomain.CurrentDomain.BaseDirectory & "\mysqldump.exe", Environ("public") & "\tellatra_temp\mysqldump.exe")
                    End If

                    If Not FileIO.FileSystem.FileExists(Environ("public") & "\tellatra_temp\vcruntime140.dll") Then
                        FileCopy(AppDomain.CurrentDomain.BaseDirectory & "\vcruntime140.dll", Environ("public") & "\tellatra_temp\vcruntime140.dll")
                    End If
                    If Not FileIO.FileSystem.FileExists(Environ("public") & "\tellatra_temp\vcruntime140_1.dll") Then
                        FileCopy(AppDomain.CurrentDomain.BaseDirectory & "\vcruntime140_1.dll", Environ("public") & "\tellatra_temp\vcruntime140_1.dll")
                    End If
                    If Not FileIO.FileSystem.FileExists(Environ("public") & "\tellatra_temp\vcruntime140_clr0400.dll") Then
                        FileCopy(AppDomain.CurrentDomain.BaseDirectory & "\vcruntime140_clr0400.dll", Environ("public") & "\tellatra_temp\vcruntime140_clr0400.dll")
                    End If
                    If Not FileIO.FileSystem.FileExists(Environ("public") & "\tellatra_temp\vcruntime140d.dll") Then
                        FileCopy(AppDomain.CurrentDomain.BaseDirectory & "\vcruntime140d.dll", Environ("public") & "\tellatra_temp\vcruntime140d.dll")
                    End If
                    ' Each call rewrites %public%\tellatra_temp\<schema>.bat. These eleven names
                    ' match the eleven cases in the loop below.
                    create_bat("tellatra", archivo)
                    create_bat("aud_tellatra", archivo)
                    create_bat("bit_tellatra", archivo)
                    create_bat("db_img", archivo)
                    create_bat("hst_gps", archivo)
                    create_bat("mantenimiento", archivo)
                    create_bat("pizarra_hst", archivo)
                    create_bat("sms_msj_hst", archivo)
                    create_bat("vigilancia", archivo)
                    create_bat("reg_equipos", archivo)
                    create_bat("hst_tellatra", archivo)

                    RST_sch = New Recordset
                    ' Schema names are read through the base_ver connection. A schema is dumped
                    ' only if it exists there and is one of the eleven listed; any other schema
                    ' falls to Case Else. A listed schema absent from the server keeps its batch
                    ' file in the temp folder, because only backup deletes them.
                    RST_sch.Open("select schema_name from schemata", base_ver)
                    While Not RST_sch.EOF
                        Select Case RST_sch.Fields("schema_name").Value.ToString()
                            Case "aud_tellatra"
                                ' The result of backup is not acted on; each listed schema is
                                ' attempted in turn.
                                If Not backup(RST_sch.Fields("schema_name").Value.ToString() & ".bat") Then

                                End If
                            Case "bit_tellatra"
                                If Not backup(RST_sch.Fields("schema_name").Value.ToString() & ".bat") Then

                                End If
                            Case "db_img"
                                If Not backup(RST_sch.Fields("schema_name").Value.ToString() & ".bat") Then

                                End If
                            Case "hst_gps"
                                If Not backup(RST_sch.Fields("schema_name").Value.ToString() & ".bat") Then

                                End If
                            Case "mantenimiento"
                                If Not backup(RST_sch.Fields("schema_name").Value.ToString() & ".bat") Then

                                End If
                            Case "pizarra_hst"
                                If Not backup(RST_sch.Fields("schema_name").Value.ToString() & ".bat") Then

                                End If
                            Case "sms_msj_hst"
                                If Not backup(RST_sch.Fields("schema_name").Value.ToString() & ".bat") Then

                                End If
                            Case "vigilancia"
                                If Not backup(RST_sch.Fields("schema_name").Value.ToString() & ".bat") Then

                                End If
                            Case "reg_equipos"
                                If Not backup(RST_sch.Fields("schema_name").Value.ToString() & ".bat") Then

                                End If
                            Case "tellatra"
                                If Not backup(RST_sch.Fields("schema_name").Value.ToString() & ".bat") Then

                                End If
                            Case "hst_tellatra"
                                backup(RST_sch.Fields("schema_name").Value.ToString() & ".bat")
                            Case Else
                        End Select
                        ' backup waits for each batch file to finish, so the dumps run one after
                        ' another.
                        RST_sch.MoveNext()
                    End While
                    RST_sch.Close()
                    RST_sch = Nothing
                End If
                Return True
            Catch ex As Exception
                Try
                    If Not rst_control Is Nothing Then
                        ' A State above zero means the recordset is still open. Errors while
                        ' closing are swallowed so the logging below still happens.
                        If rst_control.State > 0 Then
                            rst_control.Close()
                        End If
                        rst_control = Nothing
                    End If
                    If Not RST_sch Is Nothing Then
                        If RST_sch.State > 0 Then
                            RST_sch.Close()
                        End If
                        RST_sch = Nothing
                    End If
                Catch ex1 As Exception
                    Err.Clear()
                End Try
                Try
                    errors_log(ex.Message, "Servicio Control - control - backup_db")
                Catch ex2 As Exception
                    Err.Clear()
                End Try
                Err.Clear()
            End Try
        Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry("Error Backup Function")
        End Try
    End Function

    ''' <summary>
    ''' Builds the batch file that dumps one schema into str_dst. Any existing file is deleted
    ''' first, so the append-mode writer starts on an empty file.
    ''' </summary>
    Private Sub create_bat(ByVal base As String, ByVal str_dst As String)
        Try
            If FileIO.FileSystem.FileExists(Environ("public") & "\tellatra_temp\" & base & ".bat") Then
                FileIO.FileSystem.DeleteFile(Environ("public") & "\tellatra_temp\" & base & ".bat")
            End If
            ' create a writer and open the file
            Dim writer As IO.StreamWriter
            writer = FileIO.FileSystem.OpenTextFileWriter(Environ("public") & "\tellatra_temp\" & base & ".bat", True)
            ' The drive and directory changes make the temp folder the working directory.
            ' mysqldump itself is called by its full path in the application folder.
            writer.WriteLine("c:")
            writer.WriteLine("cd \")
            writer.WriteLine("cd %public%\tellatra_temp")
            ' Host, port, user and output path are quoted through arg_bat, while the schema name
            ' is written bare. No password is written into the file; backup supplies it through
            ' MYSQL_PWD. The -r option makes mysqldump write straight to <str_dst><schema>.sql.
            writer.WriteLine(arg_bat(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "mysqldump.exe")) & " --host=" & arg_bat(server_rst.Fields("campo_srv").Value.ToString()) & " --port=" & arg_bat(server_rst.Fields("campo_port").Value.ToString()) & " --user=" & arg_bat(server_rst.Fields("campo_usr").Value.ToString()) & " " & base & " -r " & arg_bat(str_dst & base & ".sql"))
            writer.Close()
            writer = Nothing
        Catch ex As Exception
            Err.Clear()
            ' A failure leaves no batch file, and the later backup call for that schema then runs
            ' cmd against a missing file.
            eventlog_control.WriteEntry("Error: crear archivo bat " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Doubles percent signs so cmd does not expand them inside a batch file, then wraps the value
    ''' in double quotes. Trailing backslashes are doubled so the closing quote is not read as
    ''' escaped by the program's argument parser.
    ''' </summary>
    Private Function arg_bat(ByVal valor As String) As String
        Dim texto As String = valor.Replace("%", "%%")
        Dim fin As Integer = texto.Length
        ' fin stops before the run of trailing backslashes. For C:\bk\ (length 6), fin ends at 5,
        ' one backslash is added and the result is "C:\bk\\"; a value with no trailing backslash
        ' is only quoted.
        While fin > 0 AndAlso texto(fin - 1) = "\"c
            fin -= 1
        End While
        Return """" & texto & New String("\"c, texto.Length - fin) & """"
    End Function

    ''' <summary>
    ''' Turns each forward slash into a backslash, one character at a time. An empty input leaves
    ''' vatemp as Nothing and returns it, but backup_db only passes non-empty folders. On an error
    ''' it logs and returns Nothing.
    ''' </summary>
    Private Function valida_path1(ByVal texto As String) As String
        Try
            Dim pos As Integer
            Dim texto_dato, vatemp As String
            For pos = 1 To texto.Length
                texto_dato = Mid(texto, pos, 1)
                If texto_dato = "/" Then
                    texto_dato = "\"
                End If
                vatemp = vatemp + texto_dato
            Next
            Return vatemp
        Catch ex As Exception
            Try
                errors_log(ex.Message, "Servicio Control - control - valida_path1")
            Catch ex1 As Exception
                Err.Clear()
            End Try
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Runs one batch file from the temp folder through cmd /c, waits for it to end and then
    ''' deletes it.
    ''' </summary>
    Private Function backup(ByVal archivo As String) As Boolean
        Try
            Dim myp As Process = New Process()
            ' Redirect the output stream of the child process. The .bat runs in the command shell.
            myp.StartInfo.FileName = "cmd.exe"
            ' The quotes keep the path intact when the Public folder contains spaces.
            myp.StartInfo.Arguments = "/c """ & Environ("public") & "\tellatra_temp\" & archivo & """"
            myp.StartInfo.UseShellExecute = False
            myp.StartInfo.RedirectStandardError = True
            myp.StartInfo.RedirectStandardInput = False
            myp.StartInfo.RedirectStandardOutput = True
            myp.StartInfo.UseShellExecute = False
            myp.StartInfo.CreateNoWindow = True
            ' The password is set only in the child process's environment, so it never appears in
            ' the batch file or on a command line.
            myp.StartInfo.EnvironmentVariables("MYSQL_PWD") = server_rst.Fields("campo_psw").Value.ToString()
            myp.StartInfo.ErrorDialog = False
            myp.Start()
            ' Waiting for exit keeps the batch file in place until mysqldump has finished.
            myp.WaitForExit()
            myp.Close()
            ' Deleting after the run leaves no batch file from this schema in the temp folder.
            If FileIO.FileSystem.FileExists(Environ("public") & "\tellatra_temp\" & archivo) Then
                FileIO.FileSystem.DeleteFile(Environ("public") & "\tellatra_temp\" & archivo)
            End If
        Catch ex As Exception
            Try
                eventlog_control.WriteEntry("Error: backup " & ex.Message)
                errors_log(ex.Message, "Servicio Control - control - backup")
            Catch ex1 As Exception
                Err.Clear()
            End Try
            Err.Clear()
        End Try
    End Function

End Module

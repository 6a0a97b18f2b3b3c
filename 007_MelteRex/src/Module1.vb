' Shared state and helpers for a monitoring service that keeps its settings in a local Access file
' and its data in MySQL reached through ODBC. base_dat must run first to load the serv_com row and
' the language, base_datver then opens base_ver on information_schema, and the main connection dbs
' must already be open; carga_db opens further connections to named databases on demand. Events
' flow into per-account history tables (hist_dat), a temporales table whose new rows are posted on
' a background thread to an external address, mail, SMS and messaging queue tables
' (verifica_group_sms_mail_notify, sms_msj), and an errors_hst log, with the side databases
' created the first time they are found missing. Nearly every method catches and clears its own
' errors, logging many of them through errors_log. The remaining helpers add and subtract clock
' times held as strings, folding sums past midnight.
Imports System.Globalization
Imports System.Management
Imports System.Configuration.Install
Imports System.ServiceProcess
Imports System.Text

Module Module1
    ''' <summary>
    ''' Connection to the local Access settings file; base_dat opens it and leaves it open, since
    ''' server_rst is read from it later.
    ''' </summary>
    Public serv_cn As ADODB.Connection
    ''' <summary>
    ''' Holds the first serv_com row; carga_db and base_datver read the MySQL server, port, user and
    ''' password from its campo_ fields, so base_dat must have opened it before either runs.
    ''' </summary>
    Public server_rst As New ADODB.Recordset
    ''' <summary>
    ''' Main MySQL connection used by every lookup and queue insert in this module; no method here
    ''' opens it, so it must be open before they are called.
    ''' </summary>
    Public dbs As ADODB.Connection
    Public dbs_vigilancia As ADODB.Connection
    ''' <summary>
    ''' Opened by base_datver on information_schema; the schema checks in registro_notify_m2,
    ''' hist_dat and errors_log query its schemata table, and crear_basdat issues CREATE DATABASE
    ''' through it.
    ''' </summary>
    Public base_ver As New ADODB.Connection
    ''' <summary>
    ''' Stays the text "False" unless base_dat reads exactly "True" from serv_com.replica.
    ''' </summary>
    Public replica As String = "False"
    Public eventlog_control As New EventLog
    Public ubicacion As String 'UBICACION DE CONTROL
    ''' <summary>
    ''' hora_mon and fecha_mon are inserted as stored, without reformatting, into hst_noty and into
    ''' the hora_d, fecha_d, hora_despacho and fecha_despacho columns of history rows.
    ''' </summary>
    Public hora_mon As String 'HORA MONITOREO
    Public fecha_mon As String 'FECHA MONITOREO
    ''' <summary>
    ''' Exactly "English" selects English labels in cuenta_desh and hist_dat; the empty default and
    ''' every other value select Spanish.
    ''' </summary>
    Public idioma As String = ""
    Public nm_empresa As String

    Public rst_registro As ADODB.Recordset
    Public valida_registro As Boolean = True

    ''' <summary>
    ''' Refers only to the last thread started by temp_dat_id; each call replaces the reference
    ''' without waiting for the previous thread.
    ''' </summary>
    Private thread_app_ext As Threading.Thread

    ''' <summary>
    ''' Prepares text for a single-quoted SQL literal by doubling single quotes and backslashes;
    ''' backslashes matter because MySQL treats them as escapes inside strings by default. Example:
    ''' O'Neil\B becomes O''Neil\\B.
    ''' </summary>
    Private Function sql_txt(ByVal valor As String) As String
        Return Replace(Replace(valor, "\", "\\"), "'", "''")
    End Function

    ''' <summary>
    ''' Returns True when the account has a row in deshabilitada, after cuenta_desh has written an
    ''' account-disabled history entry. Returns False when there is no row or when the lookup
    ''' throws, and that second case is not logged.
    ''' </summary>
    Public Function cuenta_deshabilita(ByVal cuenta As String, num_part As String, codigo As String, us_zn As String, canal As String, receptor As String, linea As String) As Boolean
        Dim rst As ADODB.Recordset
        Try
            rst = New ADODB.Recordset
            ' The same cursor and lock types are used for the lookups throughout this module.
            rst.Open("select * from deshabilitada where cuenta_mst = '" & sql_txt(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' Any matching row is enough; none of its fields are read. cuenta_desh catches its own
            ' errors, so True is returned even when the history write did not succeed.
            If Not rst.EOF Then
                cuenta_desh(cuenta, num_part, codigo, us_zn, canal, receptor, linea)

                rst.Close()
                rst = Nothing

                Return True
            End If
            rst.Close()
            rst = Nothing
            Return False
        Catch ex As Exception
            ' Closing only when State is nonzero avoids a second error on a recordset whose Open
            ' failed.
            If Not rst Is Nothing Then
                If rst.State > 0 Then
                    rst.Close()
                End If
                rst = Nothing
            End If
            rst = Nothing
            Err.Clear()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the account-disabled history entry for one partition. It looks up the account name
    ''' and partition label in particiones by cuenta_mst and num_part, then calls hist_dat with type
    ''' and description both set to the disabled text in the current language, priority "9" and the
    ''' current time and date. Errors are logged and cleared, so callers never see them.
    ''' </summary>
    Private Function cuenta_desh(ByVal cuenta As String, num_part As String, codigo As String, us_zn As String, canal As String, receptor As String, linea As String) As Boolean
        Dim rst As New ADODB.Recordset

        Try
            rst.Open("select * from particiones where cuenta_mst = '" & sql_txt(cuenta) & "' and num_part = '" & sql_txt(num_part) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rst.EOF Then
                If idioma = "English" Then
                    ' FormatDateTime yields time and date strings that VB converts back to Date
                    ' for hist_dat's hora_d and fecha_d parameters, and "9" becomes the Integer
                    ' priority 9; hist_dat then reformats them as HH:mm:ss and dd/MM/yyyy. The
                    ' Boolean result is not acted on.
                    If hist_dat(cuenta, num_part, codigo, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", rst.Fields("nom_cuenta").Value.ToString, rst.Fields("particion").Value.ToString, FormatDateTime((Now.ToUniversalTime).ToLocalTime, vbLongTime), FormatDateTime((Now.ToUniversalTime).ToLocalTime, vbShortDate), "Automatic Dispatch System", receptor, linea) Then
                    End If
                Else
                    If hist_dat(cuenta, num_part, codigo, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", rst.Fields("nom_cuenta").Value.ToString, rst.Fields("particion").Value.ToString, FormatDateTime((Now.ToUniversalTime).ToLocalTime, vbLongTime), FormatDateTime((Now.ToUniversalTime).ToLocalTime, vbShortDate), "Despacho Automático del Sistema", receptor, linea) Then
                    End If
                End If
            Else
                ' Without a partition row, hist_dat still runs, with fixed not-found text in place
                ' of the account name and partition label.
                If idioma = "English" Then
                    If hist_dat(cuenta, num_part, codigo, "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", "NO FOUND", "NO FOUND", FormatDateTime((Now.ToUniversalTime).ToLocalTime, vbLongTime), FormatDateTime((Now.ToUniversalTime).ToLocalTime, vbShortDate), "Despacho Automático del Sistema", receptor, linea) Then
                    End If
                Else
                    hist_dat(cuenta, num_part, codigo, "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", "NO ENCONTRADO", "NO ENCONTRADO", FormatDateTime((Now.ToUniversalTime).ToLocalTime, vbLongTime), FormatDateTime((Now.ToUniversalTime).ToLocalTime, vbShortDate), "Despacho Automático del Sistema", receptor, linea)
                End If
            End If

            rst.Close()
            rst = Nothing
        Catch ex As Exception
            If rst.State > 0 Then
                rst.Close()
                rst = Nothing
            End If
            ' Only errors from the particiones lookup reach here; hist_dat catches its own and
            ' retries once.
            errors_log(ex.Message, "Servicio Control - Module1 - cuenta_desh")

            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Loads settings from the Access file: opens serv_cn, keeps the first serv_com row in
    ''' server_rst, and sets idioma and replica from it. Everything that builds a MySQL connection
    ''' reads server_rst, so this must run first. On failure the error text goes into ubicacion and
    ''' errors_log, and server_rst may be left closed.
    ''' </summary>
    Public Sub base_dat()
        Dim path_access As String

        Try
            ' CommonApplicationData resolves to the machine-wide application data folder, so every
            ' account running the service reads the same file, which is opened as a Jet database
            ' whatever its extension.
            path_access = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\tellatra\server.dll"

            serv_cn = New ADODB.Connection
            serv_cn.Open("Provider = Microsoft.Jet.OLEDB.4.0; data source=" & path_access & ";Jet OLEDB:Database Password=DB_PASSWORD_HERE")

            ' Only the first serv_com row is read here and by the connection builders.
            server_rst.Open("select * from serv_com", serv_cn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            ' A null or empty lenguaje leaves idioma at its previous value, which starts as "".
            If Not IsDBNull(server_rst.Fields("lenguaje").Value) Then
                If Not server_rst.Fields("lenguaje").Value.ToString = "" Then
                    idioma = server_rst.Fields("lenguaje").Value.ToString
                End If
            End If
            ' A separate Try, so a missing or unreadable replica column leaves replica at "False"
            ' without skipping the event log entry.
            Try
                If Not IsDBNull(server_rst.Fields("replica").Value) Then
                    If Not server_rst.Fields("replica").Value.ToString = "" Then
                        If server_rst.Fields("replica").Value.ToString = "True" Then
                            replica = "True"
                        End If
                    End If
                End If

            Catch ex As Exception
                Err.Clear()
            End Try

            eventlog_control.WriteEntry("Carga Base_Dat")
        Catch ex As Exception
            ' ubicacion keeps the failure text so it can be read after this Sub returns.
            ubicacion = "Base Datos Access " & ex.Message

            errors_log(ex.Message, "Servicio Control - Module1 - base_dat")

            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the given connection on database db_file of the MySQL server described by server_rst,
    ''' through the MySQL ODBC 8.0 Unicode driver. Callers pass a new Connection and use the Boolean
    ''' to decide whether to run statements on it; on failure the error goes to the event log and
    ''' errors_log and False is returned. Field values are placed in the string as they are, so
    ''' server_rst must be open on a row.
    ''' </summary>
    Public Function carga_db(ByVal conecction As ADODB.Connection, ByVal db_file As String) As Boolean
        Try
            conecction.Open("Driver={mysql odbc 8.0 unicode driver}; Server=" & server_rst.Fields("campo_srv").Value & "; PORT=" & server_rst.Fields("campo_port").Value & "; Database=" & db_file & "; UID=" & server_rst.Fields("campo_usr").Value & "; PWD=" & server_rst.Fields("campo_psw").Value)
            Return True
        Catch ex As Exception
            eventlog_control.WriteEntry("Error cargadb - " & ex.Message)

            errors_log(ex.Message, "Servicio Control - Module1 - carga_db")

            Err.Clear()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds two TimeSpan strings without wrapping at midnight: "20:00:00" and "05:30:00" give
    ''' "1.01:30:00", with the day count in front. A string that TimeSpan.Parse rejects is swallowed
    ''' and the function returns Nothing.
    ''' </summary>
    Friend Function sumar_horas_tst(h1 As String, h2 As String) As String
        Try
            Dim Fecha As TimeSpan
            Fecha = New TimeSpan
            Fecha = TimeSpan.Parse(h1) + TimeSpan.Parse(h2)

            Return Fecha.ToString
        Catch ex As Exception
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Same unwrapped TimeSpan sum as sumar_horas_tst, with the same Nothing result on a parse
    ''' failure.
    ''' </summary>
    Friend Function sumar_horas_horario(h1 As String, h2 As String) As String
        Try
            Dim Fecha As TimeSpan
            Fecha = New TimeSpan
            Fecha = TimeSpan.Parse(h1) + TimeSpan.Parse(h2)

            Return Fecha.ToString
        Catch ex As Exception
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Another unwrapped sum: "10:15:00" plus "00:50:00" gives "11:05:00".
    ''' </summary>
    Friend Function sumar_horas_ctr_ap_ci(h1 As String, h2 As String) As String
        Try
            Dim Fecha As TimeSpan
            Fecha = New TimeSpan
            Fecha = TimeSpan.Parse(h1) + TimeSpan.Parse(h2)

            Return Fecha.ToString
        Catch ex As Exception
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Unwrapped sum again; hours past 24 appear as a day prefix rather than wrapping.
    ''' </summary>
    Friend Function sumar_horas_in_vig(h1 As String, h2 As String) As String
        Try
            Dim Fecha As TimeSpan
            Fecha = New TimeSpan
            Fecha = TimeSpan.Parse(h1) + TimeSpan.Parse(h2)

            Return Fecha.ToString
        Catch ex As Exception
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Same unwrapped sum; only SumarHoras folds results past midnight back into one day.
    ''' </summary>
    Friend Function sumar_horas_rp_vig(h1 As String, h2 As String) As String
        Try
            Dim Fecha As TimeSpan
            Fecha = New TimeSpan
            Fecha = TimeSpan.Parse(h1) + TimeSpan.Parse(h2)

            Return Fecha.ToString
        Catch ex As Exception
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Adds two clock times written H:mm or H:mm:ss and folds the result back into 0 to 23 hours,
    ''' returning a TimeSpan string. The branch is chosen by h1's hour, then by the sum of both
    ''' hours; where a wrap is built by hand seconds are dropped, while the no-carry paths use
    ''' TimeSpan.Parse and keep them. Both arguments need a colon, since the minutes come from the
    ''' second Split part; anything else is logged and Nothing is returned.
    ''' </summary>
    Public Function SumarHoras(ByVal h1 As String, ByVal h2 As String) As String
        Try
            Dim array1() As String = h1.Split(":")
            Dim array2() As String = h2.Split(":")
            Dim hora1 As Integer = array1(0)
            Dim hora2 As Integer = array2(0)
            Dim hora As Integer = hora1 + hora2

            ' h1's hour is 23 or more. Example: "23:30" plus "02:45" takes h2's hour less one (1),
            ' adds the minutes (75), carries one hour back and keeps 15, giving "02:15:00".
            If Val(array1(0)) >= 23 Then
                If Val(array2(0)) > 0 Then
                    Dim hora3_1 As Integer = array1(0)
                    Dim hora3_2 As Integer = array2(0)
                    ' Subtracting one hour stands for the hour from 23:xx to midnight, so the
                    ' remaining hours start at zero; with "23:10" plus "01:20" the hour becomes 0
                    ' and the result is "00:30:00".
                    hora3_2 = hora3_2 - 1
                    Dim minutos1 As Integer = array1(1)
                    Dim minutos2 As Integer = array2(1)

                    Dim minutos As Integer = minutos1 + minutos2
                    If minutos >= 60 Then
                        hora3_2 = hora3_2 + 1
                        Dim minutos_r As Integer = minutos - 60
                        Dim Fecha As TimeSpan
                        Fecha = New TimeSpan
                        Fecha = TimeSpan.Parse(hora3_2 & ":" & minutos_r & ":00")
                        Return Fecha.ToString
                    Else
                        Dim Fecha As TimeSpan
                        Fecha = New TimeSpan
                        Fecha = TimeSpan.Parse(hora3_2 & ":" & minutos & ":00")
                        Return Fecha.ToString
                    End If
                Else
                    ' h2 adds no hours: "23:50" plus "00:20" carries past midnight to "00:10:00",
                    ' while "23:10" plus "00:20" stays a plain sum, "23:30:00".
                    Dim minutos1 As Integer = array1(1)
                    Dim minutos2 As Integer = array2(1)

                    Dim minutos As Integer = minutos1 + minutos2
                    If minutos >= 60 Then
                        Dim minutos_r As Integer = minutos - 60
                        Dim host_min As String = "00:" & minutos_r & ":00"
                        Dim Fecha As TimeSpan
                        Fecha = New TimeSpan
                        Fecha = TimeSpan.Parse(host_min)
                        Return Fecha.ToString
                    Else
                        Dim Fecha As TimeSpan
                        Fecha = New TimeSpan
                        Fecha = TimeSpan.Parse(h1) + TimeSpan.Parse(h2)
                        Return Fecha.ToString
                    End If
                End If
            ElseIf hora >= 23 Then
                ' The hours together pass 23, so 24 is removed first: "15:40" plus "10:30" gives
                ' hour 1, then minutes 70 carry to hour 2 and 10 minutes, "02:10:00".
                If hora > 23 Then
                    hora = hora - 24
                    Dim minutos1 As Integer = array1(1)
                    Dim minutos2 As Integer = array2(1)

                    Dim minutos As Integer = minutos1 + minutos2
                    If minutos >= 60 Then
                        Dim minutos_r As Integer = minutos - 60
                        hora = hora + 1

                        Dim host_h_m As String = hora & ":" & minutos_r & ":00"
                        Dim Fecha As TimeSpan
                        Fecha = New TimeSpan
                        Fecha = TimeSpan.Parse(host_h_m)
                        Return Fecha.ToString
                    Else
                        Dim host_h_m As String = hora & ":" & minutos & ":00"
                        Dim Fecha As TimeSpan
                        Fecha = New TimeSpan
                        Fecha = TimeSpan.Parse(host_h_m)
                        Return Fecha.ToString
                    End If
                Else
                    ' The hours add to exactly 23. A minute carry pushes the hour to 24, which
                    ' becomes "00:" plus the leftover minutes, so "20:40" plus "03:30" gives
                    ' "00:10:00"; without a carry, "20:10" plus "03:20" gives "23:30:00".
                    Dim minutos1 As Integer = array1(1)
                    Dim minutos2 As Integer = array2(1)

                    Dim minutos As Integer = minutos1 + minutos2
                    If minutos >= 60 Then
                        hora = hora + 1
                        If hora > 23 Then
                            Dim minutos_r As Integer = minutos - 60
                            Dim Fecha As TimeSpan
                            Fecha = New TimeSpan
                            Fecha = TimeSpan.Parse("00:" & minutos_r & ":00")
                            Return Fecha.ToString
                        Else
                            Dim Fecha As TimeSpan
                            Fecha = New TimeSpan
                            Fecha = TimeSpan.Parse(hora & minutos & ":00")
                            Return Fecha.ToString
                        End If
                    Else
                        Dim Fecha As TimeSpan
                        Fecha = New TimeSpan
                        Fecha = TimeSpan.Parse(h1) + TimeSpan.Parse(h2)
                        Return Fecha.ToString
                    End If
                End If
            Else
                ' The hours add to less than 23, so a minute carry cannot pass midnight: "10:45"
                ' plus "02:30" gives hour 13 and 15 minutes, "13:15:00".
                Dim minutos1 As Integer = array1(1)
                Dim minutos2 As Integer = array2(1)

                Dim minutos As Integer = minutos1 + minutos2

                If minutos >= 60 Then
                    hora = hora + 1
                    Dim minutos_r As Integer = minutos - 60

                    If hora > 23 Then
                        Dim Fecha As TimeSpan
                        Fecha = New TimeSpan
                        Fecha = TimeSpan.Parse("00" & ":" & minutos_r & ":00")
                        Return Fecha.ToString
                    Else
                        Dim Fecha As TimeSpan
                        Fecha = New TimeSpan
                        Fecha = TimeSpan.Parse(hora & ":" & minutos_r & ":00")
                        Return Fecha.ToString
                    End If

                Else
                    Dim Fecha As TimeSpan
                    Fecha = New TimeSpan
                    Fecha = TimeSpan.Parse(h1) + TimeSpan.Parse(h2)
                    Return Fecha.ToString
                End If
            End If
        Catch ex As Exception
            ' Parse and conversion errors end here; the function then returns Nothing.
            Err.Clear()
            errors_log(ex.Message, "Servicio Control - control - sin_apertura_rest_cierr / sumar horas")
        End Try
    End Function

    ''' <summary>
    ''' Subtracts h2 from h1 as TimeSpans with no wrapping, so a later h2 gives a negative span:
    ''' "08:00:00" minus "10:00:00" is "-02:00:00". There is no Try, so an unparsable argument
    ''' throws to the caller.
    ''' </summary>
    Public Function RestarHoras_sap(h1 As String, h2 As String) As String
        Dim Fecha As TimeSpan
        Fecha = New TimeSpan
        Fecha = TimeSpan.Parse(h1) - TimeSpan.Parse(h2)

        Return Fecha.ToString
    End Function

    ''' <summary>
    ''' Time elapsed from h2 to h1 for strings in HH:mm:ss, treating an earlier h1 as the next day.
    ''' Both are parsed with ParseExact under the current culture, which rejects other layouts; that
    ''' error is logged and Nothing returned. When h2 equals h1, or h2 is 23:59:59, neither branch
    ''' matches and the result is also Nothing.
    ''' </summary>
    Public Function RestarHoras_tst(h1 As String, h2 As String) As String
        Try
            Dim hora_24 As DateTime = DateTime.ParseExact("23:59:59", "HH:mm:ss", Nothing)
            Dim hora_1 As DateTime = DateTime.ParseExact(h1, "HH:mm:ss", Nothing)
            Dim hora_2 As DateTime = DateTime.ParseExact(h2, "HH:mm:ss", Nothing)

            ' h2 is before h1 on the same day: "10:00:00" and "08:30:00" give "01:30:00".
            If hora_2 < hora_24 And hora_2 < hora_1 Then
                Return (TimeSpan.Parse(h1) - TimeSpan.Parse(h2)).ToString
            ElseIf hora_2 < hora_24 And hora_2 > hora_1 Then
                Return (TimeSpan.Parse("23:59:59") - TimeSpan.Parse(h2) + TimeSpan.Parse(h1)).ToString
            End If
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "RestarHoras_tst")
        End Try
    End Function

    ''' <summary>
    ''' Same comparison and results as RestarHoras_tst, including Nothing for equal times or an h2
    ''' of 23:59:59.
    ''' </summary>
    Public Function RestarHoras_vig(h1 As String, h2 As String) As String
        Try
            Dim hora_24 As DateTime = DateTime.ParseExact("23:59:59", "HH:mm:ss", Nothing)
            Dim hora_1 As DateTime = DateTime.ParseExact(h1, "HH:mm:ss", Nothing)
            Dim hora_2 As DateTime = DateTime.ParseExact(h2, "HH:mm:ss", Nothing)

            If hora_2 < hora_24 And hora_2 < hora_1 Then
                Return (TimeSpan.Parse(h1) - TimeSpan.Parse(h2)).ToString
            ElseIf hora_2 < hora_24 And hora_2 > hora_1 Then
                Return (TimeSpan.Parse("23:59:59") - TimeSpan.Parse(h2) + TimeSpan.Parse(h1)).ToString
            End If
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "RestarHoras_tst")
        End Try

    End Function

    ''' <summary>
    ''' Queues one SMS row in the table named sms_msj_ followed by the port, but only for ports 1 to
    ''' 4 whose serial settings in the first sms_conf row are all present. The turno text from
    ''' verifica_group_sms_mail_notify arrives as descripcion, and num_sms fills num_sms1. With no
    ''' Try here, a failing query or a non-numeric puerto throws to the caller.
    ''' </summary>
    Public Function sms_msj(ByVal cuenta As String, nom_cuenta As String, particion As String, tipo As String, prioridad As String, codigo As String, descripcion As String, num_part As String, num_sms As String, puerto As String, url As String) As Boolean
        Dim tempTable As String
        ' Port "2" writes to sms_msj_2; the table must already exist, since nothing here creates
        ' it.
        tempTable = "sms_msj_" & puerto
        Dim rst As New ADODB.Recordset

        rst.Open("select * from sms_conf", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
        If Not rst.EOF Then
            ' puerto is text compared with an Integer, so VB converts it to a number; "1" matches,
            ' while text such as "A" raises an error.
            If puerto = 1 Then
                ' Each of puerto, num_bits, pariedad, velocidad and bits for the port must be
                ' non-null and non-empty; if any is missing the event is dropped without a log
                ' entry.
                If Not IsDBNull(rst.Fields("puerto1").Value) Then
                    If Not rst.Fields("puerto1").Value.ToString = "" Then
                        If Not IsDBNull(rst.Fields("puerto1").Value) Then
                            If Not rst.Fields("puerto1").Value.ToString = "" Then
                                If Not IsDBNull(rst.Fields("num_bits1").Value) Then
                                    If Not rst.Fields("num_bits1").Value.ToString = "" Then
                                        If Not IsDBNull(rst.Fields("pariedad1").Value) Then
                                            If Not rst.Fields("pariedad1").Value.ToString = "" Then
                                                If Not IsDBNull(rst.Fields("velocidad1").Value) Then
                                                    If Not rst.Fields("velocidad1").Value.ToString = "" Then
                                                        If Not IsDBNull(rst.Fields("bits1").Value) Then
                                                            If Not rst.Fields("bits1").Value.ToString = "" Then

                                                                ' Date and time are written as dd/MM/yyyy and
                                                                ' HH:mm:ss text; the round trip through UTC gives
                                                                ' back the local time.
                                                                dbs.Execute("insert into " & tempTable & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values ('" & sql_txt(cuenta) & "','" & sql_txt(nom_cuenta) & "','" & sql_txt(particion) & "','" & sql_txt(tipo) & "','" & sql_txt(prioridad) & "','" & sql_txt(codigo) & "','" & sql_txt(descripcion) & "','" & sql_txt(num_part) & "','" & sql_txt(url) & "','" & sql_txt(num_sms) & "','" & Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy") & "','" & Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss") & "')")

                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            ElseIf puerto = 2 Then
                If Not IsDBNull(rst.Fields("puerto2").Value) Then
                    If Not rst.Fields("puerto2").Value.ToString = "" Then
                        If Not IsDBNull(rst.Fields("puerto2").Value) Then
                            If Not rst.Fields("puerto2").Value.ToString = "" Then
                                If Not IsDBNull(rst.Fields("num_bits2").Value) Then
                                    If Not rst.Fields("num_bits2").Value.ToString = "" Then
                                        If Not IsDBNull(rst.Fields("pariedad2").Value) Then
                                            If Not rst.Fields("pariedad2").Value.ToString = "" Then
                                                If Not IsDBNull(rst.Fields("velocidad2").Value) Then
                                                    If Not rst.Fields("velocidad2").Value.ToString = "" Then
                                                        If Not IsDBNull(rst.Fields("bits2").Value) Then
                                                            If Not rst.Fields("bits2").Value.ToString = "" Then

                                                                dbs.Execute("insert into " & tempTable & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values ('" & sql_txt(cuenta) & "','" & sql_txt(nom_cuenta) & "','" & sql_txt(particion) & "','" & sql_txt(tipo) & "','" & sql_txt(prioridad) & "','" & sql_txt(codigo) & "','" & sql_txt(descripcion) & "','" & sql_txt(num_part) & "','" & sql_txt(url) & "','" & sql_txt(num_sms) & "','" & Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy") & "','" & Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss") & "')")

                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            ElseIf puerto = 3 Then
                If Not IsDBNull(rst.Fields("puerto3").Value) Then
                    If Not rst.Fields("puerto3").Value.ToString = "" Then
                        If Not IsDBNull(rst.Fields("puerto3").Value) Then
                            If Not rst.Fields("puerto3").Value.ToString = "" Then
                                If Not IsDBNull(rst.Fields("num_bits3").Value) Then
                                    If Not rst.Fields("num_bits3").Value.ToString = "" Then
                                        If Not IsDBNull(rst.Fields("pariedad3").Value) Then
                                            If Not rst.Fields("pariedad3").Value.ToString = "" Then
                                                If Not IsDBNull(rst.Fields("velocidad3").Value) Then
                                                    If Not rst.Fields("velocidad3").Value.ToString = "" Then
                                                        If Not IsDBNull(rst.Fields("bits3").Value) Then
                                                            If Not rst.Fields("bits3").Value.ToString = "" Then

                                                                dbs.Execute("insert into " & tempTable & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values ('" & sql_txt(cuenta) & "','" & sql_txt(nom_cuenta) & "','" & sql_txt(particion) & "','" & sql_txt(tipo) & "','" & sql_txt(prioridad) & "','" & sql_txt(codigo) & "','" & sql_txt(descripcion) & "','" & sql_txt(num_part) & "','" & sql_txt(url) & "','" & sql_txt(num_sms) & "','" & Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy") & "','" & Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss") & "')")

                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            ElseIf puerto = 4 Then
                If Not IsDBNull(rst.Fields("puerto4").Value) Then
                    If Not rst.Fields("puerto4").Value.ToString = "" Then
                        If Not IsDBNull(rst.Fields("puerto4").Value) Then
                            If Not rst.Fields("puerto4").Value.ToString = "" Then
                                If Not IsDBNull(rst.Fields("num_bits4").Value) Then
                                    If Not rst.Fields("num_bits4").Value.ToString = "" Then
                                        If Not IsDBNull(rst.Fields("pariedad4").Value) Then
                                            If Not rst.Fields("pariedad4").Value.ToString = "" Then
                                                If Not IsDBNull(rst.Fields("velocidad4").Value) Then
                                                    If Not rst.Fields("velocidad4").Value.ToString = "" Then
                                                        If Not IsDBNull(rst.Fields("bits4").Value) Then
                                                            If Not rst.Fields("bits4").Value.ToString = "" Then

                                                                dbs.Execute("insert into " & tempTable & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values ('" & sql_txt(cuenta) & "','" & sql_txt(nom_cuenta) & "','" & sql_txt(particion) & "','" & sql_txt(tipo) & "','" & sql_txt(prioridad) & "','" & sql_txt(codigo) & "','" & sql_txt(descripcion) & "','" & sql_txt(num_part) & "','" & sql_txt(url) & "','" & sql_txt(num_sms) & "','" & Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy") & "','" & Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss") & "')")

                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        rst.Close()
        rst = Nothing
    End Function

    ''' <summary>
    ''' Replaces every space with "+" and keeps all other characters: "Av 5 Norte" becomes
    ''' "Av+5+Norte". For an empty string the loop does not run and the result is Nothing.
    ''' </summary>
    Public Function borra_space(ByVal texto As String) As String
        Dim i As Integer
        Dim Tam_text As Integer
        Tam_text = Len(texto)
        For i = 1 To Tam_text
            If Mid(texto, i, 1) = " " Then
                borra_space = borra_space & "+"
            Else
                borra_space = borra_space & Mid(texto, i, 1)
            End If
        Next i
    End Function

    ''' <summary>
    ''' Runs CREATE DATABASE on base_ver with the name between backticks, so base_datver must have
    ''' opened base_ver. Returns False and logs when the server refuses, for example when the
    ''' database already exists.
    ''' </summary>
    Public Function crear_basdat(ByVal base As ADODB.Connection, ByVal nom_base As String) As Boolean
        Try
            base_ver.Execute("create database `" & nom_base & "`;")
            Return True
        Catch ex As Exception
            errors_log(ex.Message, "Servicio Control - Module1 - crear_basedat")
            Err.Clear()

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces base_ver with a new connection to information_schema on the server in server_rst.
    ''' hist_dat calls it to reconnect after a failed schema check. Errors are logged and cleared,
    ''' leaving base_ver closed.
    ''' </summary>
    Public Sub base_datver()
        Try
            base_ver = New ADODB.Connection
            base_ver.Open("Driver={mysql odbc 8.0 unicode driver}; Server=" & server_rst.Fields("campo_srv").Value & "; PORT=" & server_rst.Fields("campo_port").Value & "; Database=information_schema; UID=" & server_rst.Fields("campo_usr").Value & "; PWD=" & server_rst.Fields("campo_psw").Value)
            eventlog_control.WriteEntry("Carga BaseDatVer")
        Catch ex As Exception
            errors_log(ex.Message, "Servicio Control - Module1 - base_datver")

            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the event to temporales in database tellatra on its own connection, then forwards it
    ''' to the external web app on a separate thread. All failures are swallowed without logging.
    ''' </summary>
    Public Function temp_dat_id(ByVal cuenta As String, nom_cuenta As String, particion As String, tipo As String, prioridad As Integer, codigo As String, descripcion As String, num_part As String, num_est As String, estado As String, procedimiento As String, receptor As String, linea As String) As Boolean
        Try
            ' FormatDateTime produces date or time text that is converted back to Date; the Format
            ' calls below then write only the date part of host_fecha and the time part of
            ' host_hora.
            Dim host_fecha As Date = FormatDateTime(Now, DateFormat.ShortDate)
            Dim host_hora As Date = FormatDateTime(Now, DateFormat.LongTime)

            Dim conex_s As New ADODB.Connection
            ' A connection of its own is opened because LAST_INSERT_ID, read below, reports the
            ' last automatic id generated on that same MySQL connection.
            If carga_db(conex_s, "tellatra") Then
                conex_s.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea) VALUES('" & Format(host_fecha, "dd/MM/yyyy") & "','" & Format(host_hora, "HH:mm:ss") & "','" & sql_txt(cuenta) & "','" & sql_txt(nom_cuenta) & "','" & sql_txt(particion) & "','" & sql_txt(tipo) & "','" & prioridad & "','" & sql_txt(codigo) & "','" & sql_txt(descripcion) & "','" & sql_txt(num_part) & "','" & sql_txt(num_est) & "','" & sql_txt(estado) & "','" & sql_txt(procedimiento) & "','" & sql_txt(receptor) & "','" & sql_txt(linea) & "')", , ADODB.CommandTypeEnum.adCmdText)

                Try
                    Dim rst_temp As New ADODB.Recordset
                    ' Runs on conex_s right after the insert; read on another connection, the
                    ' value would not belong to this row.
                    rst_temp.Open("SELECT LAST_INSERT_ID() AS UltimoID", conex_s, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
                    Dim ultimoIdAgregado As Integer = 0
                    If Not rst_temp.EOF Then
                        ultimoIdAgregado = Convert.ToInt32(rst_temp.Fields(0).Value)
                    End If

                    If Not rst_temp Is Nothing Then
                        If rst_temp.State > 0 Then
                            rst_temp.Close()
                        End If
                        rst_temp = Nothing
                    End If

                    ' Seventeen slots, of which 0 to 15 are filled; send_url_app_ext_m2 reads them
                    ' back by these positions, so both must change together. Dates and numbers
                    ' become strings when stored.
                    Dim array_datos_m2(16) As String
                    array_datos_m2(0) = host_fecha
                    array_datos_m2(1) = host_hora
                    array_datos_m2(2) = cuenta
                    array_datos_m2(3) = nom_cuenta
                    array_datos_m2(4) = particion
                    array_datos_m2(5) = tipo
                    array_datos_m2(6) = prioridad
                    array_datos_m2(7) = codigo
                    array_datos_m2(8) = descripcion
                    array_datos_m2(9) = num_part
                    array_datos_m2(10) = num_est
                    array_datos_m2(11) = estado
                    array_datos_m2(12) = procedimiento
                    array_datos_m2(13) = receptor
                    array_datos_m2(14) = linea
                    array_datos_m2(15) = ultimoIdAgregado

                    ' The POST runs on its own thread so a slow or unreachable external address
                    ' does not hold up the caller; each thread reads the array it was started
                    ' with.
                    thread_app_ext = New Threading.Thread(AddressOf send_url_app_ext_m2)
                    thread_app_ext.Start(array_datos_m2)
                Catch ex As Exception
                    Err.Clear()
                End Try
            End If

            ' Closing conex_s does not affect the thread, which works only with dbs.
            If Not conex_s Is Nothing Then
                If conex_s.State > 0 Then
                    conex_s.Close()
                End If
                conex_s = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Thread entry for temp_dat_id. It unpacks the array by position and, when app_ext_web_tipo
    ''' has a row for the account and event type, records the event through registro_notify_m2 and
    ''' posts all fields as a form to the address in the first app_ext_web row. Errors go to the
    ''' event log and errors_log; nothing reaches the caller.
    ''' </summary>
    Private Sub send_url_app_ext_m2(array_datos_m2 As Object)
        Dim host_fecha As String = array_datos_m2(0)
        Dim host_hora As String = array_datos_m2(1)
        Dim cuenta As String = array_datos_m2(2)
        Dim nom_cuenta As String = array_datos_m2(3)
        Dim particion As String = array_datos_m2(4)
        Dim tipo As String = array_datos_m2(5)
        Dim prioridad As String = array_datos_m2(6)
        Dim codigo As String = array_datos_m2(7)
        Dim descripcion As String = array_datos_m2(8)
        Dim num_part As String = array_datos_m2(9)
        Dim num_est As String = array_datos_m2(10)
        Dim estado As String = array_datos_m2(11)
        Dim procedimiento As String = array_datos_m2(12)
        Dim receptor As String = array_datos_m2(13)
        Dim linea As String = array_datos_m2(14)
        ' indice carries the id from LAST_INSERT_ID and is sent as the "indice" form field.
        Dim indice As Double = array_datos_m2(15)
        Try
            Try
                Dim rst_valida As New ADODB.Recordset
                rst_valida.Open("select * from app_ext_web_tipo where cuenta = '" & sql_txt(cuenta) & "' and tipo = '" & sql_txt(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' Events whose account and type have no app_ext_web_tipo row are neither recorded
                ' in hst_noty nor posted.
                If Not rst_valida.EOF Then
                    ' The ninth element is Nothing; registro_notify_m2 reads only the first eight.
                    registro_notify_m2(New String() {cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, Nothing})
                    Try
                        Try
                            ' These ServicePointManager settings are process-wide, so they apply
                            ' to every later web request in the service, not just this one.
                            System.Net.ServicePointManager.Expect100Continue = True
                            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

                            Dim client As New System.Net.WebClient

                            Dim rst_config As ADODB.Recordset
                            ' UploadValues sends these pairs as an
                            ' application/x-www-form-urlencoded POST body; indice is converted
                            ' from Double to text when added.
                            Dim postData As Specialized.NameValueCollection = New Specialized.NameValueCollection

                            postData.Add("fecha", host_fecha)
                            postData.Add("hora", host_hora)
                            postData.Add("cuenta", cuenta)
                            postData.Add("nom_cuenta", nom_cuenta)
                            postData.Add("particion", particion)
                            postData.Add("tipo", tipo)
                            postData.Add("prioridad", prioridad)
                            postData.Add("codigo", codigo)
                            postData.Add("descripcion", descripcion)
                            postData.Add("num_part", num_part)
                            postData.Add("estacion", num_est)
                            postData.Add("estado", estado)
                            postData.Add("procedimiento", procedimiento)
                            postData.Add("receptor", receptor)
                            postData.Add("linea", linea)
                            postData.Add("indice", indice)

                            rst_config = New ADODB.Recordset
                            rst_config.Open("select * from app_ext_web", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                            ' Only the first app_ext_web row counts: the post is sent when address
                            ' is non-empty and enable converts to True through CBool, so "True" or
                            ' a nonzero number enables it.
                            If Not rst_config.EOF Then
                                If Not IsDBNull(rst_config.Fields("address").Value) Then
                                    If Not IsDBNull(rst_config.Fields("enable").Value) Then
                                        If Not rst_config.Fields("address").Value.ToString = "" Then
                                            If CBool(rst_config.Fields("enable").Value.ToString) Then
                                                Dim responseBytes As Byte() = client.UploadValues(rst_config.Fields("address").Value.ToString, "POST", postData)
                                                Dim responseBody As String = New Text.UTF8Encoding().GetString(responseBytes)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            rst_config.Close()
                            rst_config = Nothing
                        Catch ex As Exception
                            Err.Clear()
                            eventlog_control.WriteEntry("Servicio Control - Reenvio App Ext _m2")
                            errors_log(ex.Message, "Servicio Control - Reenvio App Ext _m2")
                            Err.Clear()
                        End Try
                    Finally

                    End Try
                End If
                rst_valida.Close()
                rst_valida = Nothing
            Catch ex As Exception
                Err.Clear()
                eventlog_control.WriteEntry("Servicio Control - Reenvio App Ext _m2.1")
                errors_log(ex.Message, "Servicio Control - Reenvio App Ext _m2.1")
            End Try
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' mensaje_m2 must hold at least eight strings in the order read below. Database noty_tellatra
    ''' and table hst_noty are created on first use. Date and time come from fecha_mon and hora_mon,
    ''' written as they stand.
    ''' </summary>
    Public Sub registro_notify_m2(ByVal mensaje_m2)
        ' The parameter is untyped, so these reads are late-bound; they run before the Try, so an
        ' array shorter than eight items throws to the caller.
        Dim cuenta As String = mensaje_m2(0)
        Dim nom_cuenta As String = mensaje_m2(1)
        Dim particion As String = mensaje_m2(2)
        Dim tipo As String = mensaje_m2(3)
        Dim prioridad As String = mensaje_m2(4)
        Dim codigo As String = mensaje_m2(5)
        Dim descripcion As String = mensaje_m2(6)
        Dim num_part As String = mensaje_m2(7)
        Dim rst_valida As New ADODB.Recordset
        Dim baseDat As New ADODB.Connection

        Try
            ' schemata lives in information_schema, base_ver's database; finding the notification
            ' database there decides between a direct insert and creating database and table
            ' first.
            rst_valida.Open("select schema_name from schemata WHERE schema_name = 'noty_tellatra'", base_ver)
            If Not rst_valida.EOF Then
                If carga_db(baseDat, "noty_tellatra") = True Then
                    baseDat.Execute("insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES('" & fecha_mon & "','" & hora_mon & "','" & sql_txt(cuenta) & "','" & sql_txt(nom_cuenta) & "','" & sql_txt(particion) & "','" & sql_txt(tipo) & "','" & sql_txt(prioridad) & "','" & sql_txt(codigo) & "','" & sql_txt(descripcion) & "','" & sql_txt(num_part) & "')")
                End If
            Else
                ' First use: creates the database, opens it, creates hst_noty with IF NOT EXISTS,
                ' then inserts. If crear_basdat or carga_db fails, the event is dropped here,
                ' though those helpers log their own errors.
                If (crear_basdat(base_ver, "noty_tellatra") = True) Then
                    If (carga_db(baseDat, "noty_tellatra") = True) Then
                        baseDat.Execute("CREATE TABLE If Not exists hst_noty (fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,cuenta_mst  VARCHAR(25)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(100)  NULL,tipo  VARCHAR(100)  NULL,prioridad  VARCHAR(25)  NULL,codigo  VARCHAR(100)  NULL,descripcion  text  NULL,num_part  VARCHAR(25)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                        baseDat.Execute("insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES('" & fecha_mon & "','" & hora_mon & "','" & sql_txt(cuenta) & "','" & sql_txt(nom_cuenta) & "','" & sql_txt(particion) & "','" & sql_txt(tipo) & "','" & sql_txt(prioridad) & "','" & sql_txt(codigo) & "','" & sql_txt(descripcion) & "','" & sql_txt(num_part) & "')")
                    End If
                End If
            End If
            If Not rst_valida Is Nothing Then
                If rst_valida.State > 0 Then
                    rst_valida.Close()
                End If
                rst_valida = Nothing
            End If

            If Not baseDat Is Nothing Then
                If baseDat.State > 0 Then
                    baseDat.Close()
                End If
                baseDat = Nothing
            End If
        Catch ex As Exception
            If Not rst_valida Is Nothing Then
                If rst_valida.State > 0 Then
                    rst_valida.Close()
                End If
                rst_valida = Nothing
            End If

            If Not baseDat Is Nothing Then
                If baseDat.State > 0 Then
                    baseDat.Close()
                End If
                baseDat = Nothing
            End If

            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Removes spaces only: "12 34 " becomes "1234". Other whitespace such as tabs stays.
    ''' </summary>
    Private Function val_cuenta(ByVal cuenta As String) As String
        Dim tam_cuenta As Integer
        Dim car_cuenta As String
        Dim car_host_cta As String = ""
        Dim i As Integer
        tam_cuenta = Len(cuenta)
        For i = 1 To tam_cuenta
            car_cuenta = Mid(cuenta, i, 1)
            If car_cuenta <> " " Then
                car_host_cta = car_host_cta & car_cuenta
            End If
        Next
        val_cuenta = car_host_cta
    End Function

    ''' <summary>
    ''' Builds the MySQL identifier of an account's history table, doubling any backtick so the name
    ''' cannot end the quoting early: account "1234" gives `t_1234historia`.
    ''' </summary>
    Private Function tabla_historia(ByVal cuenta As String) As String
        Return "`t_" & Replace(cuenta, "`", "``") & "historia`"
    End Function

    ''' <summary>
    ''' Reorders a dd/MM/yyyy string into yyyy-MM-dd under the invariant culture; any other layout
    ''' throws FormatException.
    ''' </summary>
    Private Function fecha_format(ByVal fecha As String) As String
        fecha_format = Date.ParseExact(fecha, "dd/MM/yyyy", CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Appends one event to the account's own history table in database hst_Tellatra. The database
    ''' and table are created on first use.
    ''' </summary>
    Public Function hist_dat(ByVal cuenta As String, num_part As String, codigo As String, tipo As String, prioridad As Integer, descripcion As String, nom_cuenta As String, particion As String, hora_d As Date, fecha_d As Date, comentario As String, receptor As String, linea As String, Optional reintento As Boolean = False) As Boolean
        Dim hist_fecha As String
        ' fecha_d is formatted and reparsed to reach yyyy-MM-dd. This runs before the Try, so a
        ' failure here reaches the caller and skips the retry.
        hist_fecha = fecha_format(Format(fecha_d, "dd/MM/yyyy"))
        Dim hist_hora As String
        hist_hora = Format(hora_d, "HH:mm:ss")
        Dim baseDat As New ADODB.Connection
        Try
            ' Spaces are removed before the account is used for the table name, the cliente lookup
            ' and the cuenta_mst column, so "12 34" and "1234" share one table.
            cuenta = val_cuenta(cuenta)
            Dim tabla As String = tabla_historia(cuenta)
            Dim base_data As String

            Dim rst_valida As ADODB.Recordset
            base_data = "hst_Tellatra"

            ' Repeats until one pass through the schema check finishes without an exception. A
            ' failure closes base_ver and reopens it with base_datver before the next pass, so
            ' while the server stays unreachable the loop keeps trying. carga_db reports failure
            ' as False rather than throwing, so a failed open also ends the loop and surfaces
            ' later when baseDat is used.
            While (1)
                rst_valida = New ADODB.Recordset
                Try
                    rst_valida.Open("select schema_name from schemata WHERE schema_name = '" & base_data & "'", base_ver)
                    If rst_valida.EOF Then
                        ' Missing database: create it, then open baseDat on it; the table itself
                        ' is created further down in either case.
                        If (crear_basdat(base_ver, base_data) = True) Then
                            If (carga_db(baseDat, base_data) = True) Then
                            End If
                        End If
                    Else
                        If carga_db(baseDat, base_data) Then

                        End If
                    End If
                    rst_valida.Close()
                    rst_valida = Nothing
                    Exit While
                Catch ex As Exception
                    If Not rst_valida Is Nothing Then
                        If rst_valida.State > 0 Then
                            rst_valida.Close()
                        Else
                            rst_valida = Nothing
                        End If
                    End If

                    Err.Clear()

                    If Not base_ver Is Nothing Then
                        If base_ver.State > 0 Then
                            base_ver.Close()
                        Else
                            base_ver = Nothing
                        End If
                    End If

                    base_datver()
                End Try
            End While
            Dim hist_comen As String
            hist_comen = ""
            Dim cla_his As String
            cla_his = ""
            ' The same language-dependent label fills both the opr and clacificar columns.
            If idioma = "English" Then
                hist_comen = "Automatic Control System"
                cla_his = hist_comen
            Else
                hist_comen = "Control Automático del Sistema"
                cla_his = hist_comen
            End If
            ' Creates the account's table on first use with every current column; IF NOT EXISTS
            ' makes the statement harmless on later calls.
            baseDat.Execute("CREATE TABLE if not exists " & tabla & " (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,fecha_organizacion  VARCHAR(25)  NULL,hora_organizacion  VARCHAR(25)  NULL,fecha_recepcion  VARCHAR(25)  NULL,hora_recepcion  VARCHAR(25)  NULL,fecha_despacho  VARCHAR(25)  NULL,hora_despacho  VARCHAR(25)  NULL,hora_apertura1  VARCHAR(25)  NULL,hora_apertura2  VARCHAR(25)  NULL,hora_cierre1  VARCHAR(25)  NULL,hora_cierre2  VARCHAR(25)  NULL,centro_costos  VARCHAR(25)  NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  text  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,clacificar  VARCHAR(255)  NULL, opr  VARCHAR(255)  NULL, id serial)")

            ' Tables created with fewer columns are brought up to date by adding each column on
            ' its own; MySQL rejects a column that already exists, and that error is cleared so
            ' the next ALTER still runs. The order of these blocks does not matter.
            Try
                baseDat.Execute("alter table " & tabla & " add clacificar varchar(255) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                baseDat.Execute("alter table " & tabla & " add fecha_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                baseDat.Execute("alter table " & tabla & " add hora_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                baseDat.Execute("alter table " & tabla & " add fecha_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                baseDat.Execute("alter table " & tabla & " add hora_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                baseDat.Execute("alter table " & tabla & " add hora_apertura1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                baseDat.Execute("alter table " & tabla & " add hora_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                baseDat.Execute("alter table " & tabla & " add fecha_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                baseDat.Execute("alter table " & tabla & " add hora_apertura2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                baseDat.Execute("alter table " & tabla & " add hora_cierre1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                baseDat.Execute("alter table " & tabla & " add hora_cierre2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                baseDat.Execute("alter table " & tabla & " add centro_costos varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try

            Dim rst_historia As ADODB.Recordset
            rst_historia = New ADODB.Recordset
            Dim centro_costo As String = ""

            ' centro_costos comes from cliente.cent_cost for the account and stays empty when no
            ' cliente row exists or the value is null.
            rst_historia.Open("select cuenta,cent_cost from cliente where cuenta = '" & sql_txt(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rst_historia.EOF Then
                centro_costo = rst_historia.Fields("cent_cost").Value.ToString
            End If
            rst_historia.Close()
            rst_historia = Nothing

            ' fecha and hora hold the event's date and time, also copied into the organizacion and
            ' recepcion columns; hora_d, fecha_d and the despacho columns take hora_mon and
            ' fecha_mon; prioridad is written as its number.
            baseDat.Execute("insert into " & tabla & " (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar,fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) VALUES ('" & sql_txt(cuenta) & "','" & hist_fecha & "','" & prioridad & "','" & hist_hora & "','" & sql_txt(nom_cuenta) & "','" & sql_txt(particion) & "','" & sql_txt(tipo) & "','" & sql_txt(codigo) & "','" & sql_txt(descripcion) & "','" & sql_txt(num_part) & "','" & hora_mon & "','" & fecha_mon & "','" & sql_txt(comentario) & "','" & hist_comen & "','" & sql_txt(receptor) & "','" & sql_txt(linea) & "','" & cla_his & "','" & hist_fecha & "','" & hist_hora & "','" & hist_fecha & "','" & hist_hora & "','" & fecha_mon & "','" & hora_mon & "','" & sql_txt(centro_costo) & "')", , ADODB.CommandTypeEnum.adCmdText)

            baseDat.Close()
            baseDat = Nothing
        Catch ex As Exception
            ' baseDat is closed first so the retry opens a fresh connection instead of reusing
            ' this one.
            If baseDat.State > 0 Then
                baseDat.Close()
                baseDat = Nothing
            End If

            ' A first failure passes the same arguments to re_hist_dat, which calls hist_dat
            ' once more before this error is logged; a failed retry is only logged.
            If Not reintento Then re_hist_dat(cuenta, num_part, codigo, tipo, prioridad, descripcion, nom_cuenta, particion, hora_d, fecha_d, comentario, receptor, linea)
            errors_log(ex.Message, "Servicio Control - Module1 - hist_dat")

            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Calls hist_dat with unchanged arguments as its one retry. hist_dat calls this from its own
    ''' Catch, so a failed insert triggers one more complete attempt.
    ''' </summary>
    Private Sub re_hist_dat(ByVal cuenta As String, num_part As String, codigo As String, tipo As String, prioridad As Integer, descripcion As String, nom_cuenta As String, particion As String, hora_d As Date, fecha_d As Date, comentario As String, receptor As String, linea As String)
        hist_dat(cuenta, num_part, codigo, tipo, prioridad, descripcion, nom_cuenta, particion, hora_d, fecha_d, comentario, receptor, linea, True)
    End Sub

    ''' <summary>
    ''' Queues notifications for one event: per-account mail, SMS and messaging recipients first,
    ''' then the same three channels for each group the account belongs to. A recipient gets a row
    ''' only when a matching _tipo row links its id to the event type. turno is written into each
    ''' queue's descripcion column. Any error stops the remaining stages, so rows queued before it
    ''' stay while later recipients get nothing; the error is logged.
    ''' </summary>
    Public Function verifica_group_sms_mail_notify(ByVal cuenta As String, nom_cuenta As String, particion As String, tipo As String, prioridad As String, codigo As String, turno As String, num_part As String, us_zn As String) As Boolean
        Try
            Dim host_url As String = ""
            Dim rst_cliente As New ADODB.Recordset
            ' host_url stays empty unless the client row has a maps_google value; every queued row
            ' carries it in url.
            rst_cliente.Open("select cuenta,nombre,maps_google from cliente where cuenta = '" & sql_txt(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rst_cliente.EOF Then
                If Not IsDBNull(rst_cliente.Fields("maps_google").Value) Then
                    If Not rst_cliente.Fields("maps_google").Value.ToString = "" Then
                        Dim maps As String = borra_space(rst_cliente.Fields("maps_google").Value.ToString)
                        ' borra_space turns spaces into "+", and EscapeDataString then
                        ' percent-encodes those plus signs along with other reserved characters
                        ' before they are appended to the maps query URL.
                        host_url = "https://www.google.com/maps?q=" & Uri.EscapeDataString(maps).ToString
                    End If
                End If
            End If
            rst_cliente.Close()
            rst_cliente = Nothing

            Dim rst_mail_conf As New ADODB.Recordset
            rst_mail_conf.Open("select * from correos_conf where cuenta = '" & sql_txt(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' Each correos_conf row is a recipient; its id must appear as id_mail in correos_tipo
            ' with the same account and event type for a mail row to be queued.
            While Not rst_mail_conf.EOF
                Dim rst_mail_tipo As New ADODB.Recordset
                rst_mail_tipo.Open("select * from correos_tipo where cuenta = '" & sql_txt(cuenta) & "' and id_mail = '" & rst_mail_conf.Fields("id").Value.ToString & "' and tipo = '" & sql_txt(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rst_mail_tipo.EOF Then
                    dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & sql_txt(cuenta) & "','" & sql_txt(nom_cuenta) & "','" & sql_txt(particion) & "','" & sql_txt(tipo) & "','" & sql_txt(prioridad) & "','" & sql_txt(codigo) & "','" & sql_txt(turno) & "','" & sql_txt(num_part) & "','" & sql_txt(host_url) & "','" & sql_txt(rst_mail_conf.Fields("mail").Value.ToString) & "','" & Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy") & "','" & Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss") & "')", , ADODB.CommandTypeEnum.adCmdText)
                End If

                rst_mail_tipo.Close()
                ' rst_mail_tipo is closed on each pass because a new recordset is opened for every
                ' recipient.
                rst_mail_conf.MoveNext()
            End While

            rst_mail_conf.Close()
            rst_mail_conf = Nothing

            Dim rst_sms_msj_conf As New ADODB.Recordset
            rst_sms_msj_conf.Open("select * from sms_msj_conf where cuenta = '" & sql_txt(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While Not rst_sms_msj_conf.EOF
                Dim rst_sms_msj_tipo As New ADODB.Recordset
                rst_sms_msj_tipo.Open("select * from sms_msj_tipo where cuenta = '" & sql_txt(cuenta) & "' and id_sms = '" & rst_sms_msj_conf.Fields("id").Value.ToString & "' and tipo = '" & sql_txt(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rst_sms_msj_tipo.EOF Then
                    ' num_sms and puerto come from the recipient row; sms_msj then applies its own
                    ' port checks before writing anything.
                    sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, turno, num_part, rst_sms_msj_conf.Fields("num_sms").Value.ToString, rst_sms_msj_conf.Fields("puerto").Value.ToString, host_url)
                End If

                rst_sms_msj_tipo.Close()
                rst_sms_msj_conf.MoveNext()
            End While

            rst_sms_msj_conf.Close()
            rst_sms_msj_conf = Nothing

            Dim rst_sms_whatsap_conf As New ADODB.Recordset
            rst_sms_whatsap_conf.Open("select * from whats_msj_conf where cuenta = '" & sql_txt(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While Not rst_sms_whatsap_conf.EOF
                ' service is reset for each recipient; when both flags are "True", the Whatsapp
                ' check runs second and wins, and with neither it stays empty.
                Dim service As String = ""
                If Not IsDBNull(rst_sms_whatsap_conf.Fields("send_telegram").Value) Then
                    If Not rst_sms_whatsap_conf.Fields("send_telegram").Value.ToString = "" Then
                        If rst_sms_whatsap_conf.Fields("send_telegram").Value.ToString = "True" Then
                            service = "Telegram"
                        End If
                    End If
                End If

                If Not IsDBNull(rst_sms_whatsap_conf.Fields("send_whatsapp").Value) Then
                    If Not rst_sms_whatsap_conf.Fields("send_whatsapp").Value.ToString = "" Then
                        If rst_sms_whatsap_conf.Fields("send_whatsapp").Value.ToString = "True" Then
                            service = "Whatsapp"
                        End If
                    End If

                End If

                Dim rst_sms_whatsap_tipo As New ADODB.Recordset
                rst_sms_whatsap_tipo.Open("select * from whats_msj_tipo where cuenta = '" & sql_txt(cuenta) & "' and id_sms = '" & rst_sms_whatsap_conf.Fields("id").Value.ToString & "' and tipo = '" & sql_txt(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rst_sms_whatsap_tipo.EOF Then
                    ' The messaging row stores the recipient's num_sms in num_sms1 and the chosen
                    ' service name, which may be empty.
                    dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_txt(cuenta) & "','" & sql_txt(nom_cuenta) & "','" & sql_txt(particion) & "','" & sql_txt(tipo) & "','" & sql_txt(prioridad) & "','" & sql_txt(codigo) & "','" & sql_txt(turno) & "','" & sql_txt(num_part) & "','" & sql_txt(host_url) & "','" & Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy") & "','" & Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss") & "','" & sql_txt(rst_sms_whatsap_conf.Fields("num_sms").Value.ToString) & "','" & service & "')", , ADODB.CommandTypeEnum.adCmdText)
                End If

                rst_sms_whatsap_tipo.Close()
                rst_sms_whatsap_conf.MoveNext()
            End While

            rst_sms_whatsap_conf.Close()
            rst_sms_whatsap_conf = Nothing

            Dim rst_group_notify As New ADODB.Recordset
            ' Joins grupos1 to grupos to list the account's groups; each group's nombre keys the
            ' group configuration and _tipo tables below.
            rst_group_notify.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & sql_txt(cuenta) & "' and grupos1.id_grupo =  grupos.id", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While Not rst_group_notify.EOF
                Dim rst_group_notify_mail As New ADODB.Recordset
                rst_group_notify_mail.Open("select * from correos_group_conf where grupo = '" & sql_txt(rst_group_notify.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                While Not rst_group_notify_mail.EOF
                    Dim rst_group_notify_mail_tipo As New ADODB.Recordset
                    rst_group_notify_mail_tipo.Open("select * from correos_group_tipo where grupo = '" & sql_txt(rst_group_notify.Fields("nombre").Value.ToString) & "' and id_mail = '" & rst_group_notify_mail.Fields("id").Value.ToString & "' and tipo = '" & sql_txt(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst_group_notify_mail_tipo.EOF Then
                        ' Group mail rows use the same correos table and columns as account mail
                        ' rows; the group name itself is not stored.
                        dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & sql_txt(cuenta) & "','" & sql_txt(nom_cuenta) & "','" & sql_txt(particion) & "','" & sql_txt(tipo) & "','" & sql_txt(prioridad) & "','" & sql_txt(codigo) & "','" & sql_txt(turno) & "','" & sql_txt(num_part) & "','" & sql_txt(host_url) & "','" & sql_txt(rst_group_notify_mail.Fields("mail").Value.ToString) & "','" & Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy") & "','" & Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss") & "')", , ADODB.CommandTypeEnum.adCmdText)
                    End If

                    rst_group_notify_mail_tipo.Close()
                    rst_group_notify_mail.MoveNext()
                End While
                rst_group_notify_mail.Close()
                rst_group_notify_mail = Nothing

                Dim rst_group_sms_msj As New ADODB.Recordset
                rst_group_sms_msj.Open("select * from sms_msj_group_conf where grupo = '" & sql_txt(rst_group_notify.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                While Not rst_group_sms_msj.EOF
                    Dim rst_group_sms_msj_tipo As New ADODB.Recordset
                    rst_group_sms_msj_tipo.Open("select * from sms_msj_group_tipo where grupo = '" & sql_txt(rst_group_notify.Fields("nombre").Value.ToString) & "' and id_sms = '" & rst_group_sms_msj.Fields("id").Value.ToString & "' and tipo = '" & sql_txt(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst_group_sms_msj_tipo.EOF Then
                        sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, turno, num_part, rst_group_sms_msj.Fields("num_sms").Value.ToString, rst_group_sms_msj.Fields("puerto").Value.ToString, host_url)
                    End If

                    rst_group_sms_msj_tipo.Close()
                    rst_group_sms_msj.MoveNext()
                End While
                rst_group_sms_msj.Close()
                rst_group_sms_msj = Nothing

                Dim rst_group_sms_whatsap As New ADODB.Recordset
                rst_group_sms_whatsap.Open("select * from whats_msj_group_conf where grupo = '" & sql_txt(rst_group_notify.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                While Not rst_group_sms_whatsap.EOF
                    Dim service As String = ""
                    If Not IsDBNull(rst_group_sms_whatsap.Fields("send_telegram").Value) Then
                        If Not rst_group_sms_whatsap.Fields("send_telegram").Value.ToString = "" Then
                            If rst_group_sms_whatsap.Fields("send_telegram").Value.ToString = "True" Then
                                service = "Telegram"
                            End If
                        End If
                    End If

                    If Not IsDBNull(rst_group_sms_whatsap.Fields("send_whatsapp").Value) Then
                        If Not rst_group_sms_whatsap.Fields("send_whatsapp").Value.ToString = "" Then
                            If rst_group_sms_whatsap.Fields("send_whatsapp").Value.ToString = "True" Then
                                service = "Whatsapp"
                            End If
                        End If
                    End If

                    Dim rst_group_sms_whatsap_tipo As New ADODB.Recordset
                    rst_group_sms_whatsap_tipo.Open("select * from whats_msj_group_tipo where grupo = '" & sql_txt(rst_group_notify.Fields("nombre").Value.ToString) & "' and id_sms = '" & rst_group_sms_whatsap.Fields("id").Value.ToString & "' and tipo = '" & sql_txt(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst_group_sms_whatsap_tipo.EOF Then
                        dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_txt(cuenta) & "','" & sql_txt(nom_cuenta) & "','" & sql_txt(particion) & "','" & sql_txt(tipo) & "','" & sql_txt(prioridad) & "','" & sql_txt(codigo) & "','" & sql_txt(turno) & "','" & sql_txt(num_part) & "','" & sql_txt(host_url) & "','" & Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy") & "','" & Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss") & "','" & sql_txt(rst_group_sms_whatsap.Fields("num_sms").Value.ToString) & "','" & service & "')", , ADODB.CommandTypeEnum.adCmdText)
                    End If

                    rst_group_sms_whatsap_tipo.Close()
                    rst_group_sms_whatsap.MoveNext()
                End While
                rst_group_sms_whatsap.Close()
                rst_group_sms_whatsap = Nothing

                rst_group_notify.MoveNext()
            End While
            rst_group_notify.Close()
            rst_group_notify = Nothing
        Catch ex As Exception
            errors_log(ex.Message, "Servicio Control - Module1 - verifica_group_sms_mail_notify")
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Subtracts two time strings through DateTime.TryParse, which places a bare time on today's
    ''' date: "18:30" minus "08:00" gives "10:30:00". A value that fails to parse stays
    ''' DateTime.MinValue, so the difference spans many years instead of hours. The Catch path
    ''' repeats with midnight as the second operand.
    ''' </summary>
    Function RestarHoras(ByVal h1 As String, ByVal h2 As String) As String
        Try
            Dim horaTerminaTemp As DateTime
            Dim horaEntraTemp As DateTime

            DateTime.TryParse(h1, horaTerminaTemp)
            DateTime.TryParse(h2, horaEntraTemp)

            Return (horaTerminaTemp - horaEntraTemp).ToString
        Catch ex As Exception
            Err.Clear()

            Dim horaTerminaTemp As DateTime
            Dim horaEntraTemp As DateTime

            DateTime.TryParse(h1, horaTerminaTemp)
            DateTime.TryParse("00:00:00", horaEntraTemp)

            Return (horaTerminaTemp - horaEntraTemp).ToString
        End Try
    End Function

    ''' <summary>
    ''' Drops the characters " &amp; / \ { } [ ] | and keeps everything else in order: a\b/c becomes
    ''' abc. errors_log passes messages through it before sql_txt.
    ''' </summary>
    Public Function valida_textbox(ByVal text As String)
        Dim i As Integer
        Dim Tam_text As Integer
        valida_textbox = ""
        Tam_text = Len(text)

        For i = 1 To Tam_text
            If Mid(text, i, 1) <> """" Then
                If Mid(text, i, 1) <> "&" Then
                    If Mid(text, i, 1) <> "/" Then
                        If Mid(text, i, 1) <> "\" Then
                            If Mid(text, i, 1) <> "{" Then
                                If Mid(text, i, 1) <> "}" Then
                                    If Mid(text, i, 1) <> "[" Then
                                        If Mid(text, i, 1) <> "]" Then
                                            If Mid(text, i, 1) <> "|" Then
                                                valida_textbox = valida_textbox & Mid(text, i, 1)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next i
    End Function

    ''' <summary>
    ''' Appends one row to errors_hst in a database named errors_log, creating database and table on
    ''' first use through base_ver. The message is filtered by valida_textbox and quoted by sql_txt.
    ''' Any failure, including an unopened base_ver, is cleared without a trace, since there is
    ''' nowhere left to record it.
    ''' </summary>
    Public Function errors_log(ByVal msg_error As String, ByVal campo_err As String) As Boolean
        Dim base_dat As New ADODB.Connection
        Dim rst_errors As New ADODB.Recordset

        Try
            rst_errors.Open("select schema_name from schemata WHERE schema_name = 'errors_log'", base_ver)
            If Not rst_errors.EOF Then
                If carga_db(base_dat, "errors_log") = True Then
                    base_dat.Execute("insert into errors_hst (fecha,hora,mensaje,evento) values ('" & Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy") & "','" & Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss") & "','" & sql_txt(valida_textbox(msg_error)) & "','" & sql_txt(campo_err) & "')")
                End If
            Else
                If (crear_basdat(base_ver, "errors_log") = True) Then
                    If (carga_db(base_dat, "errors_log") = True) Then
                        base_dat.Execute("CREATE TABLE if not exists errors_hst (fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL,mensaje  text  NULL,evento  VARCHAR(255)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                        base_dat.Execute("insert into errors_hst (fecha,hora,mensaje,evento) values ('" & Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy") & "','" & Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss") & "','" & sql_txt(valida_textbox(msg_error)) & "','" & sql_txt(campo_err) & "')")
                    End If
                End If
            End If

            If Not rst_errors Is Nothing Then
                If rst_errors.State > 0 Then
                    rst_errors.Close()
                End If
                rst_errors = Nothing
            End If

            If Not base_dat Is Nothing Then
                If base_dat.State > 0 Then
                    base_dat.Close()
                End If
                base_dat = Nothing
            End If
        Catch ex As Exception
            If Not rst_errors Is Nothing Then
                If rst_errors.State > 0 Then
                    rst_errors.Close()
                End If
                rst_errors = Nothing
            End If

            If Not base_dat Is Nothing Then
                If base_dat.State > 0 Then
                    base_dat.Close()
                End If
                base_dat = Nothing
            End If

            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Reports whether the local MySQL Windows service is running, trying the service name MYSQL
    ''' and then MYSQL8. When MYSQL exists its status alone decides, and MYSQL8 is never checked. No
    ''' match or any error gives False.
    ''' </summary>
    Public Function valida_service() As Boolean
        Try
            If valida_isservices("MYSQL") Then
                Using control As New ServiceController("mysql")

                    If Not control.Status.Equals(ServiceProcess.ServiceControllerStatus.Running) Then
                        Return False
                    Else
                        Return True
                    End If
                End Using
            ElseIf valida_isservices("MYSQL8") Then
                Using control As New ServiceController("mysql8")

                    If control.Status.Equals(ServiceProcess.ServiceControllerStatus.Running) Then
                        Return True
                    End If
                End Using
            End If

            Return False
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Compares each installed service name in upper case with servicio, so servicio must be given
    ''' in upper case. The loop returns True on the first match; when nothing matches, the function
    ''' ends without a Return and yields False.
    ''' </summary>
    Private Function valida_isservices(ByVal servicio As String) As Boolean
        Try
            Dim myservice As ServiceController() =
            ServiceController.GetServices()
            For Each srv As ServiceController In myservice
                If StrConv(srv.ServiceName, VbStrConv.Uppercase) = servicio Then
                    Return True
                End If
            Next
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
    End Function

End Module

' Holds the program's shared database state and helpers for event history, audit, error logging
' and report data, with the database work running on a MySQL server through ADODB and the MySQL
' ODBC driver. server_rst supplies host, port, user and password; base_datver uses them to open
' base_ver on information_schema, and carga_db opens any named schema with the same settings. The
' history, audit, error-log and app-schema writers look their schema up through base_ver, create
' it when it is missing, open a private connection, create tables or columns as needed, then
' insert through comando_sql's positional parameters. hist_dat hands rows it can't store to
' re_hist_dat or re_hist_dat_id. The remaining functions filter characters out of text, convert
' time strings, copy a report file and find open forms or list rows.
Imports System.Data.OleDb
Imports System.Management
Imports System.Text
Imports System.Net.Dns
Imports System.Threading
Imports Microsoft.Win32

''' <summary>
''' Because this is a Module, each field below is a single process-wide instance shared by every
''' form and thread that uses it. Reopening or replacing base_ver, dbs or a numbered recordset
''' therefore changes it for all callers at once.
''' </summary>
Module Module1
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" _
       (ByVal hwnd As Long, ByVal wMsg As Long, _
       ByVal wParam As Long, ByVal lParam As Long) As Long

    Public Declare Sub Sleep Lib "kernel32" _
   (ByVal dwMilliseconds As Long)
    Public total_evt As ADODB.Recordset
    Public idioma As String = "" 'esta variable es para guardar el idioma predeterminado y en 
    Public threas_hist_dat As Thread
    Public thread_app_ext As Thread
    Private thead_hist_id As Thread
    Public host_est As String = "" 'esta variable guarda el nombre del host
    ''' <summary>
    ''' base_datver and carga_db read campo_srv, campo_port, campo_usr and campo_psw from the
    ''' current row of this recordset. It must be open and positioned on a row before any connection
    ''' is built; on EOF those field reads throw inside their Try blocks.
    ''' </summary>
    Public server_rst As New ADODB.Recordset
    Public replica As Boolean = False
    Public telefono As Boolean = False
    Public filtrar_evento As String = ""
    Public filtrar_clacificar As String = ""
    Public omitir_evento As String = ""
    ''' <summary>
    ''' This is the main connection. database(), Horario_dia, temp_dat, cuenta_deshabilitada, the
    ''' web forwarder and hist_dat's cost-centre lookup all query it. None of the methods here open
    ''' it, so it must already be open when any of them runs.
    ''' </summary>
    Public dbs As ADODB.Connection
    Public serv_cn As ADODB.Connection
    Public rst_est As New ADODB.Recordset 'vario uso de recorde
    Public rst_recordatorio2 As New ADODB.Recordset 'vario uso de recorde
    Public DBS1, dbs_H, dbs_v, dbs_b, DBS_H1 As ADODB.Connection
    ''' <summary>
    ''' carga_errors_db replaces dbs_err and leaves it open when it succeeds. carga_db_app and
    ''' carga_db_whats replace dbs_app and end with it either unopened or set to Nothing.
    ''' </summary>
    Public dbs_err, dbs_app, dbs_vigilancia, dbs_mantenimiento, dbs_reg_equipos As ADODB.Connection

    'objetos rst
    Public rst1, rst4, rst5, rst6, rst7, rst9, rst10, rst12, rst13, rst18, rst19, rst20, rst21, rst22, rst23, rst50, rst53, rst54, rst55, rst56 As ADODB.Recordset
    ''' <summary>
    ''' The numbered recordsets are declared without New. database() gives each one a fresh object
    ''' and then opens only some of them.
    ''' </summary>
    Public rst57, rst58, rst59, rst60, rst62, rst63, rst64, rst65, rst66, rst67, rst69, rst70, rst71, rst72, rst73, rst74, rst75, rst76, rst77, rst78 As ADODB.Recordset
    Public rst80, rst81, rst82, rst83, rst84, rst85, rst86, rst87, rst88, rst89, rst96, rst97, rst99, rst108 As ADODB.Recordset
    ''' <summary>
    ''' These hold the current monitor time and date as text. hist_aud parses fecha_mon as
    ''' dd/MM/yyyy and hora_mon with Date.Parse. hist_dat stores both unchanged in the fecha_d,
    ''' hora_d and despacho columns.
    ''' </summary>
    Public hora_mon, fecha_mon As String
    Public bt_cancel As Integer
    Public sql As Integer
    Public del_mn As Integer
    ''' <summary>
    ''' This connection is opened on information_schema by base_datver. Every schema lookup and
    ''' every create database in this module runs through it, and hist_aud and hist_dat rebuild it
    ''' after a failed lookup.
    ''' </summary>
    Public base_ver As New ADODB.Connection
    Public caption_mdi As String
    Public nm_empresa As String = ""
    ''' <summary>
    ''' hist_dat writes this value into the opr column of every history row.
    ''' </summary>
    Public operador_trn As String
    ''' <summary>
    ''' send_url_app_ext_m0 sets this to True just before posting to the configured address. Nothing
    ''' in this module sets it back to False.
    ''' </summary>
    Public app_ext_bol As Boolean = False

    ''' <summary>
    ''' Builds a text command whose ? markers are filled in order by the ParamArray values. Each
    ''' value becomes an adVarWChar input parameter. The command is returned without being executed,
    ''' so callers either call Execute or pass it to Recordset.Open.
    ''' </summary>
    Private Function comando_sql(ByVal conexion As ADODB.Connection, ByVal texto As String, ByVal ParamArray valores() As Object) As ADODB.Command
        Dim comando As New ADODB.Command
        comando.ActiveConnection = conexion
        comando.CommandText = texto
        comando.CommandType = ADODB.CommandTypeEnum.adCmdText
        ' The order of valores must match the order of the ? markers, because the parameters are
        ' unnamed and ADO binds them by position.
        For Each valor As Object In valores
            Dim texto_valor As String = ""
            ' Nothing and DBNull both become the empty string. Any other value is sent as its
            ' ToString text, so numbers and dates reach the server as strings and the server does
            ' any conversion.
            If Not valor Is Nothing AndAlso Not IsDBNull(valor) Then
                texto_valor = valor.ToString
            End If
            ' The size is the text length but never below 1, so an empty value still gets a valid
            ' size. For example, the value 42 becomes "42" with size 2, and Nothing becomes ""
            ' with size 1.
            comando.Parameters.Append(comando.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, texto_valor.Length), texto_valor))
        Next
        ' Recordset.Open calls in this module pass this command with the connection argument left
        ' empty, because the command already carries its ActiveConnection.
        Return comando
    End Function
    ''' <summary>
    ''' Copies the text one character at a time, turning each backslash into a forward slash. For
    ''' example, C:\img\a.png becomes C:/img/a.png. With empty input the loop never runs and the
    ''' result is Nothing rather than an empty string.
    ''' </summary>
    Public Function valida_path(ByVal texto As String) As String
        Dim i As Integer
        Dim streing32 As String
        Dim streing23 As String
        For i = 1 To texto.Length
            streing32 = Mid(texto, i, 1)
            If streing32 = "\" Then
                streing32 = "/"
            End If
            streing23 = streing23 + streing32
        Next i
        Return streing23
    End Function
    ''' <summary>
    ''' Makes sure schema db_img exists, opens it, and copies the logo bytes of the first
    ''' enabled row into the report's logo_tellatra table. Returns False when no row is enabled
    ''' or anything fails. Returns True when a row exists, even if its logo is null and no row
    ''' was added.
    ''' </summary>
    Public Function carga_logo(myds As reportviewer) As Boolean
        Dim rstcfg_gen As New ADODB.Recordset
        Dim db_cn As New ADODB.Connection
        Dim dbsrecord_exist As New ADODB.Recordset
        Try
            Dim database As String = "db_img"
            Try
                ' The lookup runs on base_ver, whose default schema is information_schema, so here
                ' schemata is the server's list of schemas.
                dbsrecord_exist.Open("select schema_name from schemata WHERE schema_name = '" + database + "'", base_ver)  'si existe base de datos cargala                
                If dbsrecord_exist.EOF = True Then
                    ' crear_basdat only runs when the lookup found no schema. If the creation
                    ' fails, db_cn is never opened.
                    If crear_basdat(base_ver, database) Then
                        If carga_db(db_cn, database) Then
                        End If
                    End If
                Else
                    carga_db(db_cn, database)
                End If
            Catch ex As Exception
                ' A failure anywhere in the schema step is dropped here and the method carries on.
                ' If db_cn is still closed, the query below throws and the outer Catch returns
                ' False.
                Err.Clear()
            Finally
                dbsrecord_exist.Close()
                dbsrecord_exist = Nothing
            End Try
            ' The dataset must already define a table named logo_tellatra with a logo column.
            Dim logosis_dbtable As DataTable = myds.Tables("logo_tellatra")
            Dim row1 As DataRow
            ' enable is compared as the text 'True', so a row only counts when that column's text
            ' equals True.
            rstcfg_gen.Open("select * from logo_tellatra where enable = 'True'", db_cn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If Not rstcfg_gen.EOF Then
                If Not IsDBNull(rstcfg_gen("logo").Value) Then
                    ' DirectCast needs the column value to be a Byte array. Any other type throws,
                    ' and the outer Catch cleans up and returns False. The new row sets only the
                    ' logo column; all other columns keep their defaults.
                    Dim tmpBuffer As Byte() = DirectCast(rstcfg_gen("logo").Value, Byte())
                    row1 = logosis_dbtable.NewRow
                    row1("logo") = tmpBuffer
                    logosis_dbtable.Rows.Add(row1)
                End If
            Else
                ' When there is no enabled row, both objects are closed and released before False
                ' is returned, so nothing stays open on db_cn.
                If Not rstcfg_gen Is Nothing Then
                    If rstcfg_gen.State > 0 Then
                        rstcfg_gen.Close()
                    End If
                    rstcfg_gen = Nothing
                End If
                If Not db_cn Is Nothing Then
                    If db_cn.State > 0 Then
                        db_cn.Close()
                    End If
                    db_cn = Nothing
                End If
                Return False
            End If
            ' State above 0 means the object is not closed, so Close only runs on open objects.
            ' The same check guards both the recordset and the connection on every exit path.
            If Not rstcfg_gen Is Nothing Then
                If rstcfg_gen.State > 0 Then
                    rstcfg_gen.Close()
                End If
                rstcfg_gen = Nothing
            End If
            If Not db_cn Is Nothing Then
                If db_cn.State > 0 Then
                    db_cn.Close()
                End If
                db_cn = Nothing
            End If
            Return True
        Catch ex As Exception
            Err.Clear()
            ' Other failures land here as well, such as a missing table or a dataset with no
            ' logo_tellatra table, where NewRow on the Nothing table throws. The same cleanup runs
            ' and False is returned.
            If Not rstcfg_gen Is Nothing Then
                If rstcfg_gen.State > 0 Then
                    rstcfg_gen.Close()
                End If
                rstcfg_gen = Nothing
            End If
            If Not db_cn Is Nothing Then
                If db_cn.State > 0 Then
                    db_cn.Close()
                End If
                db_cn = Nothing
            End If
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Drops eleven characters, namely the double quote and &amp; / \ { } [ ] | &lt; &gt;, and
    ''' keeps every other character in its original order. For example, a&lt;b&gt;"c" becomes abc.
    ''' The return type is left as Object.
    ''' </summary>
    Public Function valida_textbox(ByVal text As String)
        Dim i As Integer
        Dim sting As String = ""
        ' Len of Nothing is 0, so Nothing or empty input returns the empty string.
        For i = 1 To Len(text)
            If Mid(text, i, 1) = """" Then
            ElseIf Mid(text, i, 1) = "&" Then
            ElseIf Mid(text, i, 1) = "/" Then
            ElseIf Mid(text, i, 1) = "\" Then
            ElseIf Mid(text, i, 1) = "{" Then
            ElseIf Mid(text, i, 1) = "}" Then
            ElseIf Mid(text, i, 1) = "[" Then
            ElseIf Mid(text, i, 1) = "]" Then
            ElseIf Mid(text, i, 1) = "|" Then
            ElseIf Mid(text, i, 1) = "<" Then
            ElseIf Mid(text, i, 1) = ">" Then
            Else
                sting = sting + Mid(text, i, 1)
            End If
        Next
        Return sting
    End Function
    ''' <summary>
    ''' Boolean.Parse accepts True or False in any letter case, with surrounding white space. Any
    ''' other text throws FormatException, and Nothing throws ArgumentNullException.
    ''' </summary>
    Public Function convierte_boolean(ByVal texto As String)
        Return Boolean.Parse(texto)
    End Function
    ''' <summary>
    ''' Removes only &lt; and &gt;, so 1&lt;2&gt;3 becomes 123 and quotes, slashes and brackets pass
    ''' through.
    ''' </summary>
    Public Function valida_textbox_excel(ByVal text As String)
        Dim i As Integer
        Dim sting As String = ""
        For i = 1 To Len(text)
            If Mid(text, i, 1) = "<" Then
            ElseIf Mid(text, i, 1) = ">" Then
            Else
                sting = sting + Mid(text, i, 1)
            End If
        Next
        Return sting
    End Function
    ''' <summary>
    ''' This is the reverse of valida_path: each forward slash becomes a backslash, so C:/img/a.png
    ''' becomes C:\img\a.png. Empty input again returns Nothing.
    ''' </summary>
    Public Function valida_path1(ByVal texto As String) As String
        Dim i As Integer
        Dim streing32 As String
        Dim streing23 As String
        For i = 1 To texto.Length
            streing32 = Mid(texto, i, 1)
            If streing32 = "/" Then
                streing32 = "\"
            End If
            streing23 = streing23 + streing32
        Next i
        Return streing23
    End Function

    Public Sub database()
        ' The first statement that fails jumps to L0. The error is cleared there, and every Open
        ' after the failing one is skipped without any sign to the caller.
        On Error GoTo L0

        ' These connections only get new, unopened objects here. Any of them that was open before
        ' is replaced without being closed.
        dbs_H = New ADODB.Connection
        dbs_b = New ADODB.Connection
        dbs_v = New ADODB.Connection
        DBS_H1 = New ADODB.Connection
        rst1 = New ADODB.Recordset
        rst4 = New ADODB.Recordset
        rst5 = New ADODB.Recordset
        rst6 = New ADODB.Recordset
        rst7 = New ADODB.Recordset
        rst9 = New ADODB.Recordset
        rst10 = New ADODB.Recordset
        rst12 = New ADODB.Recordset
        rst13 = New ADODB.Recordset
        rst18 = New ADODB.Recordset
        rst19 = New ADODB.Recordset
        rst20 = New ADODB.Recordset
        rst21 = New ADODB.Recordset
        rst22 = New ADODB.Recordset
        rst23 = New ADODB.Recordset
        rst50 = New ADODB.Recordset
        rst53 = New ADODB.Recordset
        rst54 = New ADODB.Recordset
        rst55 = New ADODB.Recordset
        rst56 = New ADODB.Recordset
        rst57 = New ADODB.Recordset
        rst58 = New ADODB.Recordset
        rst59 = New ADODB.Recordset
        rst60 = New ADODB.Recordset
        rst62 = New ADODB.Recordset
        rst63 = New ADODB.Recordset
        rst64 = New ADODB.Recordset
        rst65 = New ADODB.Recordset
        rst66 = New ADODB.Recordset
        rst67 = New ADODB.Recordset
        rst69 = New ADODB.Recordset
        rst70 = New ADODB.Recordset
        rst71 = New ADODB.Recordset
        rst72 = New ADODB.Recordset
        rst73 = New ADODB.Recordset
        rst74 = New ADODB.Recordset
        rst75 = New ADODB.Recordset
        rst76 = New ADODB.Recordset
        rst77 = New ADODB.Recordset
        rst78 = New ADODB.Recordset
        rst80 = New ADODB.Recordset
        rst81 = New ADODB.Recordset
        rst82 = New ADODB.Recordset
        rst83 = New ADODB.Recordset
        rst84 = New ADODB.Recordset
        rst85 = New ADODB.Recordset
        rst86 = New ADODB.Recordset
        rst87 = New ADODB.Recordset
        rst88 = New ADODB.Recordset
        rst89 = New ADODB.Recordset
        rst96 = New ADODB.Recordset
        rst97 = New ADODB.Recordset
        rst99 = New ADODB.Recordset
        rst108 = New ADODB.Recordset
        ' rst_est is declared with New and not recreated here, so it must be closed before a
        ' second call. Otherwise this first Open fails and, through L0, none of the later
        ' recordsets are opened.
        rst_est.Open("select * from estaciones", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst1.Open("select * from apertura", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst4.Open("select * from autotest", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst5.Open("select * from cierre", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst6.Open("select * from ciudad", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst7.Open("select * from cliente", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst9.Open("select * from grupos", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst10.Open("select * from horario", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst12.Open("select * from particiones", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst18.Open("select * from registro", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst19.Open("select * from tablas", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' In MySQL, limit 0,300 means offset 0 and at most 300 rows. rst20, rst97 and rst96 each
        ' hold their own copy of the first 300 rows of temporales.
        rst20.Open("select * from temporales limit 0,300", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst97.Open("select * from temporales limit 0,300", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst96.Open("select * from temporales limit 0,300", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst21.Open("select * from tipos", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst23.Open("select * from deshabilitada", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' rst13, rst22, rst50 to rst89, rst99 and rst108 were created above but are left closed on
        ' return.
        Exit Sub
L0:
        Err.Clear()

    End Sub
    ''' <summary>
    ''' Replaces base_ver with a new connection to information_schema on the server described by
    ''' server_rst's current row. Any failure, including a closed or empty server_rst, is swallowed,
    ''' which leaves base_ver as a new closed connection, so the next lookup through it throws.
    ''' </summary>
    Public Sub base_datver()
        Try
            base_ver = New ADODB.Connection
            ' The server, port, user and password field values are concatenated into the
            ' connection string exactly as they are stored.
            base_ver.Open("Driver={mysql odbc 8.0 unicode driver}; Server=" & server_rst("campo_srv").Value & "; PORT=" & server_rst("campo_port").Value & "; Database=information_schema; UID=" & server_rst("campo_usr").Value & "; PWD=" & server_rst("campo_psw").Value)
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Opens the given connection on schema db_file with the same server settings as base_datver.
    ''' It returns True once the connection is open and False on any failure. An ADO connection that
    ''' is already open can't be opened again, so that case also returns False.
    ''' </summary>
    Public Function carga_db(ByVal conecction As ADODB.Connection, ByVal db_file As String) As Boolean
        Try
            conecction.Open("Driver={mysql odbc 8.0 unicode driver}; Server=" & server_rst("campo_srv").Value & "; PORT=" & server_rst("campo_port").Value & "; Database=" & db_file & "; UID=" & server_rst("campo_usr").Value & "; PWD=" & server_rst("campo_psw").Value)
            Return True
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns one of the four opening or closing times stored in horario for the account and
    ''' partition on the weekday of fecha. The weekday selects the column prefix lun, mar, mie, jue,
    ''' vie, sab or dom, and campo selects ap1, ap2, ci1 or ci2. A Wednesday with campo Cierre1
    ''' reads mie_ci1. Any other campo, no row, a null value or empty text leaves the result at
    ''' 00:00:00.
    ''' </summary>
    Public Function Horario_dia(ByVal fecha As Date, ByVal cuenta_mst As String, ByVal num_part As String, ByVal campo As String) As String
        Dim i As Integer
        ' This local rst20 hides the module-level rst20, so the shared recordset opened by
        ' database() is not touched here.
        Dim rst20 As New ADODB.Recordset
        Dim entrada As String = "00:00:00"
        ' With Monday as the first day, Weekday returns 1 for Monday through 7 for Sunday, which
        ' matches the seven Case branches below.
        i = Weekday(fecha, Microsoft.VisualBasic.FirstDayOfWeek.Monday)
        Select Case i
            Case = 1
                If campo = "Apertura1" Then
                    ' The account and partition go in as bound parameters, and only the first
                    ' matching row is read.
                    rst20.Open(comando_sql(dbs, "select lun_ap1,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("lun_ap1").Value) Then
                            If rst20("lun_ap1").Value.ToString <> "" Then
                                entrada = rst20("lun_ap1").Value.ToString
                            End If
                        End If
                    End If
                    ' There is no Try in this method, so a failed query or field read throws to
                    ' the caller with the recordset still open.
                    rst20.Close()
                    rst20 = Nothing
                ElseIf campo = "Apertura2" Then
                    rst20.Open(comando_sql(dbs, "select lun_ap2,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("lun_ap2").Value) Then
                            If rst20("lun_ap2").Value.ToString <> "" Then
                                entrada = rst20("lun_ap2").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                ElseIf campo = "Cierre1" Then
                    rst20.Open(comando_sql(dbs, "select lun_ci1,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("lun_ci1").Value) Then
                            If rst20("lun_ci1").Value.ToString <> "" Then
                                entrada = rst20("lun_ci1").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                ElseIf campo = "Cierre2" Then
                    rst20.Open(comando_sql(dbs, "select lun_ci2,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("lun_ci2").Value) Then
                            If rst20("lun_ci2").Value.ToString <> "" Then
                                entrada = rst20("lun_ci2").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                End If

            Case = 2
                If campo = "Apertura1" Then
                    rst20.Open(comando_sql(dbs, "select mar_ap1,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("mar_ap1").Value) Then
                            If rst20("mar_ap1").Value.ToString <> "" Then
                                entrada = rst20("mar_ap1").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                ElseIf campo = "Apertura2" Then
                    rst20.Open(comando_sql(dbs, "select mar_ap2,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("mar_ap2").Value) Then
                            If rst20("mar_ap2").Value.ToString <> "" Then
                                entrada = rst20("mar_ap2").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                ElseIf campo = "Cierre1" Then
                    rst20.Open(comando_sql(dbs, "select mar_ci1,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("mar_ci1").Value) Then
                            If rst20("mar_ci1").Value.ToString <> "" Then
                                entrada = rst20("mar_ci1").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                ElseIf campo = "Cierre2" Then
                    rst20.Open(comando_sql(dbs, "select mar_ci2,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("mar_ci2").Value) Then
                            If rst20("mar_ci2").Value.ToString <> "" Then
                                entrada = rst20("mar_ci2").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                End If
            Case = 3
                If campo = "Apertura1" Then
                    rst20.Open(comando_sql(dbs, "select mie_ap1,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("mie_ap1").Value) Then
                            If rst20("mie_ap1").Value.ToString <> "" Then
                                entrada = rst20("mie_ap1").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                ElseIf campo = "Apertura2" Then
                    rst20.Open(comando_sql(dbs, "select mie_ap2,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("mie_ap2").Value) Then
                            If rst20("mie_ap2").Value.ToString <> "" Then
                                entrada = rst20("mie_ap2").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                ElseIf campo = "Cierre1" Then
                    rst20.Open(comando_sql(dbs, "select mie_ci1,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("mie_ci1").Value) Then
                            If rst20("mie_ci1").Value.ToString <> "" Then
                                entrada = rst20("mie_ci1").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                ElseIf campo = "Cierre2" Then
                    rst20.Open(comando_sql(dbs, "select mie_ci2,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("mie_ci2").Value) Then
                            If rst20("mie_ci2").Value.ToString <> "" Then
                                entrada = rst20("mie_ci2").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                End If
            Case = 4
                If campo = "Apertura1" Then
                    rst20.Open(comando_sql(dbs, "select jue_ap1,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("jue_ap1").Value) Then
                            If rst20("jue_ap1").Value.ToString <> "" Then
                                entrada = rst20("jue_ap1").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                ElseIf campo = "Apertura2" Then
                    rst20.Open(comando_sql(dbs, "select jue_ap2,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("jue_ap2").Value) Then
                            If rst20("jue_ap2").Value.ToString <> "" Then
                                entrada = rst20("jue_ap2").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                ElseIf campo = "Cierre1" Then
                    rst20.Open(comando_sql(dbs, "select jue_ci1,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("jue_ci1").Value) Then
                            If rst20("jue_ci1").Value.ToString <> "" Then
                                entrada = rst20("jue_ci1").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                ElseIf campo = "Cierre2" Then
                    rst20.Open(comando_sql(dbs, "select jue_ci2,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("jue_ci2").Value) Then
                            If rst20("jue_ci2").Value.ToString <> "" Then
                                entrada = rst20("jue_ci2").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                End If
            Case = 5
                If campo = "Apertura1" Then
                    rst20.Open(comando_sql(dbs, "select vie_ap1,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("vie_ap1").Value) Then
                            If rst20("vie_ap1").Value.ToString <> "" Then
                                entrada = rst20("vie_ap1").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                ElseIf campo = "Apertura2" Then
                    rst20.Open(comando_sql(dbs, "select vie_ap2,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("vie_ap2").Value) Then
                            If rst20("vie_ap2").Value.ToString <> "" Then
                                entrada = rst20("vie_ap2").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                ElseIf campo = "Cierre1" Then
                    rst20.Open(comando_sql(dbs, "select vie_ci1,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("vie_ci1").Value) Then
                            If rst20("vie_ci1").Value.ToString <> "" Then
                                entrada = rst20("vie_ci1").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                ElseIf campo = "Cierre2" Then
                    rst20.Open(comando_sql(dbs, "select vie_ci2,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("vie_ci2").Value) Then
                            If rst20("vie_ci2").Value.ToString <> "" Then
                                entrada = rst20("vie_ci2").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                End If
            Case = 6
                If campo = "Apertura1" Then
                    rst20.Open(comando_sql(dbs, "select sab_ap1,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("sab_ap1").Value) Then
                            If rst20("sab_ap1").Value.ToString <> "" Then
                                entrada = rst20("sab_ap1").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                ElseIf campo = "Apertura2" Then
                    rst20.Open(comando_sql(dbs, "select sab_ap2,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("sab_ap2").Value) Then
                            If rst20("sab_ap2").Value.ToString <> "" Then
                                entrada = rst20("sab_ap2").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                ElseIf campo = "Cierre1" Then
                    rst20.Open(comando_sql(dbs, "select sab_ci1,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("sab_ci1").Value) Then
                            If rst20("sab_ci1").Value.ToString <> "" Then
                                entrada = rst20("sab_ci1").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                ElseIf campo = "Cierre2" Then
                    rst20.Open(comando_sql(dbs, "select sab_ci2,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("sab_ci2").Value) Then
                            If rst20("sab_ci2").Value.ToString <> "" Then
                                entrada = rst20("sab_ci2").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                End If
            ' Sunday is 7 because the week is counted from Monday; its branches read the dom_
            ' columns.
            Case = 7

                If campo = "Apertura1" Then
                    rst20.Open(comando_sql(dbs, "select dom_ap1,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("dom_ap1").Value) Then
                            If rst20("dom_ap1").Value.ToString <> "" Then
                                entrada = rst20("dom_ap1").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                ElseIf campo = "Apertura2" Then
                    rst20.Open(comando_sql(dbs, "select dom_ap2,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("dom_ap2").Value) Then
                            If rst20("dom_ap2").Value.ToString <> "" Then
                                entrada = rst20("dom_ap2").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                ElseIf campo = "Cierre1" Then
                    rst20.Open(comando_sql(dbs, "select dom_ci1,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("dom_ci1").Value) Then
                            If rst20("dom_ci1").Value.ToString <> "" Then
                                entrada = rst20("dom_ci1").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                ElseIf campo = "Cierre2" Then
                    rst20.Open(comando_sql(dbs, "select dom_ci2,cuenta_mst,num_part from horario where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst20.EOF Then
                        If Not IsDBNull(rst20("dom_ci2").Value) Then
                            If rst20("dom_ci2").Value.ToString <> "" Then
                                entrada = rst20("dom_ci2").Value.ToString
                            End If
                        End If
                    End If
                    rst20.Close()
                    rst20 = Nothing
                End If
        End Select
        ' The value is the column's ToString text, so its exact shape depends on how the driver
        ' returns that column.
        Return entrada

    End Function
    ''' <summary>
    ''' Creates a schema and returns True, or returns False on any error. Because the statement has
    ''' no if not exists, that includes the case where the schema already exists.
    ''' </summary>
    Public Function crear_basdat(ByVal base As ADODB.Connection, ByVal nom_base As String) As Boolean
        Try
            ' The statement runs on base_ver. Each backtick in the name is doubled so the name
            ' stays a single quoted identifier; for example, a`b becomes `a``b`.
            base_ver.Execute("create database `" + Replace(nom_base, "`", "``") + "`;")
            Return True
        Catch ex As Exception
            Err.Clear()
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns True when information_schema lists table La_Tabla in schema base. Otherwise it
    ''' returns False, including on any error, because Existe is set to False before anything can
    ''' fail.
    ''' </summary>
    Public Function Existe(ByVal La_Tabla As String, ByVal base As String) As Boolean
        Try
            Existe = False
            Dim rds_existe As New ADODB.Recordset
            ' tables resolves to information_schema.tables because base_ver's default schema is
            ' information_schema. The table and schema names are bound as parameters.
            rds_existe.Open(comando_sql(base_ver, "select table_name,table_schema from tables WHERE table_name = ? and table_schema = ?", La_Tabla, base))
            If rds_existe.EOF = False Then
                Existe = True
            End If
            rds_existe.Close()
            rds_existe = Nothing
        Catch ex As Exception
            Err.Clear()
        End Try
    End Function
    ''' <summary>
    ''' Looks for La_Tabla in the table catalog reported by the provider of dbs_his_dat. The result
    ''' stays False when the catalog is empty, when nothing matches or when an error occurs.
    ''' </summary>
    Public Function Existe_acc(ByVal dbs_his_dat As ADODB.Connection, ByVal La_Tabla As String) As Boolean
        Try
            Dim ocmcatalog As ADODB.Recordset = New ADODB.Recordset
            Dim otabledefs As ADODB.Recordset
            ' OpenSchema with adSchemaTables returns one row per table-like object that the
            ' provider exposes, with several columns per row.
            ocmcatalog = dbs_his_dat.OpenSchema(ADODB.SchemaEnum.adSchemaTables)
            If ocmcatalog.EOF = False Then
                otabledefs = ocmcatalog
                ' GetString turns the whole schema rowset into one string. Rows are separated by
                ' tabs and null fields are written as a tab, so splitting on tabs yields
                ' individual field values.
                Dim alltables As String = otabledefs.GetString(ADODB.StringFormatEnum.adClipString, -1, "", vbTab, vbTab)
                Dim ttables() As String = Split(alltables, vbTab)
                Dim n As Double
                For n = 0 To UBound(ttables)
                    ' Every piece is trimmed and upper-cased on both sides before the comparison,
                    ' so the test ignores letter case and outer spaces, and the first match ends
                    ' the loop.
                    If Trim(UCase(ttables(n))) = Trim(UCase(La_Tabla)) Then
                        Existe_acc = True : Exit For
                    End If
                Next n
            End If
            ocmcatalog.Close()
            ocmcatalog = Nothing
        Catch ex As Exception
            Err.Clear()
        End Try
    End Function
    ''' <summary>
    ''' Writes one operator audit row to aud_Tellatra.historia, creating the schema and table
    ''' when missing. The account is reduced to letters and digits first. Any failure is
    ''' swallowed.
    ''' </summary>
    Public Sub hist_aud(ByVal cuenta As String, ByVal num_part As String, ByVal tipo As String, ByVal descripcion As String, ByVal comentario As String, ByVal operador As String)
        Dim db_cn_aud As New ADODB.Connection
        Dim dbsrecord_exist As ADODB.Recordset
        Try
            ' The account is reduced to letters and digits, so 12-AB 3 is stored as 12AB3.
            cuenta = val_cuenta(cuenta)
            Dim database As String = "aud_Tellatra"
            ' After a failed schema lookup base_ver is dropped and rebuilt and the lookup runs
            ' once more. A second failure ends the attempt without writing the audit row.
            Dim reintento As Boolean = False
            While True
                Try
                    dbsrecord_exist = New ADODB.Recordset
                    dbsrecord_exist.Open("select schema_name from schemata WHERE schema_name = '" + database + "'", base_ver)  'si existe base de datos cargala                
                    If dbsrecord_exist.EOF = True Then
                        If crear_basdat(base_ver, database) Then
                            If carga_db(db_cn_aud, database) Then
                            End If
                        End If
                    Else
                        ' The return value of carga_db is ignored here. If the connection did not
                        ' open, the CREATE TABLE below throws and the outer Catch ends the call
                        ' without writing a row.
                        carga_db(db_cn_aud, database)
                    End If
                    dbsrecord_exist.Close()
                    dbsrecord_exist = Nothing
                    Exit While
                Catch ex As Exception
                    ' If the recordset is open it is closed; if it is closed it is released. The
                    ' next pass assigns a new recordset either way.
                    If Not dbsrecord_exist Is Nothing Then
                        If dbsrecord_exist.State > 0 Then
                            dbsrecord_exist.Close()
                        Else
                            dbsrecord_exist = Nothing
                        End If
                    End If
                    Err.Clear()
                    ' base_ver is closed if open, or released if already closed, and then
                    ' base_datver builds a fresh connection for the second lookup.
                    If Not base_ver Is Nothing Then
                        If base_ver.State > 0 Then
                            base_ver.Close()
                        Else
                            base_ver = Nothing
                        End If
                    End If
                    base_datver()
                    If reintento Then Throw
                    reintento = True
                End Try
            End While

            ' if not exists makes this a no-op on later calls. serial makes id an
            ' auto-incrementing unsigned bigint, so each insert gets the next id.
            db_cn_aud.Execute("CREATE TABLE if not exists historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,tipo  VARCHAR(255)  NULL,descripcion  TEXT  NULL,id serial,comentario  TEXT  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,opr  VARCHAR(255)  NULL)")
            ' fecha_mon is read as the dd/MM/yyyy text it is written as, and hora_mon must parse
            ' with Date.Parse. Otherwise the Catch runs and no audit row is written. The date is
            ' stored as yyyy-MM-dd and the time as HH:mm:ss.
            comando_sql(db_cn_aud, "insert into historia (cuenta_mst,fecha,hora,tipo,descripcion,num_part,comentario,opr) VALUES (?,?,?,?,?,?,?,?)", cuenta, Format(DateTime.ParseExact(fecha_mon, "dd/MM/yyyy", System.Globalization.CultureInfo.CurrentCulture), "yyyy-MM-dd"), Format(Date.Parse(hora_mon), "HH:mm:ss"), tipo, descripcion, num_part, comentario, operador).Execute()
            db_cn_aud.Close()
            db_cn_aud = Nothing
        Catch ex As Exception
            If db_cn_aud.State > 0 Then
                db_cn_aud.Close()
                db_cn_aud = Nothing
            End If
            Err.Clear()
        End Try

    End Sub
    ''' <summary>
    ''' Adds a duration in H:mm form to a clock time in H:mm form. Seconds and any third field are
    ''' ignored. h1's hours and minutes go into a base date, which needs 0 to 23 hours and 0 to 59
    ''' minutes or the Date constructor throws. h2's hours and minutes are then added and may be any
    ''' size.
    ''' </summary>
    Public Function SumarHoras(h1 As String, h2 As String) As String
        Dim partesHora1() As String = h1.Split(New Char() {":"c})
        Dim partesHora2() As String = h2.Split(New Char() {":"c})
        Dim fecha1 As New Date(1900, 1, 1, Integer.Parse(partesHora1(0)), Integer.Parse(partesHora1(1)), 0)
        fecha1 = fecha1.AddHours(Integer.Parse(partesHora2(0)))
        fecha1 = fecha1.AddMinutes(Integer.Parse(partesHora2(1)))
        ' The result is the time of day in the current culture's long time format. 08:30 plus
        ' 02:45 gives 11:15:00, and 22:00 plus 03:00 wraps past midnight to 01:00:00.
        Return fecha1.ToLongTimeString
    End Function
    ''' <summary>
    ''' Subtracts h2 from h1 and returns the TimeSpan text in [-][d.]hh:mm:ss form. 10:30 minus
    ''' 08:15 gives 02:15:00, and 08:00 minus 10:00 gives -02:00:00.
    ''' </summary>
    Public Function RestarHoras(ByVal h1 As String, ByVal h2 As String) As String
        Dim f1 As DateTime
        ' TryParse's result is ignored, so text that can't be parsed counts as DateTime.MinValue.
        ' Input holding only a time is placed on today's date, so both times share a date.
        DateTime.TryParse(h1, f1)
        Dim f2 As DateTime
        DateTime.TryParse(h2, f2)
        Return (f1 - f2).ToString
    End Function
    ''' <summary>
    ''' Converts H:mm:ss to a whole number of minutes and rounds any leftover seconds up by one
    ''' minute. 01:30:00 gives 90 and 01:30:15 gives 91. Input with fewer than three fields throws
    ''' IndexOutOfRangeException, and a field that is not a number throws FormatException.
    ''' </summary>
    Public Function convert_hora(ByVal tiempo As String) As Integer
        Dim partesHora() As String = tiempo.Split(New Char() {":"c})
        Dim horas As Integer = Integer.Parse(partesHora(0))
        Dim minutos As Integer = Integer.Parse(partesHora(1))
        Dim segundo As Integer = Integer.Parse(partesHora(2))
        Dim minutos_hora As Integer = horas * 60
        ' Any number of seconds above zero counts as exactly one extra minute, so 59 seconds and 1
        ' second give the same result.
        If segundo > 0 Then
            segundo = 1
        End If
        Return minutos_hora + minutos + segundo
    End Function
    ''' <summary>
    ''' Turns dd/MM/yyyy text into yyyy-MM-dd text using the invariant culture for both steps. Any
    ''' other shape, or a date that does not exist, throws FormatException.
    ''' </summary>
    Private Function fecha_format(ByVal fecha As String) As String
        Return DateTime.ParseExact(fecha, "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' Expects 14 items: account, partition number, event code, type, priority, description,
    ''' account name, partition, event time, event date (dd/MM/yyyy), comment, receiver, line,
    ''' classification. The row goes to hst_Tellatra.t_&lt;account&gt;historia, and the schema
    ''' is created if missing.
    ''' </summary>
    Public Function hist_dat(ByVal array_hist_dat As Object()) As Boolean
        ' The items are read as Object and converted to String implicitly, so Nothing stays
        ' Nothing and numbers become their text.
        Dim cuenta As String = array_hist_dat(0)
        Dim num_part As String = array_hist_dat(1)
        Dim cod_evento As String = array_hist_dat(2)
        Dim tipo As String = array_hist_dat(3)
        Dim prioridad As String = array_hist_dat(4)
        Dim descripcion As String = array_hist_dat(5)
        Dim nom_cuenta As String = array_hist_dat(6)
        Dim particion As String = array_hist_dat(7)
        Dim hora_d As String = array_hist_dat(8)
        Dim fecha_d As String = array_hist_dat(9)
        Dim comentario As String = array_hist_dat(10)
        Dim receptor As String = array_hist_dat(11)
        Dim linea As String = array_hist_dat(12)
        Dim clacificar As String = array_hist_dat(13)
        ' These two conversions run before any Try. A bad date or time throws straight to the
        ' caller, and the row is neither stored nor passed on to re_hist_dat.
        Dim fecha_organizacion As String = fecha_format(fecha_d)
        Dim hora_organizacion As String = Format(Date.Parse(hora_d), "HH:mm:ss")
        ' The shared rst55 is closed if open and is not reopened here.
        If Not rst55 Is Nothing Then
            If rst55.State > 0 Then
                rst55.Close()
            End If
        End If
        Dim dbs_his_dat As New ADODB.Connection
        Dim database As String
        Dim dbsrecord_exist As ADODB.Recordset

        Try
            Try
                ' hist_cuenta gets the reformatted date and time. Any failure inside it is
                ' ignored, so the history insert below still runs.
                hist_cuenta(fecha_organizacion, hora_organizacion, cuenta, nom_cuenta, particion, num_part, cod_evento, tipo, descripcion)
            Catch ex As Exception
            End Try
            ' The cleaned account becomes part of the table name t_<account>historia, so only
            ' letters and digits reach the SQL text. For example, 12-34 gives table
            ' t_1234historia.
            cuenta = val_cuenta(cuenta)
            database = "hst_Tellatra"
            Dim reintento As Boolean = False
            ' The loop works as in hist_aud: one rebuild of base_ver and one more lookup. A second
            ' failure is rethrown to the outer Catch, which passes the event to re_hist_dat.
            While True
                Try
                    dbsrecord_exist = New ADODB.Recordset
                    dbsrecord_exist.Open("select schema_name from schemata WHERE schema_name = '" + database + "'", base_ver)  'si existe base de datos cargala                
                    If dbsrecord_exist.EOF = True Then
                        If crear_basdat(base_ver, database) Then
                            If carga_db(dbs_his_dat, database) Then
                            End If
                        End If
                    Else
                        carga_db(dbs_his_dat, database)
                    End If
                    dbsrecord_exist.Close()
                    dbsrecord_exist = Nothing
                    Exit While
                Catch ex As Exception
                    If Not dbsrecord_exist Is Nothing Then
                        If dbsrecord_exist.State > 0 Then
                            dbsrecord_exist.Close()
                        Else
                            dbsrecord_exist = Nothing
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
                    If reintento Then Throw
                    reintento = True
                End Try
            End While
            Try
                ' If the table can't be created, the row goes to re_hist_dat_id instead and
                ' this call ends there.
                dbs_his_dat.Execute("CREATE TABLE if not exists t_" +
                cuenta +
                "historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,fecha_organizacion  VARCHAR(25)  NULL,hora_organizacion  VARCHAR(25)  NULL,fecha_recepcion  VARCHAR(25)  NULL,hora_recepcion  VARCHAR(25)  NULL,fecha_despacho  VARCHAR(25)  NULL,hora_despacho  VARCHAR(25)  NULL,hora_apertura1  VARCHAR(25)  NULL,hora_apertura2  VARCHAR(25)  NULL,hora_cierre1  VARCHAR(25)  NULL,hora_cierre2  VARCHAR(25)  NULL,centro_costos  VARCHAR(25)  NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  text  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,clacificar  VARCHAR(255)  NULL, opr  VARCHAR(255)  NULL, id serial)")
            Catch ex As Exception
                Err.Clear()
                re_hist_dat_id(cuenta, num_part, cod_evento, tipo, prioridad, descripcion, nom_cuenta, particion, hora_d, fecha_d, comentario, receptor, linea, clacificar)
                If dbs_his_dat.State > 0 Then dbs_his_dat.Close()
                Exit Function
            End Try

            ' Each ALTER adds one column in its own Try. On a table that already has the column,
            ' and so on every table created by the statement above, the ALTER fails and is
            ' ignored, while older tables gain the missing columns.
            Try
                dbs_his_dat.Execute("alter table t_" +
                cuenta +
                "historia add clacificar varchar(255) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_his_dat.Execute("alter table t_" +
                cuenta +
                "historia add fecha_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_his_dat.Execute("alter table t_" +
                cuenta +
                "historia add hora_organizacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_his_dat.Execute("alter table t_" +
                cuenta +
                "historia add fecha_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_his_dat.Execute("alter table t_" +
                cuenta +
                "historia add hora_recepcion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_his_dat.Execute("alter table t_" +
                cuenta +
                "historia add hora_apertura1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_his_dat.Execute("alter table t_" +
                cuenta +
                 "historia add hora_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_his_dat.Execute("alter table t_" +
                cuenta +
                "historia add fecha_despacho varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_his_dat.Execute("alter table t_" +
                cuenta +
                "historia add hora_apertura2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_his_dat.Execute("alter table t_" +
                cuenta +
                "historia add hora_cierre1 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_his_dat.Execute("alter table t_" +
                cuenta +
                "historia add hora_cierre2 varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_his_dat.Execute("alter table t_" +
                cuenta +
                "historia add centro_costos varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            ' The cost centre is cent_cost from the first cliente row for the cleaned account, or
            ' empty text when there is no such row.
            Dim rst_cliente As New ADODB.Recordset
            Dim centro_costo As String = ""
            rst_cliente.Open("select cuenta,cent_cost from cliente where cuenta = '" & cuenta & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rst_cliente.EOF Then
                centro_costo = rst_cliente("cent_cost").Value.ToString
            End If
            rst_cliente.Close()
            rst_cliente = Nothing
            Try
                ' All 24 columns line up one for one with the 24 values. fecha, fecha_organizacion
                ' and fecha_recepcion all get the reformatted event date, and hora,
                ' hora_organizacion and hora_recepcion the reformatted event time. fecha_d,
                ' hora_d, fecha_despacho and hora_despacho get the module's fecha_mon and
                ' hora_mon, not the event's own values.
                comando_sql(dbs_his_dat, "insert into t_" +
                cuenta +
                "historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,hora_d,fecha_d,comentario,opr,receptor,linea,clacificar,fecha_organizacion,hora_organizacion,fecha_recepcion,hora_recepcion,fecha_despacho,hora_despacho,centro_costos) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", cuenta, fecha_organizacion, prioridad, hora_organizacion, nom_cuenta, particion, tipo, cod_evento, descripcion, num_part, hora_mon, fecha_mon, comentario, operador_trn, receptor, linea, clacificar, fecha_organizacion, hora_organizacion, fecha_organizacion, hora_organizacion, fecha_mon, hora_mon, centro_costo).Execute()
            Catch ex As Exception
                Err.Clear()

                ' If the insert fails, the event goes to re_hist_dat and the connection is still
                ' closed below.
                re_hist_dat(cuenta, num_part, cod_evento, tipo, prioridad, descripcion, nom_cuenta, particion, hora_d, fecha_d, comentario, receptor, linea, clacificar)
            End Try
            dbs_his_dat.Close()
            dbs_his_dat = Nothing
        Catch ex As Exception
            Err.Clear()

            If dbs_his_dat.State > 0 Then
                dbs_his_dat.Close()
                dbs_his_dat = Nothing
            End If

            ' Any failure after the schema step ends up here. By this point cuenta may already be
            ' the cleaned account, and that form is what re_hist_dat receives.
            re_hist_dat(cuenta, num_part, cod_evento, tipo, prioridad, descripcion, nom_cuenta, particion, hora_d, fecha_d, comentario, receptor, linea, clacificar)
        End Try
    End Function

    ''' <summary>
    ''' The values arrive as strings from hist_dat and are converted during the call: prioridad to
    ''' Integer and hora_d and fecha_d to Date. Text that won't convert throws before hist_dat_id
    ''' runs. The array passes the 14 values in hist_dat's order plus a 15th item that is Nothing.
    ''' </summary>
    Public Function re_hist_dat(ByVal cuenta As String, ByVal num_part As String, ByVal codigo As String, ByVal tipo As String, ByVal prioridad As Integer, ByVal descripcion As String, ByVal nom_cuenta As String, ByVal particion As String, ByVal hora_d As Date, ByVal fecha_d As Date, ByVal comentario As String, ByVal receptor As String, ByVal linea As String, ByVal clacificar As String) As Boolean
        hist_dat_id({cuenta, num_part, codigo, tipo, prioridad, descripcion, nom_cuenta, particion, hora_d, fecha_d, comentario, receptor, linea, clacificar, Nothing})
    End Function
    ''' <summary>
    ''' Adds one row to temporales on dbs and swallows any failure. num_est is written to the color
    ''' column, and prioridad is sent as its text.
    ''' </summary>
    Public Function temp_dat(ByVal cuenta As String, ByVal nom_cuenta As String, ByVal particion As String, ByVal tipo As String, ByVal prioridad As Integer, ByVal codigo As String, ByVal descripcion As String, ByVal num_part As String, ByVal num_est As String, ByVal fecha As String, ByVal hora As String, ByVal procedimiento As String, ByVal receptor As String, ByVal linea As String) As Boolean
        Dim fecha_d As Date
        Dim hora_d As Date
        Try
            ' CDate reads fecha and hora with the current culture. FormatDateTime returns text
            ' that is converted straight back to Date, so only the date, or only the time of day,
            ' survives before Format writes them as dd/MM/yyyy and HH:mm:ss.
            fecha_d = FormatDateTime(CDate(fecha), DateFormat.ShortDate)
            hora_d = FormatDateTime(CDate(hora), DateFormat.LongTime)
            comando_sql(dbs, "INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,procedimiento,receptor,linea) VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?)", Format(fecha_d, "dd/MM/yyyy"), Format(hora_d, "HH:mm:ss"), cuenta, nom_cuenta, particion, tipo, CStr(prioridad), codigo, descripcion, num_part, num_est, procedimiento, receptor, linea).Execute()
        Catch ex As Exception
            Err.Clear()
        End Try

    End Function
    ''' <summary>
    ''' Posts one event as form fields to the address in the first app_ext_web row. The post only
    ''' happens when that address is not empty and enable converts to True. Its single Object
    ''' parameter matches the signature of a ParameterizedThreadStart. It expects 16 items: date,
    ''' time, account, account name, partition, type, priority, code, description, partition number,
    ''' station, state, procedure, receiver, line and index.
    ''' </summary>
    Private Sub send_url_app_ext_m0(ByVal array_datos_m0 As Object)
        Dim fecha As String = array_datos_m0(0)
        Dim hora As String = array_datos_m0(1)
        Dim cuenta As String = array_datos_m0(2)
        Dim nom_cuenta As String = array_datos_m0(3)
        Dim particion As String = array_datos_m0(4)
        Dim tipo As String = array_datos_m0(5)
        Dim prioridad As String = array_datos_m0(6)
        Dim codigo As String = array_datos_m0(7)
        Dim descripcion As String = array_datos_m0(8)
        Dim num_part As String = array_datos_m0(9)
        Dim estacion As String = array_datos_m0(10)
        Dim estado As String = array_datos_m0(11)
        Dim procedimiento As String = array_datos_m0(12)
        Dim receptor As String = array_datos_m0(13)
        Dim linea As String = array_datos_m0(14)
        ' These reads sit before the Try. An array shorter than 16 items, or an index that can't
        ' be converted to Double, throws out of the method.
        Dim indice As Double = array_datos_m0(15)
        Try
            Dim rst_app_ext_send As New ADODB.Recordset
            Try
                ' Both ServicePointManager settings are process-wide, so they also apply to every
                ' later web request made anywhere in the program.
                System.Net.ServicePointManager.Expect100Continue = True
                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                Dim objHttpClient = New System.Net.WebClient()
                Dim objParams = New Collections.Specialized.NameValueCollection()
                objParams.Add("fecha", fecha)
                objParams.Add("hora", hora)
                objParams.Add("cuenta", cuenta)
                objParams.Add("nom_cuenta", nom_cuenta)
                objParams.Add("particion", particion)
                objParams.Add("tipo", tipo)
                objParams.Add("prioridad", prioridad)
                objParams.Add("codigo", codigo)
                objParams.Add("descripcion", descripcion)
                objParams.Add("num_part", num_part)
                objParams.Add("estacion", estacion)
                objParams.Add("estado", estado)
                objParams.Add("procedimiento", procedimiento)
                objParams.Add("receptor", receptor)
                objParams.Add("linea", linea)
                ' Add takes strings, so the Double index is converted to its text in the current
                ' culture.
                objParams.Add("indice", indice)
                rst_app_ext_send.Open("select * from app_ext_web", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rst_app_ext_send.EOF Then
                    If Not IsDBNull(rst_app_ext_send("address").Value) Then
                        If Not IsDBNull(rst_app_ext_send("enable").Value) Then
                            If rst_app_ext_send("address").Value.ToString <> "" Then
                                ' enable is read as text and converted with CBool. Text such as
                                ' True or False works, and text CBool can't convert throws into
                                ' the Catch below.
                                If CBool(rst_app_ext_send("enable").Value.ToString) Then
                                    app_ext_bol = True
                                    ' UploadValues sends the collection as an
                                    ' application/x-www-form-urlencoded POST body and blocks until
                                    ' the response arrives or fails.
                                    Dim objResponseBytes = objHttpClient.UploadValues(rst_app_ext_send("address").Value.ToString, "POST", objParams)
                                    ' The reply is decoded as UTF-8 but not used further.
                                    Dim objResponseText = New System.Text.UTF8Encoding().GetString(objResponseBytes)
                                End If
                            End If
                        End If
                    End If
                End If
                rst_app_ext_send.Close()
                rst_app_ext_send = Nothing
            Catch ex As Exception
                ' The failure is recorded through errors_log with a fixed source tag and then
                ' cleared, so it never reaches the caller.
                errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext Tellatra Modulo 1")
                If Not rst_app_ext_send Is Nothing Then
                    If rst_app_ext_send.State > 0 Then
                        rst_app_ext_send.Close()
                    End If
                    rst_app_ext_send = Nothing
                End If
                Err.Clear()
            End Try

        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Keeps only the characters that Char.IsLetterOrDigit accepts, which includes non-ASCII
    ''' letters. AB-12 /3 becomes AB123, and Nothing or empty text gives the empty string.
    ''' </summary>
    Public Function val_cuenta(ByVal cuenta As String) As String
        Dim i As Integer
        Dim stinge As String = ""
        Dim stingfinaly As String = ""
        For i = 1 To Len(cuenta)
            stinge = Mid(cuenta, i, 1)
            If Char.IsLetterOrDigit(stinge, 0) Then
                stingfinaly = stingfinaly + stinge
            End If
        Next i
        Return stingfinaly
    End Function
    Public Function valida_text_rep(ByVal text As String)
        Dim i As Integer
        Dim sting As String = ""
        For i = 1 To Len(text)
            ' A character is kept when, under the module's string comparison, it sorts between the
            ' space and Chr(165). Control characters below the space, such as tab and line feed,
            ' are always dropped.
            If Mid(text, i, 1) >= " " And Mid(text, i, 1) <= Chr(165) Then
                sting = sting + Mid(text, i, 1)
            End If
        Next
        Return sting
    End Function
    ''' <summary>
    ''' Matches by the Name property, so any open form with the same Name counts, even a different
    ''' instance from the one passed in.
    ''' </summary>
    Friend Function CheckForm(ByVal _form As Form) As Boolean
        For Each ofrm As Form In Application.OpenForms
            If ofrm.Name = _form.Name Then
                Return True ' form is loaded
            End If
        Next
        Return False ' form is not loaded
    End Function
    ''' <summary>
    ''' Removes double and single quotes and keeps every other character, so 'a"b' becomes ab.
    ''' </summary>
    Public Function valida_textbox_cam_ip(ByVal text As String)
        Dim i As Integer
        Dim sting As String = ""
        For i = 1 To Len(text)
            If Mid(text, i, 1) = """" Then
            ElseIf Mid(text, i, 1) = "'" Then
            Else
                sting = sting + Mid(text, i, 1)
            End If
        Next
        Return sting
    End Function
    ''' <summary>
    ''' Creates schema db_name if it is missing, then opens the replaced dbs_err on it. The result
    ''' is True when dbs_err is open, False when carga_db fails, and the default False on any
    ''' exception.
    ''' </summary>
    Public Function carga_errors_db(ByVal db_name As String) As Boolean
        Try
            Dim dbsrecord_exist As New ADODB.Recordset
            dbs_err = New ADODB.Connection
            dbsrecord_exist.Open(comando_sql(base_ver, "select schema_name from schemata WHERE schema_name = ?", db_name))  'si existe base de datos cargala                
            If dbsrecord_exist.EOF = True Then
                ' This only runs when the lookup found no schema. The name is wrapped in backticks
                ' and any backtick inside it is doubled, as in crear_basdat.
                base_ver.Execute("create database `" + Replace(db_name, "`", "``") + "`;")
                If carga_db(dbs_err, db_name) Then
                Else
                    dbsrecord_exist.Close()
                    dbsrecord_exist = Nothing
                    Return False
                End If
            Else
                If carga_db(dbs_err, db_name) Then
                Else
                    dbsrecord_exist.Close()
                    dbsrecord_exist = Nothing
                    Return False
                End If
            End If
            dbsrecord_exist.Close()
            dbsrecord_exist = Nothing
            Return True
        Catch ex As Exception
            Err.Clear()
        End Try
    End Function
    ''' <summary>
    ''' Returns True when the account appears in deshabilitada, and False when it does not. An error
    ''' also gives False, because that value is set before the query.
    ''' </summary>
    Public Function cuenta_deshabilitada(ByVal cuenta_mst As String) As Boolean
        Dim rst As New ADODB.Recordset
        cuenta_deshabilitada = False
        Try
            rst.Open(comando_sql(dbs, "select cuenta_mst from deshabilitada where cuenta_mst = ?", cuenta_mst), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rst.EOF Then
                rst.Close()
                rst = Nothing
                Return True
            Else
                rst.Close()
                rst = Nothing
                Return False
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Function
    ''' <summary>
    ''' Sets up schema db_name only when it does not exist yet: it creates the schema, opens
    ''' dbs_app, creates both event tables and then closes dbs_app and sets it to Nothing.
    ''' </summary>
    Public Function carga_db_app(ByVal db_name As String) As Boolean
        Try
            Dim dbsrecord_exist As New ADODB.Recordset
            dbs_app = New ADODB.Connection
            dbsrecord_exist.Open(comando_sql(base_ver, "select schema_name from schemata WHERE schema_name = ?", db_name))  'si existe base de datos cargala                
            If dbsrecord_exist.EOF = True Then
                base_ver.Execute("create database `" + Replace(db_name, "`", "``") + "`;")
                If carga_db(dbs_app, db_name) Then

                    dbs_app.Execute("CREATE TABLE if not exists eventos_reportados (id  serial,codigo  VARCHAR(100)  NULL,descripcion  text  NULL,fecha_reporte  VARCHAR(20)  NULL,particion VARCHAR(100)  NULL,tipo VARCHAR(100)  NULL,num_part VARCHAR(10)  NULL,hora_reporte time,cuenta  VARCHAR(100)  NULL,fecha_creacion  datetime,id_evento  int(11)  NULL,nom_cuenta  varchar(150)  NULL,tabla  varchar(150)  NULL)")
                    dbs_app.Execute("CREATE TABLE if not exists registro_eventos_reportados (id  serial,id_evento  int(11)  NULL,tabla  varchar(200)  NULL,fecha_reporte  VARCHAR(20)  NULL,hora_reporte time,fecha_creacion  datetime)")

                End If
                ' True here means the schema was created on this call, even if carga_db failed and
                ' no tables were made.
                dbs_app.Close()
                dbs_app = Nothing
                dbsrecord_exist.Close()
                dbsrecord_exist = Nothing
                Return True
            End If
            ' For a schema that already exists the result is False and no table is checked;
            ' dbs_app is left as a new, unopened connection.
            dbsrecord_exist.Close()
            dbsrecord_exist = Nothing
            Return False
        Catch ex As Exception
            Err.Clear()
        End Try
    End Function
    ''' <summary>
    ''' Has the same shape as carga_db_app: True only when it creates schema db_name, after which it
    ''' creates ws_registers and releases dbs_app. An existing schema gives False.
    ''' </summary>
    Public Function carga_db_whats(ByVal db_name As String) As Boolean
        Try
            Dim dbsrecord_exist As New ADODB.Recordset
            dbs_app = New ADODB.Connection
            dbsrecord_exist.Open(comando_sql(base_ver, "select schema_name from schemata WHERE schema_name = ?", db_name))  'si existe base de datos cargala                
            If dbsrecord_exist.EOF = True Then
                base_ver.Execute("create database `" + Replace(db_name, "`", "``") + "`;")
                If carga_db(dbs_app, db_name) Then
                    Try
                        dbs_app.Execute("CREATE TABLE IF Not EXISTS ws_registers (
  id serial, fecha varchar(25) NULL,hora varchar(25) null, numero varchar(25) null, mensaje text null,estado VARCHAR(50) NULL,
  PRIMARY KEY(id), created_at TIMESTAMP DEFAULT CURRENT_TIMESTAMP)")
                    Catch ex As Exception
                        Err.Clear()
                        ' A failure to create the table is shown in a message box and swallowed,
                        ' and the method still returns True.
                        MsgBox("error Whatsappdb - " + ex.Message)
                    End Try

                End If
                dbs_app.Close()
                dbs_app = Nothing
                dbsrecord_exist.Close()
                dbsrecord_exist = Nothing
                Return True
            End If
            dbsrecord_exist.Close()
            dbsrecord_exist = Nothing
            Return False
        Catch ex As Exception
            Err.Clear()
        End Try
    End Function
    ''' <summary>
    ''' Appends one row to errors_log.errors_hst with the local date as dd/MM/yyyy, the time as
    ''' HH:mm:ss, the message with the characters valida_textbox drops removed, and the source tag.
    ''' Every failure is swallowed, so logging never throws to the caller.
    ''' </summary>
    Public Function errors_log(ByVal msg_error As String, ByVal campo_err As String) As Boolean
        Dim dbsrecord_exist As New ADODB.Recordset
        Dim dbs2 As New ADODB.Connection
        Try
            ' The schema name is fixed, so this lookup needs no parameters. base_ver must already
            ' be open on information_schema.
            dbsrecord_exist.Open("select schema_name from schemata WHERE schema_name = 'errors_log'", base_ver)  'si existe base de datos cargala                
            If dbsrecord_exist.EOF = False Then
                If carga_db(dbs2, "errors_log") Then
                    ' When the schema already exists the table is not created here, so the insert
                    ' depends on errors_hst being there; if it is missing, the Catch drops the
                    ' message. Converting the current time to UTC and back gives the local time
                    ' again.
                    comando_sql(dbs2, "insert into errors_hst (fecha,hora,mensaje,evento) values (?,?,?,?)", Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), valida_textbox(msg_error), campo_err).Execute()
                End If
            Else
                If crear_basdat(base_ver, "errors_log") Then
                    If carga_db(dbs2, "errors_log") Then
                        ' The table is created only on the pass that also creates the schema,
                        ' right before the first insert.
                        dbs2.Execute("CREATE TABLE if not exists errors_hst (fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL,mensaje  text  NULL,evento  VARCHAR(255)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                        comando_sql(dbs2, "insert into errors_hst (fecha,hora,mensaje,evento) values (?,?,?,?)", Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), valida_textbox(msg_error), campo_err).Execute()
                    End If
                End If
            End If
            ' Both objects are closed if open and released on the success path, and the Catch
            ' below repeats the same steps.
            If Not dbsrecord_exist Is Nothing Then
                If dbsrecord_exist.State > 0 Then
                    dbsrecord_exist.Close()
                End If
                dbsrecord_exist = Nothing
            End If
            If Not dbs2 Is Nothing Then
                If dbs2.State > 0 Then
                    dbs2.Close()
                End If
                dbs2 = Nothing
            End If
        Catch ex As Exception

            If Not dbsrecord_exist Is Nothing Then
                If dbsrecord_exist.State > 0 Then
                    dbsrecord_exist.Close()
                End If
                dbsrecord_exist = Nothing
            End If
            If Not dbs2 Is Nothing Then
                If dbs2.State > 0 Then
                    dbs2.Close()
                End If
                dbs2 = Nothing
            End If
            Err.Clear()
        End Try
    End Function
    ''' <summary>
    ''' Keeps a working copy of dbs_reports.sis under c:\temp_tellatra, copied from the common
    ''' application data folder. An existing copy is kept as is and never refreshed. If the copy
    ''' fails the result is False.
    ''' </summary>
    Public Function file_exist_db() As Boolean
        Try
            ' CreateDirectory also creates any missing parent folders.
            If Not System.IO.Directory.Exists("c:\temp_tellatra") Then
                System.IO.Directory.CreateDirectory("c:\temp_tellatra")
            End If
            If System.IO.File.Exists("c:\temp_tellatra\dbs_reports.sis") Then
                Return True
            Else
                ' The copy does not overwrite, which is fine because the target was checked as
                ' absent just above. A missing source or folder without write access throws, and
                ' the function then returns its default False.
                System.IO.File.Copy(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\tellatra\dbs_reports.sis", "c:\temp_tellatra\dbs_reports.sis")
                Return True
            End If
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' The first row of lv whose subitem columna holds exactly texto, or Nothing. The lists keep
    ''' their row ids in a subitem (the monitor's indice is subitem 9), and FindItemWithText would
    ''' also match a prefix or another column.
    ''' </summary>
    Public Function fila_con(ByVal lv As ListView, ByVal columna As Integer, ByVal texto As String) As ListViewItem
        For Each it As ListViewItem In lv.Items
            ' The count check skips rows with fewer subitems than columna + 1, so indexing never
            ' goes out of range. The text must match exactly; a longer value that merely starts
            ' with texto does not match.
            If it.SubItems.Count > columna AndAlso it.SubItems(columna).Text = texto Then Return it
        Next
        Return Nothing
    End Function

End Module

' Runs as a Windows service that waits for its databases, then starts two background threads. One
' thread takes queued rows from the correos table and e-mails every address listed in each row.
' The other rechecks the registro row once a minute. OnStart reads the language from a server
' file, opens the main database and reads the first smtp row, and starts the threads only when
' server, Puerto and correo are all filled in; otherwise it writes a failure status back into
' smtp. For each address, correo_empresa looks up company SMTP settings for the row's account, and
' the worker falls back to the global smtp row when it gets "$@*". armar_correo then sends
' directly with SmtpClient, or hands an eight-value array to send_mail on a thread of its own. The
' threads share idioma (set by base_dat), valida_registro (written by registro, read by correo)
' and rst_correo, which stays open for the life of the service.
Imports System.ServiceProcess
Imports System.Threading
Imports System.Net.Mail
Imports System.Globalization
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class correo
    Inherits System.ServiceProcess.ServiceBase
    ''' <summary>
    ''' Opened once in OnStart over the smtp table and left open. Whenever an account has no company
    ''' mail settings, the worker reads server, Puerto, empresa, mensaje, ssl_1, correo, Usuario and
    ''' clave from its current row. OnStop closes it.
    ''' </summary>
    Private rst_correo As New ADODB.Recordset
    ''' <summary>
    ''' Holds the mail worker thread. The worker's outer Catch replaces this reference with a new
    ''' thread each time it restarts itself.
    ''' </summary>
    Private thread_correo As Thread
    ''' <summary>
    ''' The constructor registers this source under EventLogName if it is missing. Renaming either
    ''' constant makes the next run register a new source instead of reusing the old one.
    ''' </summary>
    Public Const EventLogSource As String = "MAIL_Tellatra_Source"
    Public Const EventLogName As String = "MAIL_Tellatra_Log"
    ''' <summary>
    ''' Runs registro, which keeps valida_registro up to date for the mail worker.
    ''' </summary>
    Private thread_registro As Thread
    ''' <summary>
    ''' Filled from smtp.server_url in OnStart, only when that column is neither null nor empty.
    ''' </summary>
    Private server_url As String = ""
    ''' <summary>
    ''' armar_correo overwrites this reference on every CDO send, so it only ever points at the most
    ''' recently started send_mail thread.
    ''' </summary>
    Private thread_send_mail As Thread

    ''' <summary>
    ''' Creates the service instance and makes sure its event source exists before any entry is
    ''' written.
    ''' </summary>
    Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Creating an event source needs administrative rights, so this normally succeeds only
        ' when the service runs under an account that has them. Later starts find the source and
        ' skip the call.
        If Not System.Diagnostics.EventLog.SourceExists(EventLogSource) Then
            System.Diagnostics.EventLog.CreateEventSource(EventLogSource, EventLogName)
        End If
        ' From here on, every eventlog_mail.WriteEntry call is filed under MAIL_Tellatra_Source.
        eventlog_mail.Source = EventLogSource
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        ' Hosts exactly one instance of correo in this process.
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New correo()}
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub


    ''' <summary>
    ''' Setting the default cultures before any thread is created makes the worker threads started
    ''' below format dates and times as es-ES. For example, FormatDateTime with ShortTime gives
    ''' "14:05" whatever the machine's culture is.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Add code here to start your service. This method should set things
        ' in motion so your service can do its work.
        CultureInfo.DefaultThreadCurrentCulture = New CultureInfo("es-ES")
        CultureInfo.DefaultThreadCurrentUICulture = New CultureInfo("es-ES")
        ' OnStart stays in this loop until one pass reaches an Exit While. A pass where
        ' valida_service is not True, or where server_rst is not closed, does nothing except sleep
        ' 10 seconds before trying again.
        Try
            eventlog_mail.WriteEntry("In On Start")
            While 1
                If valida_service() = True Then
                    If server_rst.State = ADODB.ObjectStateEnum.adStateClosed Then

                        ' base_dat runs first so that idioma is set before any status or history
                        ' text is chosen.
                        base_dat()
                        ' When carga_db fails, the final Else below marks smtp as failed and ends
                        ' the loop; the service keeps running but starts no threads.
                        If carga_db(dbs, "tellatra") Then
                            base_datver()
                            rst_registro = New ADODB.Recordset
                            ' This must be open before thread_registro starts, because registro
                            ' calls Requery on it straight away. The dynamic cursor lets Requery
                            ' pick up changes to the registro table.
                            rst_registro.Open("select serie, estado from registro", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            eventlog_mail.WriteEntry("Base Datos Tellatra Iniciada")

                            rst_correo = New ADODB.Recordset
                            ' Only the first smtp row is ever used: MoveFirst is called here, and
                            ' rst_correo is never moved afterwards.
                            rst_correo.Open("select * from smtp", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rst_correo.EOF = False Then
                                rst_correo.MoveFirst()
                                ' server_url is optional. A null or empty value leaves the field
                                ' as the empty string and does not stop the service from starting.
                                If IsDBNull(rst_correo.Fields("server_url").Value) = False Then
                                    If rst_correo.Fields("server_url").Value.ToString <> "" Then
                                        server_url = rst_correo.Fields("server_url").Value.ToString
                                    End If
                                End If
                                ' server, Puerto and correo are each required to be non-null and
                                ' non-empty, checked in that order. The first one that fails leads
                                ' to its own Else, which sets estado to False, logs "Servicio No
                                ' Iniciado" and ends the loop. For example, a null Puerto skips
                                ' both thread starts and goes to the branch after the correo
                                ' checks.
                                If IsDBNull(rst_correo.Fields("server").Value) = False Then
                                    If rst_correo.Fields("server").Value.ToString <> "" Then
                                        If IsDBNull(rst_correo.Fields("Puerto").Value) = False Then
                                            If rst_correo.Fields("Puerto").Value.ToString <> "" Then
                                                If IsDBNull(rst_correo.Fields("correo").Value) = False Then
                                                    If rst_correo.Fields("correo").Value.ToString <> "" Then
                                                        ' The worker starts before registro does. Until
                                                        ' registro's first pass assigns valida_registro, the
                                                        ' worker sees whatever value it held before.
                                                        thread_correo = New Thread(AddressOf correo)
                                                        thread_correo.Start()

                                                        ' The UPDATE has no WHERE clause, so it sets the
                                                        ' status on every smtp row.
                                                        dbs.Execute("update smtp set estado = 'True', mensaje1 = 'Servicio Iniciado'")
                                                        eventlog_mail.WriteEntry("Servicio PrinoRel Iniciado")

                                                        'hilo registro
                                                        thread_registro = New Thread(AddressOf registro)
                                                        thread_registro.Start()

                                                        ' This is the only exit that leaves both threads
                                                        ' running. Every other Exit While below ends
                                                        ' start-up with no threads started.
                                                        Exit While
                                                    Else
                                                        If idioma = "English" Then
                                                            dbs.Execute("update smtp set estado = 'False', mensaje1 = 'Error Mail Server Configuration'")
                                                        Else
                                                            dbs.Execute("update smtp set estado = 'False', mensaje1 = 'Error Mail Server Configuration'")
                                                        End If
                                                        eventlog_mail.WriteEntry("Servicio No Iniciado")
                                                        Exit While
                                                    End If
                                                Else
                                                    If idioma = "English" Then
                                                        dbs.Execute("update smtp set estado = 'False', mensaje1 = 'Error Mail Server Configuration'")
                                                    Else
                                                        dbs.Execute("update smtp set estado = 'False', mensaje1 = 'Error Mail Server Configuration'")
                                                    End If
                                                    eventlog_mail.WriteEntry("Servicio No Iniciado")
                                                    Exit While
                                                End If
                                            Else
                                                If idioma = "English" Then
                                                    dbs.Execute("update smtp set estado = 'False', mensaje1 = 'Error Mail Server Configuration'")
                                                Else
                                                    dbs.Execute("update smtp set estado = 'False', mensaje1 = 'Error Mail Server Configuration'")
                                                End If
                                                eventlog_mail.WriteEntry("Servicio No Iniciado")
                                                Exit While
                                            End If
                                        Else
                                            If idioma = "English" Then
                                                dbs.Execute("update smtp set estado = 'False', mensaje1 = 'Error Mail Server Configuration'")
                                            Else
                                                dbs.Execute("update smtp set estado = 'False', mensaje1 = 'Error Mail Server Configuration'")
                                            End If
                                            eventlog_mail.WriteEntry("Servicio No Iniciado")
                                            Exit While
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            dbs.Execute("update smtp set estado = 'False', mensaje1 = 'Error Mail Server Configuration'")
                                        Else
                                            dbs.Execute("update smtp set estado = 'False', mensaje1 = 'Error Mail Server Configuration'")
                                        End If
                                        eventlog_mail.WriteEntry("Servicio No Iniciado")
                                        Exit While
                                    End If
                                Else
                                    If idioma = "English" Then
                                        dbs.Execute("update smtp set estado = 'False', mensaje1 = 'Error Mail Server Configuration'")
                                    Else
                                        dbs.Execute("update smtp set estado = 'False', mensaje1 = 'Error Mail Server Configuration'")
                                    End If
                                    eventlog_mail.WriteEntry("Servicio No Iniciado")
                                    Exit While
                                End If
                            Else
                                If idioma = "English" Then
                                    dbs.Execute("update smtp set estado = 'False', mensaje1 = 'Error Mail Server Configuration'")
                                Else
                                    dbs.Execute("update smtp set estado = 'False', mensaje1 = 'Error Mail Server Configuration'")
                                End If
                                eventlog_mail.WriteEntry("Servicio No Iniciado")
                                Exit While
                            End If
                        Else
                            ' Reached when carga_db returns False; the message written is the same
                            ' configuration error as for missing SMTP fields.
                            If idioma = "English" Then
                                dbs.Execute("update smtp set estado = 'False', mensaje1 = 'Error Mail Server Configuration'")
                            Else
                                dbs.Execute("update smtp set estado = 'False', mensaje1 = 'Error Mail Server Configuration'")
                            End If
                            eventlog_mail.WriteEntry("Servicio No Iniciado")
                            Exit While
                        End If
                    End If
                End If
                ' The 10-second pause applies only to passes that did not reach an Exit While.
                Thread.Sleep(10000)
            End While
        Catch ex As Exception
            ' An exception ends OnStart without retrying. It is logged to both the event log and
            ' errors_log, and no threads are started unless the exception came after they were.
            eventlog_mail.WriteEntry("Error Onstar " + ex.Message)
            errors_log(ex.Message, "Servicio Correo - correo - OnStart")
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Closes each recordset before the connection it was opened on: rst_registro and rst_correo
    ''' before dbs, and server_rst before serv_cn. State &gt; 0 means the object is not
    ''' adStateClosed (0), so Close is called only on objects that are open.
    ''' </summary>
    Protected Overrides Sub OnStop()
        ' Add code here to perform any tear-down necessary to stop your service.
        Try
            System.Windows.Forms.Application.ExitThread()
            ' Setting these fields to Nothing only drops the references held in this class.
            thread_correo = Nothing
            thread_registro = Nothing
            thread_send_mail = Nothing
            If Not rst_registro Is Nothing Then
                If rst_registro.State > 0 Then
                    rst_registro.Close()
                End If
                rst_registro = Nothing
            End If
            If Not rst_correo Is Nothing Then
                If rst_correo.State > 0 Then
                    rst_correo.Close()
                End If
                rst_correo = Nothing
            End If

            If Not server_rst Is Nothing Then
                If server_rst.State > 0 Then
                    server_rst.Close()
                End If
                server_rst = Nothing
            End If

            If Not serv_cn Is Nothing Then
                If serv_cn.State > 0 Then
                    serv_cn.Close()
                End If
                serv_cn = Nothing
            End If

            If Not dbs Is Nothing Then
                If dbs.State > 0 Then
                    dbs.Close()
                End If
                dbs = Nothing
            End If
        Catch ex As Exception
            eventlog_mail.WriteEntry("Error Onstop " + ex.Message)
            errors_log(ex.Message, "Servicio Correo - correo - OnStop")
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the Jet database stored at CommonApplicationData\tellatra\server.dll (for example
    ''' C:\ProgramData\tellatra\server.dll) and reads the language from the first serv_com row.
    ''' Errors go to errors_log and are swallowed, so OnStart carries on to carga_db. If the open
    ''' failed, server_rst stays closed, and the next OnStart pass that finds valida_service True
    ''' would call base_dat again.
    ''' </summary>
    Private Sub base_dat()
        Try
            Dim file_server As String = Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) + "\tellatra\server.dll"
            serv_cn = New ADODB.Connection
            serv_cn.Open("Provider = Microsoft.Jet.OLEDB.4.0; data source=" + file_server + ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD")
            ' server_rst is opened on serv_cn with an optimistic lock. OnStart uses its Closed
            ' state to decide whether base_dat needs to run.
            server_rst.Open("select * from serv_com", serv_cn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            ' idioma changes only when lenguaje holds text. A null or empty lenguaje keeps the
            ' value it already had, and every branch that tests idioma = "English" then takes its
            ' Spanish side.
            If IsDBNull(server_rst.Fields("lenguaje").Value) = False Then
                If server_rst.Fields("lenguaje").Value.ToString <> "" Then
                    idioma = server_rst.Fields("lenguaje").Value.ToString
                End If
            End If
        Catch ex As Exception
            errors_log(ex.Message, "Servicio Correo - correo - base_dat")
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Entry point of the thread that armar_correo starts when ssl_1 is "True". The slots of the
    ''' array are read in the order armar_correo fills them: 0 from, 1 to, 2 subject, 3 body, 4
    ''' server, 5 user, 6 password, 7 port. The message goes through the CDO COM object. Failures
    ''' are written to history through carga_hst_db and are never rethrown, so they do not reach the
    ''' worker thread.
    ''' </summary>
    Private Sub send_mail(ByVal array_mail As Object())
        ' The String array passed to Thread.Start arrives typed as Object(); each slot is
        ' converted back to String when it is read.
        Dim _from As String = array_mail(0)
        Dim _to As String = array_mail(1)
        Dim _subject As String = array_mail(2)
        Dim _body As String = array_mail(3)
        Dim _smtpserver As String = array_mail(4)
        Dim _usrsmtpserver As String = array_mail(5)
        Dim _passwordsmtpserver As String = array_mail(6)
        Dim _smtpserverport As String = array_mail(7)

        Try
            Dim myMail As Object
            ' CDO is late-bound through CreateObject, so its property and field names are checked
            ' only at run time.
            myMail = CreateObject("CDO.Message")
            myMail.From = _from
            myMail.To = _to
            myMail.Subject = _subject
            myMail.TextBody = _body
            ' A sendusing value of 2 makes CDO send over the network to the configured SMTP server
            ' and port, rather than through a local pickup directory.
            myMail.Configuration.Fields.Item("http://schemas.microsoft.com/cdo/configuration/sendusing") = "2"
            myMail.Configuration.Fields.Item("http://schemas.microsoft.com/cdo/configuration/smtpserver") = _smtpserver
            myMail.Configuration.Fields.Item("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate") = "1" 'or cdoBasic(with username and password)
            myMail.Configuration.Fields.Item("http://schemas.microsoft.com/cdo/configuration/sendusername") = _usrsmtpserver
            myMail.Configuration.Fields.Item("http://schemas.microsoft.com/cdo/configuration/sendpassword") = _passwordsmtpserver
            myMail.Configuration.Fields.Item("http://schemas.microsoft.com/cdo/configuration/smtpserverport") = _smtpserverport ' or 25
            myMail.Configuration.Fields.Item("http://schemas.microsoft.com/cdo/configuration/smtpusessl") = True
            myMail.Configuration.Fields.Item("http://schemas.microsoft.com/cdo/configuration/smtpconnectiontimeout") = 60
            ' The configuration fields take effect only after this Update, so it must come before
            ' Send.
            myMail.Configuration.Fields.update()

            'Send e-mail
            myMail.Send()
        Catch ex As Exception
            ' VB fills Err.Number from the COM exception's HRESULT. Each of the two codes checked
            ' here gets its own fixed history text; any other error is logged with the
            ' "Code:4003-" prefix, followed by its number and the exception message.
            If Err.Number = &H80040213 Then
                ' The empty If discards the Boolean that carga_hst_db returns; this pattern recurs
                ' wherever carga_hst_db is wrapped in an If.
                If carga_hst_db(Format(Now().ToUniversalTime().ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime().ToLocalTime(), DateFormat.ShortTime), "The server could not make the connection to your email account. Please check the information and try again") Then
                End If
            ElseIf Err.Number = &H8004020E Then
                If carga_hst_db(Format(Now().ToUniversalTime().ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime().ToLocalTime(), DateFormat.ShortTime), "The Email server has responded with an error: " & Err.Description & _
                          "Your message will not be sent, and your email is not properly set up. Please contact your email provider for assistance.") Then
                End If
            Else
                carga_hst_db(Format(Now().ToUniversalTime().ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime().ToLocalTime(), DateFormat.ShortTime), "An internal error has occured. Code:4003-" & Err.Number & " " & ex.Message)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Mail worker loop. Each pass handles at most the first row of correos, then writes the
    ''' heartbeat. Any exception that escapes is logged, the query is closed, and correo starts
    ''' again on a new thread to resume.
    ''' </summary>
    Private Sub correo()
        ' Declared outside the Try so that the outer Catch can still close the query after an
        ' exception.
        Dim correos_query As ADODB.Recordset
        ' Holds the row's full mail field, so every history entry for the row lists all of its
        ' addresses, not just the one being sent.
        Dim dir_mail_job As String
        Try
            While 1
                ' When the network is down, the pass writes a "not connected" history entry and
                ' then goes straight to the heartbeat, leaving the queue untouched.
                If My.Computer.Network.IsAvailable Then
                    'si el sistema no esta bloqueado
                    If valida_registro = False Then
                        dbs.Execute("update smtp set estado = 'False', mensaje1 = 'Registro Tellatra Bloqueado'")
                    Else
                        correos_query = New ADODB.Recordset
                        ' The whole table is opened, but each pass reads only the first row the
                        ' provider returns.
                        correos_query.Open("select * from correos;", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        If Not correos_query.EOF Then
                            ' And evaluates both sides. This is harmless here because
                            ' DBNull.ToString returns an empty string instead of throwing. Rows
                            ' whose cuenta is null or empty are neither sent nor deleted.
                            If IsDBNull(correos_query.Fields("cuenta").Value) = False And correos_query.Fields("cuenta").Value.ToString <> "" Then

                                Dim mail_adress As String = correos_query.Fields("mail").Value.ToString
                                Dim account As String = correos_query.Fields("cuenta").Value.ToString
                                dir_mail_job = mail_adress

                                Dim mail_ser As String
                                Dim id_correo As Double

                                mail_ser = ""
                                ' The id is read as text and converted to Double, and that Double
                                ' is then concatenated into the DELETE statements below.
                                id_correo = correos_query.Fields("id").Value.ToString

                                ' "@" marks the placeholder row inserted when the queue is empty.
                                ' It is deleted by id and the pass jumps straight to the
                                ' heartbeat.
                                If correos_query.Fields("cuenta").Value.ToString = "@" Then
                                    dbs.Execute("delete from correos where id = " & id_correo)
                                    correos_query.Close()
                                    GoTo siguiente_ciclo
                                End If

                                ' All the fields are copied into locals here because the row is
                                ' deleted before any mail is sent.
                                Dim tipo_emp As String = correos_query.Fields("tipo").Value.ToString
                                Dim acc_emp As String = correos_query.Fields("cuenta").Value.ToString
                                Dim nom_account_emp As String = correos_query.Fields("nom_cuenta").Value.ToString
                                Dim num_part_emp As String = correos_query.Fields("num_part").Value.ToString
                                Dim part_emp As String = correos_query.Fields("particion").Value.ToString
                                Dim desc_emp As String = correos_query.Fields("descripcion").Value.ToString
                                Dim fecha_emp As String = correos_query.Fields("fecha").Value.ToString
                                Dim hora_emp As String = correos_query.Fields("hora").Value.ToString
                                Dim url_emp As String = correos_query.Fields("url").Value.ToString
                                Dim url_cam_emp As String = ""

                                ' url_cam is optional: a null or empty value is sent as an empty
                                ' string after its label.
                                If IsDBNull(correos_query.Fields("url_cam").Value) = False Then
                                    If correos_query.Fields("url_cam").Value.ToString <> "" Then
                                        url_cam_emp = correos_query.Fields("url_cam").Value.ToString
                                    End If
                                End If

                                ' Deleting before sending means a row whose sends fail is not
                                ' retried; its failures show up only as history entries.
                                dbs.Execute("delete from correos where id = '" & id_correo & "'")

                                Dim numero As Integer = InStr(mail_adress, ";")
                                If numero > 0 Then
                                    mail_ser = Mid(mail_adress, 1, numero - 1)
                                End If


                                Dim word_account As String
                                Dim word_fecha As String
                                Dim word_hora As String
                                Dim word_nom_cuenta As String
                                Dim word_part As String
                                Dim word_num_part As String
                                Dim word_tipo_even As String
                                Dim word_zon_user As String
                                Dim word_url As String
                                Dim word_url_cam As String
                                ' The labels are passed to armar_correo alternating with their
                                ' values. Every English label except " Account Name: " has a
                                ' Spanish counterpart at the same position.
                                If idioma = "English" Then
                                    word_account = " Account: "
                                    word_fecha = " Date: "
                                    word_hora = " Time: "
                                    word_nom_cuenta = " Account Name: "
                                    word_part = " Partition: "
                                    word_num_part = "Partition Number: "
                                    word_tipo_even = " Event TyPe: "
                                    word_zon_user = "Zone Description and / or User: "
                                    word_url = "URL: "
                                    word_url_cam = "URL CAM: "
                                Else
                                    word_account = " Cuenta: "
                                    word_fecha = " Fecha: "
                                    word_hora = " Hora: "
                                    word_nom_cuenta = " Nombre de Cuenta: "
                                    word_part = " Partición: "
                                    word_num_part = " Número de Partición :"
                                    word_tipo_even = " Tipo de Evento: "
                                    word_zon_user = "Descripción de Zona y/o Usuario: "
                                    word_url = "URL: "
                                    word_url_cam = "URL CAM: "
                                End If

                                If InStr(mail_adress, ";") > 0 Then
                                    Try
                                        ' correo_empresa runs once per address, each time with the
                                        ' same account.
                                        Dim array_correo As String() = correo_empresa(account)
                                        ' "$@*" means correo_empresa found no company mail server
                                        ' or failed, so the global settings on rst_correo's
                                        ' current row are used instead. Otherwise the company
                                        ' values map as follows: 0 server, 1 port, 7 sender name,
                                        ' 6 message, 2 TLS flag, 5 sender address, 3 user, 4
                                        ' password.
                                        If array_correo(0).ToString = "$@*" Then
                                            If armar_correo(rst_correo.Fields("server").Value.ToString, rst_correo.Fields("Puerto").Value.ToString, _
                                                       mail_ser, rst_correo.Fields("empresa").Value.ToString, _
                                                       rst_correo.Fields("mensaje").Value.ToString, word_fecha, fecha_emp, word_hora, _
                                                       hora_emp, word_account, acc_emp, word_nom_cuenta, nom_account_emp, word_num_part, _
                                                       num_part_emp, word_part, part_emp, word_tipo_even, tipo_emp, word_zon_user, desc_emp, word_url, _
                                                       url_emp, word_url_cam, url_cam_emp, rst_correo.Fields("ssl_1").Value.ToString, rst_correo.Fields("correo").Value.ToString, _
                                                       rst_correo.Fields("Usuario").Value.ToString, rst_correo.Fields("clave").Value.ToString) Then

                                            End If
                                        Else
                                            armar_correo(array_correo(0), array_correo(1), mail_ser, array_correo(7), array_correo(6), _
                                                         word_fecha, fecha_emp, word_hora, _
                                                       hora_emp, word_account, acc_emp, word_nom_cuenta, nom_account_emp, word_num_part, _
                                                       num_part_emp, word_part, part_emp, word_tipo_even, tipo_emp, word_zon_user, desc_emp, word_url, _
                                                       url_emp, word_url_cam, url_cam_emp, array_correo(2), array_correo(5), _
                                                       array_correo(3), array_correo(4))
                                        End If
                                    Catch ex As Exception
                                        ' Catches errors from correo_empresa, from reading
                                        ' rst_correo, or from armar_correo's SmtpClient
                                        ' constructor, which runs outside armar_correo's own Try.
                                        ' For example, a Puerto of "" fails the conversion to
                                        ' Integer and is caught here.
                                        carga_hst_db(Format(Now().ToUniversalTime().ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime().ToLocalTime(), DateFormat.ShortTime), "Error Sent Mail Address (s): " + dir_mail_job + " - " + ex.Message)
                                        Err.Clear()
                                    Finally
                                        If idioma = "English" Then
                                            If carga_hst_db(Format(Now().ToUniversalTime().ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime().ToLocalTime(), DateFormat.ShortTime), "Sent Mail Address (s): " + dir_mail_job) Then
                                            End If
                                        Else
                                            carga_hst_db(Format(Now().ToUniversalTime().ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime().ToLocalTime(), DateFormat.ShortTime), "Correo Enviado Dirección(s): " + dir_mail_job)
                                        End If
                                    End Try

                                    ' Each pass searches for the next ";" after numero and sends
                                    ' the text between the two separators.
                                    While InStr(numero + 1, mail_adress, ";") > 0
                                        Dim numero_2 As Integer
                                        numero_2 = InStr(numero + 1, mail_adress, ";")
                                        mail_ser = Mid(mail_adress, numero + 1, numero_2 - (numero + 1))
                                        Try
                                            Dim array_correo As String() = correo_empresa(account)
                                            If array_correo(0).ToString = "$@*" Then
                                                If armar_correo(rst_correo.Fields("server").Value.ToString, rst_correo.Fields("Puerto").Value.ToString, _
                                                                   mail_ser, rst_correo.Fields("empresa").Value.ToString, _
                                                                   rst_correo.Fields("mensaje").Value.ToString, word_fecha, fecha_emp, word_hora, _
                                                                   hora_emp, word_account, acc_emp, word_nom_cuenta, nom_account_emp, word_num_part, _
                                                                   num_part_emp, word_part, part_emp, word_tipo_even, tipo_emp, word_zon_user, desc_emp, word_url, _
                                                                   url_emp, word_url_cam, url_cam_emp, rst_correo.Fields("ssl_1").Value.ToString, rst_correo.Fields("correo").Value.ToString, _
                                                                   rst_correo.Fields("Usuario").Value.ToString, rst_correo.Fields("clave").Value.ToString) Then

                                                End If
                                            Else
                                                armar_correo(array_correo(0), array_correo(1), mail_ser, array_correo(7), array_correo(6), _
                                                             word_fecha, fecha_emp, word_hora, _
                                                           hora_emp, word_account, acc_emp, word_nom_cuenta, nom_account_emp, word_num_part, _
                                                           num_part_emp, word_part, part_emp, word_tipo_even, tipo_emp, word_zon_user, desc_emp, word_url, _
                                                           url_emp, word_url_cam, url_cam_emp, array_correo(2), array_correo(5), _
                                                           array_correo(3), array_correo(4))
                                            End If
                                        Catch ex As Exception
                                            carga_hst_db(Format(Now().ToUniversalTime().ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime().ToLocalTime(), DateFormat.ShortTime), "Error Sent Mail Address (s): " + dir_mail_job + " - " + ex.Message)
                                            Err.Clear()
                                        Finally
                                            If idioma = "English" Then
                                                If carga_hst_db(Format(Now().ToUniversalTime().ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime().ToLocalTime(), DateFormat.ShortTime), "Sent Mail Address (s): " + dir_mail_job) Then
                                                End If
                                            Else
                                                carga_hst_db(Format(Now().ToUniversalTime().ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime().ToLocalTime(), DateFormat.ShortTime), "Correo Enviado Dirección(s): " + dir_mail_job)
                                            End If
                                        End Try
                                        numero = numero_2
                                    End While

                                    ' Takes the text after the last ";". The Try below sends it
                                    ' because numero is no longer 0.
                                    mail_ser = Mid(mail_adress, numero + 1, Len(mail_adress) - numero)

                                End If

                                Try
                                    ' numero is still 0 only when the field had no ";" at all, so
                                    ' the whole field is one address.
                                    If numero = 0 Then
                                        mail_ser = mail_adress
                                    End If

                                    ' The final address, or the only one, goes through the same
                                    ' company-or-global choice as the earlier ones.
                                    Dim array_correo As String() = correo_empresa(account)
                                    If array_correo(0).ToString = "$@*" Then
                                        If armar_correo(rst_correo.Fields("server").Value.ToString, rst_correo.Fields("Puerto").Value.ToString, _
                                                       mail_ser, rst_correo.Fields("empresa").Value.ToString, _
                                                       rst_correo.Fields("mensaje").Value.ToString, word_fecha, fecha_emp, word_hora, _
                                                       hora_emp, word_account, acc_emp, word_nom_cuenta, nom_account_emp, word_num_part, _
                                                       num_part_emp, word_part, part_emp, word_tipo_even, tipo_emp, word_zon_user, desc_emp, word_url, _
                                                       url_emp, word_url_cam, url_cam_emp, rst_correo.Fields("ssl_1").Value.ToString, rst_correo.Fields("correo").Value.ToString, _
                                                       rst_correo.Fields("Usuario").Value.ToString, rst_correo.Fields("clave").Value.ToString) Then

                                        End If
                                    Else
                                        armar_correo(array_correo(0), array_correo(1), mail_ser, array_correo(7), array_correo(6), _
                                                     word_fecha, fecha_emp, word_hora, _
                                                   hora_emp, word_account, acc_emp, word_nom_cuenta, nom_account_emp, word_num_part, _
                                                   num_part_emp, word_part, part_emp, word_tipo_even, tipo_emp, word_zon_user, desc_emp, word_url, _
                                                   url_emp, word_url_cam, url_cam_emp, array_correo(2), array_correo(5), _
                                                   array_correo(3), array_correo(4))
                                    End If
                                Catch ex As Exception
                                    carga_hst_db(Format(Now().ToUniversalTime().ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime().ToLocalTime(), DateFormat.ShortTime), "Error Sent Mail Address (s): " + dir_mail_job + " - " + ex.Message)
                                    Err.Clear()
                                Finally
                                    If idioma = "English" Then
                                        If carga_hst_db(Format(Now().ToUniversalTime().ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime().ToLocalTime(), DateFormat.ShortTime), "Sent Mail Address (s): " + dir_mail_job) Then
                                        End If
                                    Else
                                        carga_hst_db(Format(Now().ToUniversalTime().ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime().ToLocalTime(), DateFormat.ShortTime), "Correo Enviado Dirección(s): " + dir_mail_job)
                                    End If
                                End Try
                            End If
                        Else
                            ' An empty queue gets a placeholder row with cuenta '@'. A later pass
                            ' that reads it first deletes it, so while the queue is idle the
                            ' marker is inserted and removed over and over.
                            dbs.Execute("insert into correos(cuenta)values('@')")
                        End If
                        ' The query is closed on every pass that opened it, so the next pass
                        ' reopens it and sees the current first row.
                        If Not correos_query Is Nothing Then
                            If correos_query.State > 0 Then
                                correos_query.Close()
                            End If
                            correos_query = Nothing
                        End If
                    End If
                Else
                    If idioma = "English" Then
                        If carga_hst_db(Format(Now().ToUniversalTime().ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime().ToLocalTime(), DateFormat.ShortTime), "Not Connected Network Service, Verify Connections") Then
                        End If
                    Else
                        carga_hst_db(Format(Now().ToUniversalTime().ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime().ToLocalTime(), DateFormat.ShortTime), "No Esta Conectado el Servicio de Red, verifique las conexiones")
                    End If
                End If

siguiente_ciclo:
                ' The heartbeat sets control_servicios.correo to 'True' on every row, or inserts a
                ' row when the table is empty. Failures here are swallowed, so they never restart
                ' the worker.
                Dim rst_logs As New ADODB.Recordset
                Try
                    rst_logs.Open("select correo from control_servicios", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst_logs.EOF Then
                        dbs.Execute("update control_servicios set correo ='True'")
                    Else
                        dbs.Execute("insert into control_servicios(correo) values ('True')")
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not rst_logs Is Nothing Then
                        If rst_logs.State > 0 Then
                            rst_logs.Close()
                        End If
                        rst_logs = Nothing
                    End If
                End Try

            End While
        Catch ex As Exception
            ' Reached only by exceptions raised outside the per-address Try blocks, such as a
            ' failed open of correos or a failed delete. dir_mail_job still holds the last row
            ' read, which may be from an earlier pass.
            eventlog_mail.WriteEntry("Error Envio mail " + ex.Message)
            If idioma = "English" Then
                If carga_hst_db(Format(Now().ToUniversalTime().ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime().ToLocalTime(), DateFormat.ShortTime), "Could not Send the Mail: " + dir_mail_job + " - " + ex.Message) Then
                End If
            Else
                carga_hst_db(Format(Now().ToUniversalTime().ToLocalTime(), "yyyy-MM-dd"), FormatDateTime(Now().ToUniversalTime().ToLocalTime(), DateFormat.ShortTime), "No fue Posible Enviar al Buzón de: " + dir_mail_job + " - " + ex.Message)
            End If
            If Not correos_query Is Nothing Then
                If correos_query.State > 0 Then
                    correos_query.Close()
                End If
                correos_query = Nothing
            End If
            errors_log(ex.Message, "Servicio Correo - correo - correo")
            Err.Clear()
            ' The loop starts again on a new thread, and this one ends.
            thread_correo = New Thread(AddressOf correo)
            thread_correo.Start()
        End Try
    End Sub

    ''' <summary>
    ''' Finds the SMTP settings of the company that owns an account by following cliente.cuenta to
    ''' estacion, then est_empresas.num_est to id_empresa, then empresas.id. Slots 0 to 7 hold
    ''' server, port, TLS flag, user, password, sender address, message and sender name. When no row
    ''' is found at some step, or mail_add_emp is null or empty, or any error occurs, slot 0 is
    ''' "$@*" and slots 1 to 7 are empty strings.
    ''' </summary>
    Private Function correo_empresa(ByVal cuenta_m_emp As String) As String()
        Dim empresas_qsr As ADODB.Recordset
        Dim est_bol As ADODB.Recordset
        Dim cliente_rst As ADODB.Recordset
        ' Dim with an upper bound of 8 gives nine slots; slot 8 is never written and stays
        ' Nothing.
        Dim array_correo_empresas(8) As String

        Try
            cliente_rst = New ADODB.Recordset
            ' The account is quoted with its single quotes doubled. estacion and id_empresa are
            ' concatenated unquoted, so a null estacion yields "num_est = ", which fails to parse;
            ' the Catch then returns the "$@*" result.
            cliente_rst.Open("select cuenta,estacion from cliente where cuenta = '" + Replace(cuenta_m_emp, "'", "''") + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not cliente_rst.EOF Then
                est_bol = New ADODB.Recordset
                est_bol.Open("select id_empresa,num_est from est_empresas where num_est = " + cliente_rst.Fields("estacion").Value.ToString, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not est_bol.EOF Then
                    empresas_qsr = New ADODB.Recordset
                    empresas_qsr.Open("select id,mail_add_emp,mail_port_emp,tls_mail_emp,user_mail_emp,pass_mail_emp,account_mail_emp,msj_txt_mail_emp,nm_emp_mail_emp from empresas where id = " + est_bol.Fields("id_empresa").Value.ToString, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not empresas_qsr.EOF Then
                        If IsDBNull(empresas_qsr.Fields("mail_add_emp").Value) = False Then
                            If empresas_qsr.Fields("mail_add_emp").Value.ToString <> "" Then
                                array_correo_empresas(0) = empresas_qsr.Fields("mail_add_emp").Value.ToString
                                array_correo_empresas(1) = empresas_qsr.Fields("mail_port_emp").Value.ToString
                                array_correo_empresas(2) = empresas_qsr.Fields("tls_mail_emp").Value.ToString
                                array_correo_empresas(3) = empresas_qsr.Fields("user_mail_emp").Value.ToString
                                array_correo_empresas(4) = empresas_qsr.Fields("pass_mail_emp").Value.ToString
                                array_correo_empresas(5) = empresas_qsr.Fields("account_mail_emp").Value.ToString
                                array_correo_empresas(6) = empresas_qsr.Fields("msj_txt_mail_emp").Value.ToString
                                array_correo_empresas(7) = empresas_qsr.Fields("nm_emp_mail_emp").Value.ToString
                            ' Skips the "$@*" fill below, so the company values reach the caller.
                            ' The cleanup after the label still runs.
                            GoTo no_hay_correo
                            End If
                        End If
                    End If
                End If
            End If
            ' Reached whenever any of the lookups finds nothing, so the worker falls back to the
            ' global smtp row.
            array_correo_empresas(0) = "$@*"
            array_correo_empresas(1) = ""
            array_correo_empresas(2) = ""
            array_correo_empresas(3) = ""
            array_correo_empresas(4) = ""
            array_correo_empresas(5) = ""
            array_correo_empresas(6) = ""
            array_correo_empresas(7) = ""
no_hay_correo:
            ' The same three-way cleanup runs on both the normal path and the exception path. Each
            ' recordset may still be Nothing if an earlier lookup returned no row.
            If Not empresas_qsr Is Nothing Then
                If empresas_qsr.State > 0 Then
                    empresas_qsr.Close()
                End If
                empresas_qsr = Nothing
            End If

            If Not cliente_rst Is Nothing Then
                If cliente_rst.State > 0 Then
                    cliente_rst.Close()
                End If
                cliente_rst = Nothing
            End If

            If Not est_bol Is Nothing Then
                If est_bol.State > 0 Then
                    est_bol.Close()
                End If
                est_bol = Nothing
            End If
            Return array_correo_empresas
        Catch ex As Exception
            ' The error is recorded only in the event log. The caller gets the fallback result and
            ' cannot tell it apart from "no company settings".
            Err.Clear()
            If Not empresas_qsr Is Nothing Then
                If empresas_qsr.State > 0 Then
                    empresas_qsr.Close()
                End If
                empresas_qsr = Nothing
            End If

            If Not cliente_rst Is Nothing Then
                If cliente_rst.State > 0 Then
                    cliente_rst.Close()
                End If
                cliente_rst = Nothing
            End If

            If Not est_bol Is Nothing Then
                If est_bol.State > 0 Then
                    est_bol.Close()
                End If
                est_bol = Nothing
            End If

            eventlog_mail.WriteEntry("Error Correo Empresa: " + ex.Message)
            array_correo_empresas(0) = "$@*"
            array_correo_empresas(1) = ""
            array_correo_empresas(2) = ""
            array_correo_empresas(3) = ""
            array_correo_empresas(4) = ""
            array_correo_empresas(5) = ""
            array_correo_empresas(6) = ""
            array_correo_empresas(7) = ""
            Return array_correo_empresas
        End Try
    End Function

    ''' <summary>
    ''' Builds one alert message for one recipient from the label/value pairs and sends it by one of
    ''' two routes chosen by ssl_1_ac. No result is ever assigned, so it returns False on every
    ''' path, and callers do not act on the value.
    ''' </summary>
    Private Function armar_correo(ByVal server_ac As String, ByVal puerto_ac As String, _
                                  ByVal correo_des_ac As String, ByVal empresa_ac As String, _
                                  ByVal mensaje_emp_ac As String, ByVal fecha_m_ac As String, _
                                  ByVal fecha_r_ac As String, ByVal hora_m_ac As String, _
                                  ByVal hora_r_ac As String, ByVal cuenta_m_ac As String, _
                                  ByVal cuenta_ac As String, ByVal cuenta_nom_m_ac As String, ByVal nom_cuenta_ac As String, _
                                  ByVal part_num_m_ac As String, ByVal num_part_ac As String, _
                                  ByVal part_nom_m_ac As String, ByVal particion_ac As String, _
                                  ByVal tipo_m_ac As String, ByVal tipo_ac As String, _
                                  ByVal zon_user_m_ac As String, ByVal descripcion_ac As String, _
                                  ByVal url_m_ac As String, ByVal url_ac As String, _
                                  ByVal url_cam_m_ac As String, ByVal send_url_cam_ac As String, _
                                  ByVal ssl_1_ac As String, ByVal correo_ac As String, ByVal usr_svr_ac As String, ByVal pass_svr_ac As String) As Boolean

        ' puerto_ac is a String and is converted to Integer for the constructor. Because this line
        ' is outside the Try, a non-numeric port throws to the caller.
        Dim SmtpServer As New System.Net.Mail.SmtpClient(server_ac, puerto_ac)
        SmtpServer.UseDefaultCredentials = False

        Try
            ' Only the exact strings "False" and "True" are handled; any other value, such as
            ' "false" or "", sends nothing and reports no error.
            If ssl_1_ac = "False" Then

                Dim MyMailMessage As New System.Net.Mail.MailMessage()
                MyMailMessage.To.Add(correo_des_ac)
                ' The sender is written as "Name<address>", which MailAddress parses into a
                ' display name and an address.
                MyMailMessage.From = New MailAddress(empresa_ac + "<" + correo_ac + ">")
                MyMailMessage.Subject = tipo_ac
                ' The body is HTML, so the "<br><br>" pairs separate the lines while the NewLine
                ' characters have no visible effect. The order is message, date and time, account
                ' and name, partition number and partition, event type, zone or user, URL, and
                ' camera URL.
                MyMailMessage.Body = (mensaje_emp_ac) & _
                                     Environment.NewLine & "<br><br>" & fecha_m_ac & fecha_r_ac & hora_m_ac & hora_r_ac & Environment.NewLine & "<br><br>" & cuenta_m_ac & cuenta_ac & cuenta_nom_m_ac & nom_cuenta_ac & Environment.NewLine & Environment.NewLine & "<br><br>" & part_num_m_ac & num_part_ac & part_nom_m_ac & particion_ac & Environment.NewLine & Environment.NewLine & _
                                     "<br><br>" & tipo_m_ac & tipo_ac & Environment.NewLine & Environment.NewLine & "<br><br>" & zon_user_m_ac & descripcion_ac & Environment.NewLine & Environment.NewLine & "<br><br>" & url_m_ac & Environment.NewLine & url_ac & Environment.NewLine & "<br><br>" & url_cam_m_ac & Environment.NewLine & send_url_cam_ac

                MyMailMessage.IsBodyHtml = True
                ' These ServicePointManager settings apply to the whole process, not just this
                ' client, and stay in force for every later connection.
                System.Net.ServicePointManager.Expect100Continue = True
                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                SmtpServer.Credentials = New System.Net.NetworkCredential(usr_svr_ac, pass_svr_ac)
                ' With EnableSsl, SmtpClient switches the connection to TLS (version 1.2, per the
                ' line above) after connecting to the given port.
                SmtpServer.EnableSsl = True
                ' This callback is also process-wide. ValidarCertificado accepts a certificate
                ' only when there are no policy errors.
                System.Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidarCertificado
                ' Send is synchronous, so the worker waits here until the server accepts or
                ' rejects the message. Any exception is absorbed by the Catch below.
                SmtpServer.Send(MyMailMessage)
                MyMailMessage.Dispose()

            ElseIf ssl_1_ac = "True" Then

                ' The array order must match the slot order send_mail reads.
                Dim data_mail_delivery(8) As String

                data_mail_delivery(0) = empresa_ac + "<" + correo_ac + ">"
                data_mail_delivery(1) = correo_des_ac
                data_mail_delivery(2) = tipo_ac
                ' Plain text for CDO's TextBody: the same fields as the HTML body, with NewLine
                ' characters and no "<br>" tags.
                data_mail_delivery(3) = mensaje_emp_ac & Environment.NewLine & fecha_m_ac & fecha_r_ac & hora_m_ac & hora_r_ac & Environment.NewLine & cuenta_m_ac & cuenta_ac & cuenta_nom_m_ac & nom_cuenta_ac & Environment.NewLine & Environment.NewLine & part_num_m_ac & num_part_ac & part_nom_m_ac & particion_ac & Environment.NewLine & Environment.NewLine & tipo_m_ac & tipo_ac & Environment.NewLine & Environment.NewLine & zon_user_m_ac & descripcion_ac & Environment.NewLine & Environment.NewLine & url_m_ac & Environment.NewLine & url_ac & Environment.NewLine & url_cam_m_ac & Environment.NewLine & send_url_cam_ac
                data_mail_delivery(4) = server_ac
                data_mail_delivery(5) = usr_svr_ac
                data_mail_delivery(6) = pass_svr_ac
                data_mail_delivery(7) = puerto_ac

                ' Each message gets its own thread, and the worker does not wait for it. The
                ' caller's "sent" history entry is therefore written before the CDO send has
                ' finished, and any CDO failure is logged later by send_mail.
                thread_send_mail = New Thread(AddressOf send_mail)
                thread_send_mail.Start(data_mail_delivery)

            End If

        Catch ex As Exception
            ' Errors from both routes stop here, so the caller's Catch does not see them and
            ' writes no error history for them.
            Err.Clear()
        End Try

    End Function

    ' METODO DE VALIDACION DE CERTIFICADO ! IMPORTANTE
    Private Shared Function ValidarCertificado(ByVal sender As Object, ByVal certificate As X509Certificate, ByVal chain As X509Chain, ByVal sslPolicyErrors As SslPolicyErrors) As Boolean
        ' True only when the certificate chain and host name checks raised no error.
        Return sslPolicyErrors = SslPolicyErrors.None
    End Function

    ''' <summary>
    ''' Re-reads the registration row once a minute and publishes the result in valida_registro. An
    ''' estado of False sets valida_registro to False and ends the thread; that happens whether
    ''' serie is null or not, but a non-null empty serie skips the estado check. Nothing sets it
    ''' back to True until the service starts again.
    ''' </summary>
    Private Sub registro()
        Try
            While 1
                ' Requery refreshes the recordset to show current data, and only its first row is
                ' checked. An empty registro table makes the Fields access throw, which leads to
                ' the retry in the Catch.
                rst_registro.Requery()
                If IsDBNull(rst_registro.Fields("serie").Value) = False Then

                    If rst_registro.Fields("serie").Value.ToString() <> "" Then
                        If IsDBNull(rst_registro.Fields("estado").Value) = False Then

                            ' estado is compared with False through VB conversion, so values that
                            ' convert to False, such as 0, also block.
                            If rst_registro.Fields("estado").Value = False Then
                                valida_registro = False
                                Exit Sub
                            End If
                        End If
                    End If
                Else
                    If IsDBNull(rst_registro.Fields("estado").Value) = False Then

                        If rst_registro.Fields("estado").Value = False Then
                            valida_registro = False
                            Exit Sub
                        End If
                    End If
                End If
                ' Reached when estado is null or True, or when serie is a non-null empty string.
                valida_registro = True
                Thread.Sleep(60000)
            End While
        Catch ex As Exception
            Err.Clear()
            ' After an error it waits a minute and calls registro again on the same thread, so
            ' checking continues at the same pace.
            Thread.Sleep(60000)
            registro()
        End Try

    End Sub

    'UserService reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Disposes the designer's component container only during an explicit Dispose, then always
        ' lets ServiceBase release its own resources.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' Requerido por el Diseñador de componentes
    Private components As System.ComponentModel.IContainer

    ' NOTA: el Diseñador de componentes necesita el siguiente procedimiento
    ' Se puede modificar usando el Diseñador de componentes.  
    ' No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'correo
        '
        Me.ServiceName = "PrinoRel"

    End Sub

End Class

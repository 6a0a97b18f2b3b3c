Imports System.Globalization
Imports System.Reflection
Imports System.ServiceProcess
Imports System.Threading

' 007 MelteRex ("Tellatra Control"). Its start stops at the licence check (the disk serial is read through WMI, which
' Mono does not implement), so the workers it gates are run here directly, set up as OnStart sets them up.
Public Class MelteRexTests

    ' The service's workers run in a domain of their own, one a test, and stop when it ends (Quiet).
    Public Class Worker
        Inherits MarshalByRefObject
        Private ReadOnly service As New MelteRex.Control_Tellatra

        Public Sub New()
            CultureInfo.DefaultThreadCurrentCulture = New CultureInfo("es-ES")
            CultureInfo.DefaultThreadCurrentUICulture = New CultureInfo("es-ES")
            MelteRex.Module1.base_dat()
            MelteRex.Module1.base_datver()
            MelteRex.Module1.dbs = New ADODB.Connection
            MelteRex.Module1.carga_db(MelteRex.Module1.dbs, "tellatra")
            MelteRex.Module1.dbs_vigilancia = New ADODB.Connection
            MelteRex.Module1.carga_db(MelteRex.Module1.dbs_vigilancia, "vigilancia")
            MelteRex.Module1.fecha_mon = Format(Now, "dd/MM/yyyy")
            MelteRex.Module1.hora_mon = Format(Now, "HH:mm:ss")
        End Sub

        Private Function Find(name As String) As MethodInfo
            For Each t As Type In {GetType(MelteRex.Control_Tellatra), GetType(MelteRex.Module1).Assembly.GetType("MelteRex.control"), GetType(MelteRex.Module1)}
                Dim m As MethodInfo = t.GetMethod(name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance)
                If m IsNot Nothing Then Return m
            Next
            Throw New MissingMethodException(name)
        End Function

        ' Runs a worker's loop on a thread of its own, as OnStart starts it.
        Public Sub Start(name As String)
            Dim m As MethodInfo = Find(name)
            Dim t As New Thread(Sub()
                                    Try
                                        m.Invoke(If(m.IsStatic, Nothing, service), Nothing)
                                    Catch ex As TargetInvocationException
                                        ' At the end of the run Mono stops the workers and refuses the thread each
                                        ' restarts itself with.
                                    End Try
                                End Sub)
            t.IsBackground = True
            t.Start()
        End Sub

        Public Function [Call](name As String, ParamArray args As Object()) As Object
            Thread.CurrentThread.CurrentCulture = CultureInfo.DefaultThreadCurrentCulture
            Dim m As MethodInfo = Find(name)
            Dim all As Object() = args.Concat(Enumerable.Repeat(Type.Missing, m.GetParameters().Length - args.Length)).ToArray()
            Return m.Invoke(If(m.IsStatic, Nothing, service), all)
        End Function

        ' A test's workers stop for good when it ends: their connections are taken and kept (the ADODB stand-in locks
        ' each while it runs a statement), so they wait in managed code, out of ODBC, and touch no later test's rows.
        ' The domain is not unloaded: Mono fails the whole process when the unload aborts a thread inside an ODBC call.
        Public Sub Quiet()
            MelteRex.Module1.base_ver = Nothing
            Threading.Monitor.Enter(MelteRex.Module1.dbs)
            Threading.Monitor.Enter(MelteRex.Module1.dbs_vigilancia)
        End Sub
    End Class

    Private Shared Sub Run(body As Action(Of Worker))
        Dim domain As AppDomain = AppDomain.CreateDomain("MelteRex", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Dim w As Worker = CType(domain.CreateInstanceAndUnwrap(GetType(Worker).Assembly.FullName, GetType(Worker).FullName), Worker)
        Try
            body(w)
        Finally
            w.Quiet()
            Clear()
        End Try
    End Sub

    Private Shared ReadOnly cuentaTables As String() = {"temporales", "temporales_bkp", "temporales_web", "horario", "apertura", "cierre", "particiones", "autotest", "deshabilitada", "recordatorio"}
    Private Shared ReadOnly vigilanciaTables As String() = {"control_ingreso", "ingreso", "no_ingreso", "control_reportes", "reportes_vig", "no_reportes"}

    Private Shared Sub Clear()
        For Each t As String In cuentaTables
            Db.Exec("delete from " & t & " where cuenta_mst like 'T7%'")
        Next
        For Each t As String In vigilanciaTables
            Db.Exec("delete from " & t & " where cuenta_mst like 'T7%'", "vigilancia")
        Next
        Db.Exec("delete from cliente where cuenta like 'T7%'")
        Db.Exec("delete from polling where cuenta like 'T7%'")
        Db.Exec("delete from receiber_serial where trama like 'S100[#T7%'")
        Db.Exec("delete from estaciones where numero = '97'")
        Db.Exec("delete from deshabilita_est where numero = '97'")
    End Sub

    Private ReadOnly firstError As String

    Public Sub New()
        Clear()
        firstError = If(Db.Scalar("select max(id) from errors_hst", "errors_log"), "0")
    End Sub

    Private Shared Function Day(Optional days As Integer = 0) As String
        Return Format(Now.AddDays(days), "dd/MM/yyyy")
    End Function

    Private Shared Function At(minutes As Integer) As String
        Return Format(Now.AddMinutes(minutes), "HH:mm:ss")
    End Function

    Private Shared Function Count(table As String, where As String, Optional database As String = "tellatra") As Integer
        Return CInt(Db.Scalar("select count(*) from " & table & " where " & where, database))
    End Function

    Private Function ErrorsSince(evento As String) As Integer
        Return Count("errors_hst", "id > " & firstError & " and evento like '" & evento & "%'", "errors_log")
    End Function

    ' An event raised through busca_falto_dlg or temp_dat_id into temporales.
    Private Shared Function Events(cuenta As String, codigo As String) As Integer
        Return Count("temporales", "cuenta_mst = '" & cuenta & "' and codigo = '" & codigo & "'")
    End Function

    ' Waits for a worker's pass: its control_servicios flag, reset first, is set again at the end of each pass.
    Private Shared Function Heartbeat(flag As String) As Boolean
        Return Db.WaitFor(Function() Count("control_servicios", flag & " = 'True'") > 0, 20)
    End Function

    ' A schedule (horario) whose first interval is the same every day of the week.
    Private Shared Sub Schedule(cuenta As String, opened As String, apertura As String, cierre As String, Optional retardo As String = "00:00:00")
        Dim cols As String = "cuenta_mst,num_part,particion,nom_cuenta,apertura,activo1,activo2"
        Dim vals As String = "'" & cuenta & "','001','PART " & cuenta & "','NOMBRE " & cuenta & "','" & opened & "','True','False'"
        For Each d As String In {"lun", "mar", "mie", "jue", "vie", "sab", "dom"}
            cols &= "," & d & "_ap1," & d & "_ci1,ret_sal_" & d
            vals &= ",'" & apertura & "','" & cierre & "','" & retardo & "'"
        Next
        Db.Exec("insert into horario (" & cols & ") values (" & vals & ")")
    End Sub

    ' The licence check: the service starts, and its start stops at the disk serial (WMI), so no worker runs.
    <Fact>
    Public Sub LicenceCheckFailsClosedAtStart()
        Dim service As New ServiceController("Tellatra Control")
        service.Start()
        Try
            Assert.True(Db.WaitFor(Function() ErrorsSince("Servicio Control - Control_tellatra - OnStart") = 1, 60))
            Assert.Equal("The method or operation is not implemented.", Db.Scalar("select mensaje from errors_hst where id > " & firstError & " and evento = 'Servicio Control - Control_tellatra - OnStart'", "errors_log"))
            service.Refresh()
            Assert.Equal(ServiceControllerStatus.Running, service.Status)
        Finally
            Db.StopAndWait(service)
        End Try
    End Sub

    ' Polling: a device that answers again gets a recovery frame (it had failed); one that does not answer for six
    ' pings gets a failure frame; polling.falla follows.
    <Fact>
    Public Sub PollingWritesFailureAndRecoveryFrames()
        Db.Exec("insert into polling (cuenta, ip1, ip2, ip3, ip4, activo, falla) values ('T7N1', '127', '0', '0', '1', 'True', 'True'), ('T7N2', '192', '0', '2', '250', 'True', 'False')")
        Run(Sub(w)
                w.Start("polling")
                Assert.True(Db.WaitFor(Function() Count("receiber_serial", "trama = 'S100[#T7N1|NYK*127.0.0.1*]" & Chr(20) & "' and tipo = '1' and canal = 'POLLING'") = 1, 30))
                Assert.True(Db.WaitFor(Function() Count("receiber_serial", "trama = 'S100[#T7N2|NYC*192.0.2.250*]" & Chr(20) & "' and tipo = '1' and canal = 'POLLING'") = 1, 240))
                Assert.Equal("False", Db.Scalar("select falla from polling where cuenta = 'T7N1'"))
                Assert.Equal("True", Db.Scalar("select falla from polling where cuenta = 'T7N2'"))
            End Sub)
    End Sub

    ' Opening/closing control: between the opening and the closing time of today's schedule, with no opening
    ' received, APNR is raised once; an account opened (horario.apertura 1) gets none.
    <Fact>
    Public Sub MissingOpeningRaisesApnr()
        Schedule("T7A1", "0", At(-120), At(120))
        Schedule("T7A2", "1", At(-120), At(120))
        Db.Exec("update control_servicios set crt_aper_cie = 'False'")
        Run(Sub(w)
                w.Start("crt_aper_cie")
                Assert.True(Db.WaitFor(Function() Events("T7A1", "APNR") = 1, 20))
                Assert.True(Heartbeat("crt_aper_cie"))
                Thread.Sleep(2000)
                Assert.Equal("6", Db.Scalar("select prioridad from temporales where cuenta_mst = 'T7A1' and codigo = 'APNR' and tipo = 'APERTURA NO RECIBIDA'"))
                Assert.Equal(1, Events("T7A1", "APNR"))
                Assert.Equal(0, Events("T7A2", "APNR"))
            End Sub)
    End Sub

    ' On a holiday (feriado.fecha_fer is today) no opening is missed.
    <Fact>
    Public Sub HolidayRaisesNoApnr()
        Schedule("T7A1", "0", At(-120), At(120))
        Db.Exec("insert into feriado (fecha_fer, motivo) values ('" & Day() & "', 'T7')")
        Db.Exec("update control_servicios set crt_aper_cie = 'False'")
        Try
            Run(Sub(w)
                    w.Start("crt_aper_cie")
                    Assert.True(Heartbeat("crt_aper_cie"))
                    Thread.Sleep(2000)
                    Assert.Equal(0, Events("T7A1", "APNR"))
                End Sub)
        Finally
            Db.Exec("delete from feriado where motivo = 'T7'")
        End Try
    End Sub

    ' An opened account that has not closed: CINR once its closing time plus the closing tolerance (ret_sal) has
    ' passed, not before.
    <Fact>
    Public Sub MissingClosingRaisesCinrAfterTolerance()
        Schedule("T7C1", "1", At(-240), At(-40), "00:30:00")
        Schedule("T7C2", "1", At(-240), At(-10), "00:30:00")
        Db.Exec("update control_servicios set crt_aper_cie = 'False'")
        Run(Sub(w)
                w.Start("crt_aper_cie")
                Assert.True(Db.WaitFor(Function() Events("T7C1", "CINR") = 1, 20))
                Assert.True(Heartbeat("crt_aper_cie"))
                Thread.Sleep(2000)
                Assert.Equal(0, Events("T7C2", "CINR"))
            End Sub)
    End Sub

    ' Late-closing control: an opening received today whose closing delay (ret_cie_<day>) has run out without a
    ' closing raises CINR; one still inside its delay does not.
    <Fact>
    Public Sub LateClosingRaisesCinr()
        For Each c As String In {"T7L1", "T7L2"}
            Db.Exec("insert into horario (cuenta_mst, num_part, particion, nom_cuenta, apertura, ret_cie_activo, ret_cie_lun, ret_cie_mar, ret_cie_mie, ret_cie_jue, ret_cie_vie, ret_cie_sab, ret_cie_dom) values ('" & c & "', '001', 'PART', 'NOMBRE', '1', 'True', '01:00:00', '01:00:00', '01:00:00', '01:00:00', '01:00:00', '01:00:00', '01:00:00')")
        Next
        Db.Exec("insert into apertura (cuenta_mst, num_part, apertura, fecha, hora) values ('T7L1', '001', '1', '" & Day() & "', '" & At(-120) & "'), ('T7L2', '001', '1', '" & Day() & "', '" & At(-30) & "')")
        Db.Exec("update control_servicios set busca_falla_retardo_cierres = 'False'")
        Run(Sub(w)
                w.Start("busca_falla_retardo_cierres")
                Assert.True(Db.WaitFor(Function() Events("T7L1", "CINR") = 1, 20))
                Assert.True(Heartbeat("busca_falla_retardo_cierres"))
                Assert.Equal(0, Events("T7L2", "CINR"))
            End Sub)
    End Sub

    ' A pending APNR is closed when today's opening arrives: written to the account's history when the opening came
    ' after the event, only removed when it came before.
    <Fact>
    Public Sub ReceivedOpeningClosesPendingApnr()
        For Each c As String In {"T7E1", "T7E2"}
            Db.Exec("drop table if exists hst_Tellatra.t_" & c & "historia")
            Db.Exec("insert into temporales (fecha, hora, cuenta_mst, nom_cuenta, particion, num_part, tipo, prioridad, codigo, descripcion, receptor, linea) values ('" & Day() & "', '" & At(-60) & "', '" & c & "', 'NOMBRE', 'PART', '001', 'APERTURA NO RECIBIDA', '6', 'APNR', 'APERTURA NO RECIBIDA', '0', '0')")
        Next
        Db.Exec("insert into apertura (cuenta_mst, num_part, apertura, fecha, hora) values ('T7E1', '001', '1', '" & Day() & "', '" & At(-1) & "'), ('T7E2', '001', '1', '" & Day() & "', '" & At(-90) & "')")
        Db.Exec("update control_servicios set elimina_ape_cie = 'False'")
        Run(Sub(w)
                w.Start("elimina_ape_cie")
                Assert.True(Db.WaitFor(Function() Count("temporales", "cuenta_mst like 'T7E%'") = 0, 20))
                Assert.True(Heartbeat("elimina_ape_cie"))
                Assert.Equal("APNR", Db.Scalar("select codigo from t_T7E1historia", "hst_Tellatra"))
                Assert.Null(Db.Scalar("select table_name from information_schema.tables where table_name = 't_T7E2historia'"))
            End Sub)
    End Sub

    ' Autotest: a test not received within its interval plus the 5:59 margin raises ATNR and restarts the count;
    ' one still inside the margin does not.
    <Fact>
    Public Sub OverdueAutotestRaisesAtnr()
        Db.Exec("insert into autotest (cuenta_mst, nom_cuenta, num_part, particion, hor_ini, intervalo, fecha) values ('T7T1', 'NOMBRE', '001', 'PART', '" & At(-37) & "', '00:30:00', '" & Day() & "'), ('T7T2', 'NOMBRE', '001', 'PART', '" & At(-35) & "', '00:30:00', '" & Day() & "')")
        Db.Exec("update control_servicios set autotest = 'False'")
        Run(Sub(w)
                w.Start("autotest")
                Assert.True(Db.WaitFor(Function() Events("T7T1", "ATNR") = 1, 20))
                Assert.True(Heartbeat("autotest"))
                Thread.Sleep(2000)
                Assert.Equal("3", Db.Scalar("select prioridad from temporales where cuenta_mst = 'T7T1' and codigo = 'ATNR' and tipo = 'AUTOTEST NO RECIBIDO'"))
                Assert.True(String.Compare(Db.Scalar("select hor_ini from autotest where cuenta_mst = 'T7T1'"), At(-1)) >= 0)
                Assert.Equal(0, Events("T7T2", "ATNR"))
            End Sub)
    End Sub

    ' When the account's station is disabled, a missed autotest goes to the account's own history table.
    <Fact>
    Public Sub AutotestOfDisabledStationGoesToAccountHistory()
        Db.Exec("drop table if exists hst_Tellatra.t_T7T3historia")
        Db.Exec("insert into cliente (cuenta, nombre, estacion) values ('T7T3', 'CLIENTE', '97')")
        Db.Exec("insert into estaciones (numero) values ('97')")
        Db.Exec("insert into deshabilita_est (numero) values ('97')")
        Db.Exec("insert into autotest (cuenta_mst, nom_cuenta, num_part, particion, hor_ini, intervalo, fecha) values ('T7T3', 'NOMBRE T7T3', '001', 'PART', '" & At(-60) & "', '00:30:00', '" & Day() & "')")
        Run(Sub(w)
                w.Start("autotest")
                Assert.True(Db.WaitFor(Function() Db.Scalar("select codigo from t_T7T3historia", "hst_Tellatra") = "ATNR", 20))
                Assert.Equal(0, Events("T7T3", "ATNR"))
            End Sub)
    End Sub

    ' Inactivity: a partition silent for more days than its inactividad raises TIEX and its count restarts today; one
    ' silent for exactly that many days does not.
    <Fact>
    Public Sub InactivityRaisesTiexAfterItsDays()
        Db.Exec("insert into particiones (cuenta_mst, num_part, nom_cuenta, particion, inactividad, fecha_inact) values ('T7I1', '001', 'NOMBRE', 'PART', '3', '" & Day(-4) & "'), ('T7I2', '001', 'NOMBRE', 'PART', '3', '" & Day(-3) & "')")
        Db.Exec("update control_servicios set inactividad = 'False'")
        Run(Sub(w)
                w.Start("inactividad")
                Assert.True(Db.WaitFor(Function() Events("T7I1", "TIEX") = 1, 20))
                Assert.True(Heartbeat("inactividad"))
                Assert.Equal(Day(), Db.Scalar("select fecha_inact from particiones where cuenta_mst = 'T7I1'"))
                Assert.Equal(0, Events("T7I2", "TIEX"))
                Assert.Equal(Day(-3), Db.Scalar("select fecha_inact from particiones where cuenta_mst = 'T7I2'"))
            End Sub)
    End Sub

    ' Guard check-in: a shift due today without a check-in (ingreso) raises VIGF and is noted in no_ingreso; a guard
    ' who checked in raises nothing; yesterday's miss is cleared, so today's raises again.
    <Fact>
    Public Sub MissingCheckInRaisesVigf()
        For Each c As String In {"T7V1", "T7V2", "T7V3"}
            Db.Exec("insert into control_ingreso (hora, cuenta_mst, cliente, empresa, turno, puestos, lunes, martes, miercoles, jueves, viernes, sabado, domingo, estacion) values ('" & At(-60) & "', '" & c & "', 'CLIENTE', 'EMP', '1', 'P1', 'True', 'True', 'True', 'True', 'True', 'True', 'True', '0')", "vigilancia")
        Next
        Db.Exec("insert into ingreso (cuenta_mst, fecha, turno, puestos) values ('T7V2', '" & Format(Now, "yyyy-MM-dd HH:mm") & "', '1', 'P1')", "vigilancia")
        Db.Exec("insert into no_ingreso (cuenta_mst, fecha, turno, puesto) values ('T7V3', '" & Format(Now.AddDays(-1), "dd-MM-yyyy HH:mm:ss") & "', '1', 'P1')", "vigilancia")
        Run(Sub(w)
                w.Start("vig_ctr_ing")
                Assert.True(Db.WaitFor(Function() Events("T7V1", "VIGF") = 1 AndAlso Events("T7V3", "VIGF") = 1, 20))
                Thread.Sleep(1000)
                Assert.Equal("2", Db.Scalar("select prioridad from temporales where cuenta_mst = 'T7V1' and codigo = 'VIGF'"))
                Assert.Equal(1, Count("no_ingreso", "cuenta_mst = 'T7V1' and turno = '1' and puesto = 'P1'", "vigilancia"))
                Assert.Equal(0, Events("T7V2", "VIGF"))
                Assert.Equal(1, Count("ingreso", "cuenta_mst = 'T7V2'", "vigilancia"))
                Assert.Equal(Format(Now, "dd-MM-yyyy"), Db.Scalar("select left(fecha, 10) from no_ingreso where cuenta_mst = 'T7V3'", "vigilancia"))
                Assert.Equal(0, ErrorsSince("Control de Eventos - control - vig_crt_ing"))
            End Sub)
    End Sub

    ' Guard reports: inside a report window, a post seen for the first time is tracked in reportes_vig (due again
    ' after its interval) and raises VIGR once; its later checks run without error.
    <Fact>
    Public Sub MissingReportRaisesVigr()
        Db.Exec("insert into control_reportes (cuenta_mst, cliente, hora_ini, hora_fin, intervalo, puesto, empresa, estacion) values ('T7W1', 'CLIENTE', '" & At(-60) & "', '" & At(60) & "', '00:30:00', 'P1', 'EMP-7', '0')", "vigilancia")
        Run(Sub(w)
                w.Start("vig_report")
                Assert.True(Db.WaitFor(Function() Events("T7W1", "VIGR") = 1, 20))
                Thread.Sleep(2000)
                Assert.Equal("6", Db.Scalar("select prioridad from temporales where cuenta_mst = 'T7W1' and codigo = 'VIGR'"))
                Assert.Equal(Format(Now, "dd-MM-yyyy") & " 7", Db.Scalar("select concat(fecha, ' ', id_emp) from reportes_vig where cuenta_mst = 'T7W1' and puesto = 'P1'", "vigilancia"))
                Assert.Equal(1, Count("no_reportes", "cuenta_mst = 'T7W1' and puesto = 'P1' and intervalo = '00:30:00'", "vigilancia"))
                Assert.Equal(1, Events("T7W1", "VIGR"))
                Assert.Equal(0, ErrorsSince("Control de Eventos - control - vig_crt_repo"))
            End Sub)
    End Sub

    ' A post missing again while its earlier miss is still listed (no_reportes) raises VIGR and moves the listed
    ' interval on.
    <Fact>
    Public Sub RepeatedReportMissUpdatesItsRow()
        Db.Exec("insert into control_reportes (cuenta_mst, cliente, hora_ini, hora_fin, intervalo, puesto, empresa, estacion) values ('T7W2', 'CLIENTE', '" & At(-60) & "', '" & At(60) & "', '00:30:00', 'P1', 'EMP-7', '0')", "vigilancia")
        Db.Exec("insert into no_reportes (cuenta_mst, cliente, intervalo, puesto, empresa) values ('T7W2', 'CLIENTE', '00:30:00', 'P1', 'EMP-7')", "vigilancia")
        Run(Sub(w)
                w.Start("vig_report")
                Assert.True(Db.WaitFor(Function() Events("T7W2", "VIGR") = 1, 20))
                Assert.Equal(1, Count("no_reportes", "cuenta_mst = 'T7W2'", "vigilancia"))
                Assert.True(String.Compare(Db.Scalar("select intervalo from no_reportes where cuenta_mst = 'T7W2'", "vigilancia"), At(29)) >= 0)
            End Sub)
    End Sub

    ' Backup: when the last backup is older than its interval, every listed schema is dumped with mysqldump into
    ' backup.ubicacion_back, through the batch files the service writes, and the backup date becomes today.
    <Fact>
    Public Sub DueBackupLeavesDumpFiles()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "t007_backup")
        If IO.Directory.Exists(folder) Then IO.Directory.Delete(folder, True)
        Db.Exec("delete from backup")
        Db.Exec("insert into backup (intervalo, fecha, ubicacion_back) values ('1', '" & Day(-3) & "', '" & folder & "')")
        Try
            Run(Sub(w) w.Call("backup_db"))
            Assert.Equal(Day(), Db.Scalar("select fecha from backup"))
            Assert.True(IO.File.Exists(IO.Path.Combine(folder, "tellatra.sql")))
            Assert.Contains("CREATE TABLE `no_ingreso`", IO.File.ReadAllText(IO.Path.Combine(folder, "vigilancia.sql")))
        Finally
            Db.Exec("delete from backup")
            If IO.Directory.Exists(folder) Then IO.Directory.Delete(folder, True)
        End Try
    End Sub

    ' The backup pass first purges notification history older than 90 days; the 90th day back stays.
    <Fact>
    Public Sub BackupPassPurgesHistoryOlderThan90Days()
        For Each t As String In {"correos_hst", "sms_msj_hst", "whats_msj_hst"}
            Db.Exec("insert into " & t & " (fecha, mensaje) values ('" & Format(Now.AddDays(-90), "yyyy-MM-dd") & "', 'T7 keep'), ('" & Format(Now.AddDays(-91), "yyyy-MM-dd") & "', 'T7 drop')")
        Next
        Run(Sub(w) w.Call("resta_db_fecha"))
        For Each t As String In {"correos_hst", "sms_msj_hst", "whats_msj_hst"}
            Assert.Equal("T7 keep", Db.Scalar("select group_concat(mensaje) from " & t & " where mensaje like 'T7 %'"))
            Db.Exec("delete from " & t & " where mensaje like 'T7 %'")
        Next
    End Sub

    ' Staged events (temporales_bkp, temporales_web) marked reg_estacion 'False' go back into temporales under their
    ' indice; others stay staged and are marked 'False' for the next pass.
    <Fact>
    Public Sub StagedEventsReturnToTemporales()
        Db.Exec("insert into temporales_bkp (cuenta_mst, fecha, hora, codigo, prioridad, reg_estacion) values ('T7K1', '" & Day() & "', '10:00:00', 'BA', '1', 'False'), ('T7K3', '" & Day() & "', '10:00:00', 'BA', '1', 'True')")
        Db.Exec("insert into temporales_web (cuenta_mst, fecha, hora, codigo, prioridad, reg_estacion) values ('T7K2', '" & Day() & "', '10:00:00', 'BA', '1', 'False')")
        Dim bkp As String = Db.Scalar("select indice from temporales_bkp where cuenta_mst = 'T7K1'")
        Dim web As String = CStr(CLng(bkp) + 10)
        Db.Exec("update temporales_web set indice = " & web & " where cuenta_mst = 'T7K2'")
        Db.Exec("delete from temporales where indice in (" & bkp & ", " & web & ")")
        Run(Sub(w)
                w.Start("retorno_tmp")
                Assert.True(Db.WaitFor(Function() Count("temporales_bkp", "cuenta_mst = 'T7K3' and reg_estacion = 'False'") = 1, 20))
                Assert.Equal("T7K1", Db.Scalar("select cuenta_mst from temporales where indice = " & bkp))
                Assert.Equal("T7K2", Db.Scalar("select cuenta_mst from temporales where indice = " & web))
                Assert.Equal(0, Count("temporales_bkp", "cuenta_mst = 'T7K1'") + Count("temporales_web", "cuenta_mst = 'T7K2'"))
                Assert.Equal(0, Events("T7K3", "BA"))
            End Sub)
    End Sub

    ' Opening attention: an opening waiting for attention (estado 'O', prioridad 9) on a partition with ctr_apertura
    ' is counted on each pass and after three passes replaced by a priority 2 copy with the timeout note.
    <Fact>
    Public Sub UnattendedOpeningIsEscalated()
        Db.Exec("insert into particiones (cuenta_mst, num_part, ctr_apertura) values ('T7O1', '001', 'True')")
        Db.Exec("insert into temporales (fecha, hora, cuenta_mst, nom_cuenta, particion, num_part, tipo, prioridad, codigo, descripcion, estado, comentario) values ('" & Day() & "', '10:00:00', 'T7O1', 'NOMBRE', 'PART', '001', 'APERTURA', '9', 'OP', 'APERTURA', 'O', 'Nota')")
        Run(Sub(w)
                For i As Integer = 1 To 3
                    w.Call("revisa_apertura")
                Next
                Assert.Equal("3", Db.Scalar("select contador_ap from temporales where cuenta_mst = 'T7O1'"))
                w.Call("revisa_apertura")
                Assert.Equal("2", Db.Scalar("select prioridad from temporales where cuenta_mst = 'T7O1'"))
                Assert.Contains("Tiempo de Espera de Atención de Apertura Excedida", Db.Scalar("select comentario from temporales where cuenta_mst = 'T7O1'"))
            End Sub)
    End Sub

    ' Reminders: those whose end date (fecha_fin) has passed are removed; today's stay.
    <Fact>
    Public Sub ExpiredRemindersAreRemoved()
        Db.Exec("insert into recordatorio (cuenta_mst, fecha_fin) values ('T7R1', '" & Day(-1) & "'), ('T7R1', '" & Day() & "')")
        Run(Sub(w)
                w.Start("limpiar_recordatorios")
                Assert.True(Db.WaitFor(Function() Count("recordatorio", "cuenta_mst = 'T7R1'") = 1, 15))
                Assert.Equal(Day(), Db.Scalar("select fecha_fin from recordatorio where cuenta_mst = 'T7R1'"))
            End Sub)
    End Sub

    ' A history row that cannot be written (receptor longer than its column) is tried once more and logged; it does
    ' not retry without end.
    <Fact>
    Public Sub FailedHistoryIsRetriedOnce()
        Run(Sub(w) w.Call("hist_dat", "T7H1", "001", "XX", "TIPO", 6, "DESC", "NOMBRE", "PART", Now, Now, "NOTA", "TOOLONG", "0"))
        Assert.Equal(2, ErrorsSince("Servicio Control - Module1 - hist_dat"))
        Db.Exec("drop table if exists hst_Tellatra.t_T7H1historia")
    End Sub
End Class

Imports System.ServiceProcess

' 001 EventosTellatra ("Tellatra Eventos"). The service is started once, as the service manager starts it; each test
' writes receiver frames into receiber_serial as 009 writes them and waits for the rows the event module writes.
' Accounts 9E01 (in service), 9E02 (disabled), 9E03 (partner company), 9E99 (unknown); station 901; code table 9E0.
Public Class EventosTellatraTests
    Implements IClassFixture(Of EventosTellatraTests.Servicio)

    Public Class Servicio
        Implements IDisposable

        Public Sub New()
            Limpia()
            Db.Exec("insert into estaciones (numero) values ('901')")
            Db.Exec("insert into cliente (cuenta,nombre,estacion) values ('9E01','CLIENTE PRUEBA','901'),('9E02','CLIENTE DESH','901')")
            Db.Exec("insert into particiones (cuenta_mst,num_part,nom_cuenta,particion,tabla) values ('9E01','001','CLIENTE PRUEBA','OFICINA','9E0'),('9E02','001','CLIENTE DESH','BODEGA','9E0')")
            Db.Exec("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,procedimiento,autotest,entrada,salida,nin_tra,no_busca_zona) values " &
                    "('9E0','PRUEBA','E130..E139','ALARMA DE ROBO','ROBO',1,'LLAMAR A LA POLICIA','False','False','False','False','False')," &
                    "('9E0','PRUEBA','BA()','ROBO SIA','ROBO SIA',1,'','False','False','False','False','False')," &
                    "('9E0','PRUEBA','E401','APERTURA POR USUARIO','APERTURA',5,'','False','True','False','False','False')," &
                    "('9E0','PRUEBA','R401','CIERRE POR USUARIO','CIERRE',5,'','False','False','True','False','False')," &
                    "('9E0','PRUEBA','E602','TEST PERIODICO','TEST PERIODICO',9,'','True','False','False','False','False')")
            Db.Exec("insert into zonas (cuenta_mst,num_part,zona,descripcion,inactiva) values ('9E01','001','3','PUERTA PRINCIPAL','False')")
            Db.Exec("insert into usuarios (cuenta_mst,num_part,usr,nombre) values ('9E01','001','5','JUAN PEREZ')")
            Db.Exec("insert into deshabilitada (cuenta_mst) values ('9E02')")
            Db.Exec("insert into correos_conf (cuenta,mail) values ('9E01','dueno@example.com')")
            Db.Exec("insert into correos_tipo (cuenta,tipo,id_mail) select '9E01','ROBO',id from correos_conf where cuenta = '9E01'")
            Db.Exec("insert into whats_msj_conf (cuenta,num_sms,send_telegram,send_whatsapp) values ('9E01','5550001','False','True')")
            Db.Exec("insert into whats_msj_tipo (cuenta,tipo,id_sms) select '9E01','ROBO',id from whats_msj_conf where cuenta = '9E01'")
            Db.Exec("update control_servicios set evento_rcb_ser = 'False'")
            Dim eventos As New ServiceController("Tellatra Eventos")
            eventos.Start()
            ' The loop marks its first pass, after it has taken the last row present at its start.
            Assert.True(Db.WaitFor(Function() Db.Scalar("select evento_rcb_ser from control_servicios") = "True", 90))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dim eventos As New ServiceController("Tellatra Eventos")
            eventos.Stop()
            Limpia()
        End Sub
    End Class

    Public Sub New(servicio As Servicio)
        For Each t As String In {"temporales", "hist_cuentas", "apertura", "cierre", "autotest", "horario"}
            Db.Exec("delete from " & t & " where cuenta_mst like '9E%'")
        Next
        Db.Exec("delete from correos where cuenta like '9E%'")
        Db.Exec("delete from whats_msj where cuenta like '9E%'")
        Db.Exec("delete from deshabilita_est where numero = '901'")
        Db.Exec("create database if not exists hst_Tellatra")
        Db.Exec("drop table if exists t_9E01historia, t_9E02historia, t_9E99historia", "hst_Tellatra")
    End Sub

    Private Shared Sub Limpia()
        For Each t As String In {"temporales", "hist_cuentas", "apertura", "cierre", "autotest", "horario", "particiones", "zonas", "usuarios", "deshabilitada"}
            Db.Exec("delete from " & t & " where cuenta_mst like '9E%'")
        Next
        For Each t As String In {"cliente", "correos", "whats_msj", "correos_conf", "correos_tipo", "whats_msj_conf", "whats_msj_tipo"}
            Db.Exec("delete from " & t & " where cuenta like '9E%'")
        Next
        Db.Exec("delete from tabla where tabla = '9E0'")
        Db.Exec("delete from estaciones where numero = '901'")
        Db.Exec("delete from deshabilita_est where numero = '901'")
        Db.Exec("delete from empresas where nombre = 'T001'")
        Db.Exec("delete from receiber_serial where trama like '%9E0%' or trama like '%9E99%'")
    End Sub

    ' A frame as a receiver writes it: Sur-Gard/Contact-ID "5011 18<account><event><partition><zone>" + Chr(20).
    Private Shared Sub Trama(texto As String, Optional tipo As String = "1", Optional canal As String = "S1")
        Db.Exec("insert into receiber_serial (trama,tipo,canal,replica) values (concat('" & texto & "',char(20)),'" & tipo & "','" & canal & "','False')")
    End Sub

    Private Shared Function Llega(sql As String, Optional database As String = "tellatra") As Boolean
        Return Db.WaitFor(Function() Db.Scalar(sql, database) <> "0", 20)
    End Function

    Private Shared Function Fila(sql As String, Optional database As String = "tellatra") As String
        Return Db.Scalar(sql, database)
    End Function

    ' Every day: first shift active from ap1 to ci1, opening delay ret_ape; the second shift from ap2 to ci2 when given.
    Private Shared Sub Horario(ap1 As String, ci1 As String, Optional ret_ape As String = "00:00:00", Optional ap2 As String = Nothing, Optional ci2 As String = Nothing)
        Dim columnas As String = "", valores As String = ""
        For Each d As String In {"lun", "mar", "mie", "jue", "vie", "sab", "dom"}
            columnas &= "," & d & "_ap1," & d & "_ci1,ret_ape_" & d
            valores &= ",'" & ap1 & "','" & ci1 & "','" & ret_ape & "'"
            If ap2 IsNot Nothing Then
                columnas &= "," & d & "_ap2," & d & "_ci2"
                valores &= ",'" & ap2 & "','" & ci2 & "'"
            End If
        Next
        Db.Exec("insert into horario (cuenta_mst,num_part,activo1,activo2" & columnas & ") values ('9E01','001','True','" & (ap2 IsNot Nothing) & "'" & valores & ")")
    End Sub

    ' With the mobile app's schema (db_app, as 012's carga_db_app creates it) and a camera on the zone, served by the
    ' photo server stand-in: the notice also writes the app's row and saves the snapshot in the station's images folder.
    <Fact>
    Public Sub Alarma_con_zona_queda_pendiente_y_avisa()
        Db.Exec("create database if not exists db_app")
        Db.Exec("CREATE TABLE if not exists eventos_reportados (id  serial,codigo  VARCHAR(100)  NULL,descripcion  text  NULL,fecha_reporte  VARCHAR(20)  NULL,particion VARCHAR(100)  NULL,tipo VARCHAR(100)  NULL,num_part VARCHAR(10)  NULL,hora_reporte time,cuenta  VARCHAR(100)  NULL,fecha_creacion  datetime,id_evento  int(11)  NULL,nom_cuenta  varchar(150)  NULL,tabla  varchar(150)  NULL)", "db_app")
        Db.Exec("delete from eventos_reportados where cuenta like '9E%'", "db_app")
        Dim imagenes As String = "/sitios/tellatra/images"
        For Each viejo As String In IO.Directory.GetFiles(imagenes, "9E01-*.jpg")
            IO.File.Delete(viejo)
        Next
        Dim camara As String = IO.Path.Combine(IO.Path.GetTempPath(), "camara_9E01")
        Dim foto As Byte() = {&HFF, &HD8, &HFF, &HE0, 1, 2, 3, &HFF, &HD9}
        IO.Directory.CreateDirectory(camara)
        IO.File.WriteAllBytes(IO.Path.Combine(camara, "snapshot.jpg"), foto)
        Dim servidor As Process = Process.Start(New ProcessStartInfo("mono", """" & IO.Path.Combine(IO.Path.GetDirectoryName(GetType(EventosTellatraTests).Assembly.Location), "ImageServer.exe") & """ 18001 " & camara) With {.UseShellExecute = False})
        Db.Exec("update zonas set url_cam = 'http://127.0.0.1:18001/images/snapshot.jpg', url_user = 'admin', url_pass = 'clave' where cuenta_mst = '9E01'")
        Try
            Db.WaitFor(Function()
                           Using cliente As New Net.Sockets.TcpClient()
                               cliente.Connect("127.0.0.1", 18001)
                               Return True
                           End Using
                       End Function, 10)
            Trama("5011 189E01E13001003")
            Assert.True(Llega("select count(*) from temporales where cuenta_mst = '9E01'"))
            Assert.Equal("CLIENTE PRUEBA|OFICINA|ROBO|1|E130 - (S1)|PUERTA PRINCIPAL - (3)|A|901|LLAMAR A LA POLICIA|01|1|001",
                         Fila("select concat_ws('|',nom_cuenta,particion,tipo,prioridad,codigo,descripcion,estado,color,procedimiento,receptor,linea,num_part) from temporales where cuenta_mst = '9E01'"))
            Assert.True(Llega("select count(*) from correos where cuenta = '9E01' and mail = 'dueno@example.com' and tipo = 'ROBO'"))
            Assert.True(Llega("select count(*) from whats_msj where cuenta = '9E01' and num_sms1 = '5550001' and service = 'Whatsapp'"))
            Assert.True(Llega("select count(*) from eventos_reportados where cuenta = '9E01' and codigo = 'E130' and tipo = 'ROBO' and date(fecha_creacion) = curdate()", "db_app"))
            ' The mail's image link (/images/<file>) names the snapshot saved in the images folder.
            Dim enlace As String = Fila("select url_cam from correos where cuenta = '9E01'")
            Assert.StartsWith("/images/9E01-" & Format(Now, "yyyy-MM-dd"), enlace)
            Assert.True(Db.WaitFor(Function() IO.File.ReadAllBytes(imagenes & enlace.Substring("/images".Length)).SequenceEqual(foto), 20))
        Finally
            servidor.Kill()
            servidor.WaitForExit()
            Db.Exec("update zonas set url_cam = null, url_user = null, url_pass = null where cuenta_mst = '9E01'")
        End Try
    End Sub

    <Fact>
    Public Sub Apertura_de_usuario_queda_pendiente()
        Trama("5011 189E01E40101005")
        Assert.True(Llega("select count(*) from temporales where cuenta_mst = '9E01'"))
        Assert.Equal("APERTURA|E401 - (S1)|JUAN PEREZ - (5)|O", Fila("select concat_ws('|',tipo,codigo,descripcion,estado) from temporales where cuenta_mst = '9E01'"))
        Assert.True(Llega("select count(*) from apertura where cuenta_mst = '9E01' and num_part = '001'"))
    End Sub

    <Fact>
    Public Sub Cierre_de_usuario_queda_pendiente()
        Trama("5011 189E01R40101005")
        Assert.True(Llega("select count(*) from temporales where cuenta_mst = '9E01'"))
        Assert.Equal("CIERRE|R401 - (S1)|JUAN PEREZ - (5)", Fila("select concat_ws('|',tipo,codigo,descripcion) from temporales where cuenta_mst = '9E01'"))
        Assert.True(Llega("select count(*) from cierre where cuenta_mst = '9E01' and cierre = '1'"))
    End Sub

    <Fact>
    Public Sub Autotest_reinicia_el_reloj_y_va_a_historia()
        Db.Exec("insert into autotest (cuenta_mst,num_part,temp1,hor_ini,fecha) values ('9E01','001','7','00:00:00','01/01/2020')")
        Db.Exec("insert into temporales (fecha,hora,cuenta_mst,num_part,nom_cuenta,particion,codigo,tipo,prioridad,descripcion) values ('" & Format(Now, "dd/MM/yyyy") & "','" & Format(Now, "HH:mm:ss") & "','9E01','001','CLIENTE PRUEBA','OFICINA','ATNR','AUTOTEST NO RECIBIDO','4','AUTOTEST NO RECIBIDO')")
        Trama("5011 189E01E60201000")
        Assert.True(Llega("select count(*) from t_9E01historia where tipo = 'TEST PERIODICO' and codigo = 'E602'", "hst_Tellatra"))
        Assert.True(Db.WaitFor(Function() Fila("select concat(temp1, fecha) from autotest where cuenta_mst = '9E01'") = "0" & Format(Now, "dd/MM/yyyy"), 20))
        Assert.True(Db.WaitFor(Function() Fila("select count(*) from temporales where cuenta_mst = '9E01' and codigo = 'ATNR'") = "0", 20))
        Assert.True(Llega("select count(*) from t_9E01historia where codigo = 'ATNR'", "hst_Tellatra"))
    End Sub

    <Fact>
    Public Sub Codigo_sin_tabla_es_deteccion_telefonica()
        Trama("5011 189E01E99901000")
        Assert.True(Llega("select count(*) from temporales where cuenta_mst = '9E01'"))
        Assert.Equal("CLIENTE PRUEBA|DETECCION TELEFONICA|8|E999 - (S1)|CALL ID - E999", Fila("select concat_ws('|',nom_cuenta,tipo,prioridad,codigo,descripcion) from temporales where cuenta_mst = '9E01'"))
    End Sub

    ' A partition of two digits is looked up as its three-digit number (012), as particiones holds it.
    <Fact>
    Public Sub Deteccion_telefonica_en_particion_de_dos_cifras()
        Db.Exec("insert into particiones (cuenta_mst,num_part,nom_cuenta,particion,tabla) values ('9E01','012','CLIENTE PRUEBA','ALMACEN','9E0')")
        Try
            Trama("5011 189E01E99912000")
            Assert.True(Llega("select count(*) from temporales where cuenta_mst = '9E01'"))
            Assert.Equal("012|CLIENTE PRUEBA|ALMACEN", Fila("select concat_ws('|',num_part,nom_cuenta,particion) from temporales where cuenta_mst = '9E01'"))
        Finally
            Db.Exec("delete from particiones where cuenta_mst = '9E01' and num_part = '012'")
        End Try
    End Sub

    <Fact>
    Public Sub Codigo_SIA_por_prefijo_de_la_tabla()
        Trama("S011[#9E01|NBA03]", "15", "PM")
        Assert.True(Llega("select count(*) from temporales where cuenta_mst = '9E01'"))
        Assert.Equal("ROBO SIA|BA03 - (PM)|PUERTA PRINCIPAL - (3)", Fila("select concat_ws('|',tipo,codigo,descripcion) from temporales where cuenta_mst = '9E01'"))
    End Sub

    ' A PM frame with one event per slash: each event keeps its whole zone, also those before the last.
    <Fact>
    Public Sub Trama_PM_con_varios_eventos()
        Trama("S011[#9E01|Nri1/BA13/BA03]", "15", "PM")
        Assert.True(Db.WaitFor(Function() Fila("select count(*) from temporales where cuenta_mst = '9E01'") = "2", 20))
        Assert.Equal("ROBO SIA - (13)", Fila("select descripcion from temporales where cuenta_mst = '9E01' and codigo = 'BA13 - (PM)'"))
    End Sub

    ' A baton's report (canal SKY) whose tag row has no name is queued as an unknown tag's is, by every copy.
    <Fact>
    Public Sub Reporte_de_baston_sin_nombre_queda_pendiente()
        Db.Exec("insert into tag_gprs (tag,cuenta_mst,num_part) values ('T9E01','9E01','001')")
        Try
            Trama("S011[#9E01|NBA05]", "9", "SKY")
            Trama("S011[#9E01|NBA05]", "9", "SKY")
            Assert.True(Db.WaitFor(Function() Fila("select count(*) from temporales where cuenta_mst = '9E01' and codigo = 'BA05 - (SKY)'") = "2", 20))
        Finally
            Db.Exec("delete from tag_gprs where tag = 'T9E01'")
        End Try
    End Sub

    <Fact>
    Public Sub Trama_NETIO_por_su_lector()
        Db.Exec("insert into receiber_serial (trama,tipo,canal,replica) values ('9E0118113001003','16','NETIO','False')")
        Assert.True(Llega("select count(*) from temporales where cuenta_mst = '9E01'"))
        Assert.Equal("ROBO|E130 - (NETIO)|35|1", Fila("select concat_ws('|',tipo,codigo,receptor,linea) from temporales where cuenta_mst = '9E01'"))
    End Sub

    <Fact>
    Public Sub Estacion_deshabilitada_va_directo_a_historia()
        Db.Exec("insert into deshabilita_est (numero) values ('901')")
        Trama("5011 189E01E13001003")
        Assert.True(Llega("select count(*) from t_9E01historia where codigo = 'E130' and tipo = 'ROBO'", "hst_Tellatra"))
        Assert.Equal("Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", Fila("select comentario from t_9E01historia where codigo = 'E130'", "hst_Tellatra"))
        Assert.Equal("0", Fila("select count(*) from temporales where cuenta_mst = '9E01'"))
    End Sub

    <Fact>
    Public Sub Apertura_fuera_de_horario()
        Horario("23:59:00", "23:59:30")
        Trama("5011 189E01E40101005")
        Assert.True(Llega("select count(*) from temporales where cuenta_mst = '9E01' and tipo = 'APERTURA FUERA DE HORARIO' and prioridad = '2'"))
    End Sub

    <Fact>
    Public Sub Apertura_pasada_de_horario()
        Horario("00:00:01", "23:59:59")
        Trama("5011 189E01E40101005")
        Assert.True(Llega("select count(*) from temporales where cuenta_mst = '9E01' and tipo = 'APERTURA PASADA DE HORARIO'"))
        ' The record keeps the code's priority (5 in the table), whatever the language.
        Assert.Equal("5", Fila("select prioridad from temporales where cuenta_mst = '9E01'"))
    End Sub

    ' An opening inside the first shift is not out of hours because a second shift opens later in the day.
    <Fact>
    Public Sub Apertura_en_el_primer_turno_con_segundo_turno()
        Horario("00:00:01", "23:59:58", ap2:="23:59:59", ci2:="23:59:59")
        Trama("5011 189E01E40101005")
        Assert.True(Llega("select count(*) from temporales where cuenta_mst = '9E01'"))
        Assert.Equal("APERTURA PASADA DE HORARIO", Fila("select tipo from temporales where cuenta_mst = '9E01'"))
    End Sub

    ' An opening time left empty (NULL) counts as not set: any opening is out of hours. Two openings, as two copies of
    ' the event module take them.
    <Fact>
    Public Sub Apertura_sin_hora_de_apertura_es_fuera_de_horario()
        Horario("00:00:01", "23:59:59")
        Db.Exec("update horario set lun_ap1 = null, mar_ap1 = null, mie_ap1 = null, jue_ap1 = null, vie_ap1 = null, sab_ap1 = null, dom_ap1 = null where cuenta_mst = '9E01'")
        Trama("5011 189E01E40101005")
        Trama("5011 189E01E40101005")
        Assert.True(Db.WaitFor(Function() Fila("select count(*) from temporales where cuenta_mst = '9E01'") = "2", 20))
        Assert.Equal("2", Fila("select count(*) from temporales where cuenta_mst = '9E01' and tipo = 'APERTURA FUERA DE HORARIO'"))
    End Sub

    <Fact>
    Public Sub Cierre_pasado_de_horario()
        Horario("00:00:01", "00:00:02")
        Trama("5011 189E01R40101005")
        Assert.True(Llega("select count(*) from temporales where cuenta_mst = '9E01' and tipo = 'CIERRE PASADO DE HORARIO'"))
    End Sub

    ' With the opening time left empty (NULL), a closing past its time is still flagged.
    <Fact>
    Public Sub Cierre_pasado_de_horario_sin_hora_de_apertura()
        Horario("00:00:01", "00:00:02")
        Db.Exec("update horario set lun_ap1 = null, mar_ap1 = null, mie_ap1 = null, jue_ap1 = null, vie_ap1 = null, sab_ap1 = null, dom_ap1 = null where cuenta_mst = '9E01'")
        Trama("5011 189E01R40101005")
        Assert.True(Llega("select count(*) from temporales where cuenta_mst = '9E01'"))
        Assert.Equal("CIERRE PASADO DE HORARIO", Fila("select tipo from temporales where cuenta_mst = '9E01'"))
    End Sub

    ' A closing inside the second shift is not late because the first shift closed earlier in the day.
    <Fact>
    Public Sub Cierre_en_el_segundo_turno_no_es_pasado_de_horario()
        Horario("00:00:01", "00:00:02", ap2:="00:00:03", ci2:="23:59:59")
        Trama("5011 189E01R40101005")
        Assert.True(Llega("select count(*) from temporales where cuenta_mst = '9E01'"))
        Assert.NotEqual("CIERRE PASADO DE HORARIO", Fila("select tipo from temporales where cuenta_mst = '9E01'"))
    End Sub

    <Fact>
    Public Sub Cuenta_deshabilitada_solo_deja_historia()
        Trama("5011 189E02E13001003")
        Assert.True(Llega("select count(*) from t_9E02historia where tipo = 'CUENTA DESHABILITADA' and prioridad = '9'", "hst_Tellatra"))
        Assert.Equal("0", Fila("select count(*) from temporales where cuenta_mst = '9E02'"))
    End Sub

    <Fact>
    Public Sub Cuenta_desconocida_queda_pendiente_sin_nombre()
        Trama("5011 189E99E13001003")
        Assert.True(Llega("select count(*) from temporales where cuenta_mst = '9E99'"))
        Assert.Equal("NO ENCONTRADO|DETECCION TELEFONICA|3|CALL ID - E130", Fila("select concat_ws('|',nom_cuenta,tipo,prioridad,descripcion) from temporales where cuenta_mst = '9E99'"))
    End Sub

    <Fact>
    Public Sub Cuenta_de_empresa_asociada_se_reenvia()
        Db.Exec("create database if not exists t001_socio")
        Db.Exec("create table if not exists receiber_serial (id serial,tipo varchar(255) null,canal varchar(100) null,trama text null,replica varchar(255) null)", "t001_socio")
        Db.Exec("insert into empresas (nombre,cta_ini,cta_fin,forwarding) values ('T001','9E03','9E03','t001_socio')")
        Try
            Trama("S011[#9E03|NBA03]", "15", "PM")
            Assert.True(Llega("select count(*) from receiber_serial where trama like 'S011[#9E03|NBA03]%' and tipo = '15' and canal = 'PM'", "t001_socio"))
            Assert.Equal("0", Fila("select count(*) from temporales where cuenta_mst = '9E03'"))
        Finally
            Db.Exec("drop database t001_socio")
        End Try
    End Sub
End Class

' Fills the lookup table named tabla with a fixed catalogue of maintenance event codes, all filed
' under group '40' and name 'MANTENIMIENTO'. The one private routine takes an ADODB connection
' from its caller and sends one literal INSERT per code, in the order written, with no parameters,
' reads or checks in between. Each row gives a code, a description, a kind (FALLA, RESTAURACION,
' INFORMATIVO or a periodic system test) and a priority, plus six flag columns. The caller
' supplies and keeps the connection, which has to be open before the call.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.Data.SqlClient
Imports Microsoft.Win32

Partial Public Class frmpass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Nothing is returned or read back; the only effect is the rows written. No transaction is
    ''' begun here, so if one Execute raises, the statements before it have already been sent, none
    ''' after it are sent, and whether the earlier rows persist depends on the connection's own
    ''' transaction state. No existing rows are looked up first, so whether a second call adds
    ''' duplicate codes depends on the keys defined on tabla itself.
    ''' </summary>
    Private Sub insert_codigos_man(siss_dbs As ADODB.Connection)
        ' Every value, numbers and flags included, is written as quoted text ('7', 'False'), so
        ' the server converts each to its column type. The priority pattern holds across the
        ' method: every RESTAURACION row gets '7' and most FALLA rows get '2'. This restoration's
        ' failure, AT0000, is inserted much later, so rows are not paired by where they sit here,
        ' only by code and description.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','AR0000','REST. BAHIA 1 PSU3','RESTAURACION','7','False','False','False','False','False','False')")
        ' For PSU3 the bay sits in the last two digits rather than the middle ones: AT0000 and
        ' AR0000 are bay 1, while AT0001 and AR0001 are bay 2. The AT prefix marks the failure and
        ' AR the restoration.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','AT0001','FALLA BAHIA 2 PSU3','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','AR0001','REST. BAHIA 2 PSU3','RESTAURACION','7','False','False','False','False','False','False')")
        ' YP is the failure and YQ the matching restoration for the DC/DC3 modules. The middle two
        ' digits give the bay and the last two the module, 00 for A and 01 for B. For example,
        ' YP0201 is bay 2, module B.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YP0100','FALLA BAHIA 1 DC/DC3 A','FALLA','2','False','False','False','False','False','False')")
        ' From here each failure row is followed directly by its restoration, and the two rows
        ' differ only in the prefix letter, the description, the tipo and the priority, which goes
        ' from 2 to 7.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YQ0100','REST. BAHIA 1 DC/DC3 A','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YP0101','FALLA BAHIA 1 DC/DC3 B','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YQ0101','REST. BAHIA 1 DC/DC3 B','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YP0200','FALLA BAHIA 2 DC/DC3 A','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YQ0200','REST. BAHIA 2 DC/DC3 A','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YP0201','FALLA BAHIA 2 DC/DC3 B','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YQ0201','REST. BAHIA 2 DC/DC3 B','RESTAURACION','7','False','False','False','False','False','False')")
        ' YT is the battery failure and YR its restoration, with the bay in the middle digits, so
        ' YT0200 is the battery failure of bay 2. The same prefixes come back later with suffix 02
        ' for the UPS battery.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YT0100','FALLA DE BATERIA BAHIA 1','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YR0100','REST. DE BATERIA BAHIA 1','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YT0200','FALLA DE BATERIA BAHIA 2','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YR0200','REST. DE BATERIA BAHIA 2','RESTAURACION','7','False','False','False','False','False','False')")
        ' YX is the fan circuit failure and YZ its restoration, with the bay in the middle digits.
        ' YZ0200, the restoration for bay 2, is inserted near the end of the method rather than
        ' after YX0200.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YX0100','FALLA CIRCUITO VENTILADOR BAHIA 1','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YZ0100','REST. CIRCUITO VENTILADOR BAHIA 1','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YX0200','FALLA CIRCUITO VENTILADOR BAHIA 2','FALLA','2','False','False','False','False','False','False')")
        ' VZ is a printer failure and VY its restoration. The middle digits give the bay and the
        ' last two the printer link, 00 for TCP/IP and 01 for parallel. For example, VZ0201 is the
        ' parallel printer failure in bay 2, and VY0100 is the TCP/IP printer restoration in bay
        ' 1.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','VZ0100','FALLA IMPRESOR TCP/IP BAHIA 1','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','VY0100','REST.  IMPRESOR TCP/IP BAHIA 1','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','VZ0200','FALLA IMPRESOR TCP/IP BAHIA 2','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','VY0200','REST.  IMPRESOR TCP/IP BAHIA 2','RESTAURACION','7','False','False','False','False','False','False')")
        ' The parallel printer rows keep the same prefixes as the TCP/IP ones above and differ
        ' only in the last two digits.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','VZ0101','FALLA IMPRESOR PARALELO BAHIA 1','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','VY0101','REST. IMPRESOR PARALELO BAHIA 1','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','VZ0201','FALLA IMPRESOR PARALELO BAHIA 2','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','VY0201','REST.  IMPRESOR PARALELO BAHIA 2','RESTAURACION','7','False','False','False','False','False','False')")
        ' NT is the SG-TCP/IP failure and NR its restoration, bay in the middle digits, so NR0200
        ' is the restoration for bay 2.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','NT0100','FALLA SG-TCP/IP BAHIA 1','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','NR0100','REST.  SG-TCP/IP BAHIA 1','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','NT0200','FALLA SG-TCP/IP BAHIA 2','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','NR0200','REST. SG-TCP/IP BAHIA 2','RESTAURACION','7','False','False','False','False','False','False')")
        ' YC is the SG serial failure and YK its restoration. Both bays use suffix 01: YC0101 is
        ' bay 1 and YC0201 is bay 2.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YC0101','FALLA SG-SERIALl BAHIA 1','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YK0101','REST. SG-SERIALl BAHIA 1','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YC0201','FALLA SG-SERIALl BAHIA 2','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YK0201','REST. SG-SERIALl BAHIA 2','RESTAURACION','7','False','False','False','False','False','False')")
        ' The code column holds the text 'YD0..YD9999' exactly as written, as one row. This method
        ' does not expand it into separate codes. YD is the missing telephone card and YE, on the
        ' next line, its restoration.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YD0..YD9999','TARJETA TELEFONICA AUSENTE','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YE0..YE9999','REST TARJETA TELEFONICA','RESTAURACION','7','False','False','False','False','False','False')")
        ' YO has no restoration code anywhere in this list.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YO0..YO9999','FALLA DE COMUNICACIÓN INTERNA','FALLA','2','False','False','False','False','False','False')")
        ' LB is classed as INFORMATIVO with priority 2. That differs from the X-series informative
        ' rows further down, which use priority 3.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','LB0..LB9999','INGRESO A PROGRAMACION SG','INFORMATIVO','2','False','False','False','False','False','False')")
        ' RR0001 and RR0002 record the primary and secondary CPM3 starting and are typed as
        ' restorations with priority 7. The matching failures, YX0001 and YZ0002, reuse the YX and
        ' YZ prefixes of the fan rows, where YZ marks a restoration, so the prefix alone does not
        ' give the kind; the tipo column does.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','RR0001','INICIADO CPM3 PRIMARIO','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','RR0002','INICIADO CPM3 SECUNDARIO','RESTAURACION','7','False','False','False','False','False','False')")
        ' Both CPM3 failure rows are typed FALLA with priority 2, even though YZ0002 shares its
        ' prefix with the fan restorations.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YX0001','FALLA CPM3 PRIMARIO','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YZ0002','FALLA CPM3 SECUNDARIO','FALLA','2','False','False','False','False','False','False')")
        ' AT and AR return for AC UPS, now with the bay in the middle digits and suffix 02. AT0102
        ' is the UPS AC failure of bay 1, which keeps it apart from AT0001, the PSU3 failure of
        ' bay 2.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','AT0102','FALLA AC UPS BAHIA 1','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','AR0102','REST. AC UPS BAHIA 1','RESTAURACION','7','False','False','False','False','False','False')")
        ' YT and YR with suffix 02 are the UPS battery, so YT0102 is the UPS battery of bay 1
        ' while YT0100 is the plain bay 1 battery.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YT0102','FALLA BATERIA UPS BAHIA 1','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YR0102','REST. BATERIA UPS BAHIA 1','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','AT0202','FALLA AC UPS BAHIA 2','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','AR0202','REST. AC UPS BAHIA 2','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YT0202','FALLA BATERIA UPS BAHIA 2','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YR0202','REST. BATERIA UPS BAHIA 2','RESTAURACION','7','False','False','False','False','False','False')")
        ' The two-digit numeric codes come in pairs where the odd code is the event and the next
        ' even code its restoration: 01/02 printer, 03/04 12 V battery, 05/06 communications port,
        ' 07/08 tamper, 11/12 8 V battery and 15/16 receiver power. Codes 09, 10, 13 and 14 are
        ' not defined in this list.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','01','ERROR DE IMPRESOR','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','02','REST. IMPRESOR','RESTAURACION','7','False','False','False','False','False','False')")
        ' The description text, spelling included, is stored exactly as written, since the
        ' statement is sent unchanged.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','03','BATERIA 12 VOTIOS BAJA','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','04','REST. BATERIA 12 VOLTIOS','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','05','FALLA PUERTO COMUNICACIONES','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','06','REST PUERTO DE COMUNICACIONES','RESTAURACION','7','False','False','False','False','False','False')")
        ' Tamper, code 07, is typed INFORMATIVO with priority 2 rather than FALLA, yet it still
        ' has a RESTAURACION partner in 08.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','07','TAMPER DE CPM','INFORMATIVO','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','08','REST. TAMPER CPM','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','11','FALLA BATERIA 8 VOLTIOS','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','12','REST. BATERIA 8 VOLTIOS','RESTAURACION','7','False','False','False','False','False','False')")
        ' Codes 15 and 16 cover loss and return of electric power at the receiver.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','15','FALLA ENERGIA ELECTRICA RECEPTOR','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','16','REST. ENERGIA ELECTRICA RECEPTOR','RESTAURACION','7','False','False','False','False','False','False')")
        ' D0 has no partner code; the receiver CPM reset is logged only as information, with
        ' priority 2.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','D0','RESET CPM RECEPTOR','INFORMATIVO','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','F1','FALLA LINEA 1','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','F2','FALLA LINEA 2','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','F3','FALLA LINEA 3','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','F4','FALLA LINEA 4','FALLA','2','False','False','False','False','False','False')")
        ' The four E rows each get RESTAURACION and priority 7, like every other restoration in
        ' the method.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','E1','REST. LINEA 1','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','E2','REST. LINEA 2','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','E3','REST. LINEA 3','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','E4','REST. LINEA 4','RESTAURACION','7','False','False','False','False','False','False')")
        ' AT0000 is the bay 1 PSU3 failure whose restoration AR0000 is the first row of the
        ' method. Inserting it here instead of next to AR0000 changes nothing in the data.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','AT0000','FALLA BAHIA 1 PSU3','FALLA','2','False','False','False','False','False','False')")
        ' This is the bay 2 fan restoration that pairs with YX0200, inserted apart from it.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','YZ0200','REST. CIRCUITO VENTILADOR BAHIA 2','RESTAURACION','7','False','False','False','False','False','False')")
        ' B is the only row with priority 1. Priorities used in this method are 1, 2, 3, 7 and 9.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','B','POOL DE COMUNICACIONES','FALLA','1','False','False','False','False','False','False')")
        ' The X-series informative rows use priority 3, one step above the 2 given to most
        ' failures elsewhere.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X0','MANIPULACION DEL TECLADO','INFORMATIVO','3','False','False','False','False','False','False')")
        ' X1 and X9 are two codes with the same description, so the description alone cannot
        ' identify a code.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X1','REVISION TECNICA','INFORMATIVO','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X9','REVISION TECNICA','INFORMATIVO','3','False','False','False','False','False','False')")
        ' X10 restores a battery loss that no failure code in this list describes. X11 and X12 are
        ' a failure and its restoration.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X10','REST PERDIDA BATERIA','RESTAURACION','7','False','False','False','False','False','False')")
        ' X11 is a FALLA with priority 3, unlike the bay failures, which use 2.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X11','FALLA DE BATERIA','FALLA','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X12','REST FALLA BATERIA','RESTAURACION','7','False','False','False','False','False','False')")
        ' X13 and X14 are the loss and return of AC power. The failure again gets priority 3.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X13','PERDIDA ENERGIA ELECTRICA AC','FALLA','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X14','REST PERDIDA ENERGIA ELECTRICA AC','RESTAURACION','7','False','False','False','False','False','False')")
        ' X15 is typed INFORMATIVO and X16 RESTAURACION with priority 7, so the pair is classified
        ' by the tipo given here, not by its wording.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X15','PAPER IN','INFORMATIVO','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X16','PAPER OUT','RESTAURACION','7','False','False','False','False','False','False')")
        ' X17 and X18 mark entering and leaving programming. Both are informative, so neither is
        ' typed as a restoration.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X17','INGRESO A PROGRAMACION','INFORMATIVO','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X18','SALIDA DE PROGRAMACION','INFORMATIVO','3','False','False','False','False','False','False')")
        ' X41 to X44 cover local software programming and X45 to X50 the remote parameter and
        ' remote software sessions. They are inserted before X19, so the order of the statements
        ' is not the numeric order of the codes.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X41','INGRESO A PROGRAMACION POR SOFTWARE','INFORMATIVO','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X42','PROGRAMACION POR SOFTWARE ACEPTADO','INFORMATIVO','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X43','FALLA PROGRAMACION','INFORMATIVO','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X44','PROGRAMACION DENEGADA','INFORMATIVO','3','False','False','False','False','False','False')")
        ' X45 and X46 record remote parameters being entered and then accepted, and the remaining
        ' codes up to X50 cover remote software sessions.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X45','INGRESO DE PARAMETROS REMOTOS','INFORMATIVO','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X46','PARAMETROS REMOTOS ACEPTADOS','INFORMATIVO','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X47','INGRESO A PROGRAMACION POR SOFTWARE REMOTO','INFORMATIVO','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X48','SALIDA DE PROGRAMACION POR SOFTWARE REMOTO','INFORMATIVO','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X49','PROGRAMACION POR SOFTWARE REMOTO FALLIDO','INFORMATIVO','3','False','False','False','False','False','False')")
        ' The description is stored with its two spaces before DENEGADO unchanged.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X50','PROGRAMACION POR SOFTWARE REMOTO  DENEGADO','INFORMATIVO','3','False','False','False','False','False','False')")
        ' X19 and X20 report the printer going online and offline. Both are INFORMATIVO, so
        ' neither counts as a restoration.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X19','IMPRESORA EN LINEA','INFORMATIVO','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X20','IMPRESORA FUERA DE  LINEA','INFORMATIVO','3','False','False','False','False','False','False')")
        ' X21 and X22 pair an external printer error with its restoration, following the usual 3
        ' and 7 priorities.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X21','ERROR DE IMPRESORA EXTERNA','INFORMATIVO','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X22','REST ERROR DE IMPRESORA EXTERNA','RESTAURACION','7','False','False','False','False','False','False')")
        ' X30 and X31 are two informative levels of computer communication trouble, and X32 is the
        ' single restoration for them.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X30','ERROR COMUNICACION COMPUTADOR','INFORMATIVO','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X31','PROBLEMA COMUNICACION COMPUTADOR','INFORMATIVO','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X32','REST COMUNICACION COMPUTADOR','RESTAURACION','7','False','False','False','False','False','False')")
        ' X33 is a FALLA with priority 2, higher than the 3 given to the X11 and X13 failures.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X33','FALLA UPS AC','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X34','REST FALLA UPS AC','RESTAURACION','7','False','False','False','False','False','False')")
        ' X35 is informative and X37 restores it. No X36 row is written.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X35','BATERIA UPS CARGA BAJA','INFORMATIVO','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X37','REST BATERIA UPS CARGA BAJA','RESTAURACION','7','False','False','False','False','False','False')")
        ' X5 and X6 are the receiver's telephone line failure and restoration. X64, a reset of
        ' that line, is also typed as a restoration.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X5','FALLA DE COMUNICACION TELEFONICA DEL RECEPTOR','FALLA','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X6','REST. LINEA TELEFONICA DEL RECEPTOR','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','X64','RESETEO LINEA TELEFONICA DEL RECEPTOR','RESTAURACION','7','False','False','False','False','False','False')")
        ' This is the last statement and the only row with autotest set to 'True'. It also has the
        ' only periodic-test tipo and the largest priority, 9, and its code is stored as the range
        ' text 'RP0..RP9999'. Because it comes last, any exception in an earlier Execute means it
        ' is never written.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MANTENIMIENTO','RP0..RP9999','TEST PERIODICO INTERNO DEL SISTEMA','TEST PERIODICO DEL SISTEMA','9','False','True','False','False','False','False')")
    End Sub

End Class

' Seeds the SIA-format event-code catalogue by running 54 fixed INSERT statements against table
' tabla over an ADODB connection that the caller supplies and keeps open. Each row pairs a
' two-letter event prefix span such as UT0..UT9999 with a Spanish description, an event category
' in tipo, a priority digit and six True/False flags, all under tabla group '10' and nombre
' 'FORMATO SIA'. The form keeps no state of its own for this work, so the caller alone decides
' when seeding runs. Of the imports, this method uses only ADODB.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports AxAXVLC
Imports System.Net.Mail
Partial Public Class frmpass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sends each INSERT straight through Connection.Execute, with no parameters, no existence
    ''' check and no error handler, so the connection must already be open. A second call adds the
    ''' same rows again unless a database constraint rejects them. A failing statement raises to the
    ''' caller, and the rows written before it remain unless the caller opened a transaction. Every
    ''' value, priorities and flags included, is sent as quoted text, so the column types decide how
    ''' '3' or 'False' are stored.
    ''' </summary>
    Private Sub insert_codigos_sia(ByVal siss_dbs As ADODB.Connection)
        ' The column order is the same in every statement: tabla, nombre, codigo, descripcion,
        ' tipo and prioridad, then the flags nin_tra, autotest, entrada, correo, salida and
        ' no_busca_zona. nin_tra and correo are 'False' on all 54 rows.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','UT0..UT9999','APERTURA DE PUERTA','INFORMATIVO','3','False','False','False','False','False','True')")
        ' UT and UJ pair door opening with door closing. Both are INFORMATIVO at priority '3' with
        ' no_busca_zona 'True', and they differ only in codigo and descripcion.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','UJ0..UJ9999','CIERRE DE PUERTA','INFORMATIVO','3','False','False','False','False','False','True')")
        ' Every RESTAURACION row in this method carries priority '7'. YK therefore ranks below the
        ' YX general failure two rows down, which has '1'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','YK0..YK9999','REST. TRANSMISION POR RED','RESTAURACION','7','False','False','False','False','False','True')")
        ' YX and YZ form a failure/restoration pair, failure at '1' and restoration at '7'. The
        ' same pairing recurs for ET/ER, FT/FJ, GT/GJ and HT/HJ, where the failure side has '1' or
        ' '2' and the restoration side always has '7'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','YX0..YX9999','FALLA GENERAL DEL SISTEMA','FALLA','1','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','YZ0..YZ9999','REST. FALLA GENERAL DEL SISTEMA','RESTAURACION','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','JL0..JL9999','MEMORIA DE EVENTOS AL 75%','INFORMATIVO','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','LR0..LR9999','REST. TLM TRANS. POR TELEFONO','RESTAURACION','7','False','False','False','False','False','True')")
        ' Of the FALLA rows, only ET and YX have priority '1'. Every other FALLA row, such as LT,
        ' YS, YC and AT, has '2'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','ET0..ET9999','FALLA DE COMUNICACION TLINK','FALLA','1','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','ER0..ER9999','REST. DE FALLA DE COMUNICACION TLINK','RESTAURACION','7','False','False','False','False','False','True')")
        ' OR is typed INFORMATIVO yet carries priority '7', the value the restoration rows use.
        ' Every other INFORMATIVO row here has '3'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','OR00..OR9999','APERTURA DESPUES DE UNA ALARMA','INFORMATIVO','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','CR0..CR9999','ALARMA DESPUES DEL CIERRE','INFORMATIVO','3','False','False','False','False','False','True')")
        ' MA is the only row with tipo EMERGENCIA MEDICA. It pairs with the MH restoration at '1'
        ' and '7', and both set no_busca_zona 'True'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','MA0..MA9999','ALARMA MEDICA DEL TECLADO','EMERGENCIA MEDICA','1','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','MH0..MH9999','REST. ALARMA MEDICA DEL TECLADO','RESTAURACION','7','False','False','False','False','False','True')")
        ' This is the first row with no_busca_zona 'False'. The zone-bypass rows UB, BB and GB all
        ' set it 'False', but UB has priority '3' while BB and GB have '2'. The UB and BB
        ' descriptions differ only by a trailing space.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','UB0..UB9999','ANULACION DE ZONAS ','ANULACION DE ZONAS','3','False','False','False','False','False','False')")
        ' salida is 'True' on exactly three rows, the CIERRE rows CG, CL and CA. All three have
        ' priority '5' and no_busca_zona 'False'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','CG0..CG9999','CIERRE ESPECIAL / CIERRE POR DLS','CIERRE','5','False','False','False','False','True','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','LT0..LT9999','FALLA DE LINEA TELEFONICA','FALLA','2','False','False','False','False','False','True')")
        ' PH restores a panic alarm with no_busca_zona 'False', like the restorations BH, FH, GJ
        ' and GH. The other restorations (YK, YZ, LR, ER, MH, BJ, AR, FJ, HJ, HH) set it 'True'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','PH0..PH9999','RESTAURACION PANICO','RESTAURACION','7','False','False','False','False','False','False')")
        ' BV is the only row typed ALARMA ACTIVADA. It has priority '2' and no_busca_zona 'True',
        ' whereas the priority-'1' alarms BA, FA, GA and PA set that flag 'False'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','BV0..BV9999','ALARMA DE ZONAS CRUZADAS','ALARMA ACTIVADA','2','False','False','False','False','False','True')")
        ' YS and YC both report a dialler communication failure at '2'. This ranks them one step
        ' below the TLINK failure ET at '1'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','YS0..YS9999','FALLA DE COMUNICACION MARCADOR TELEFONICO','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','YC0..YC9999','FALLA DE COMUNICACION MARCADOR RED','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','LS0..LS9999','SALIDA DE MODO PROGRAMACION','INFORMATIVO','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','LB0..LB9999','INGRESO A MODO PROGRAMACION','INFORMATIVO','3','False','False','False','False','False','True')")
        ' XT and YT both report low battery as FALLA at '2'. They differ only in codigo and
        ' descripcion.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','XT0..XT9999','BATERIA BAJA DEL MODULO INALAMBRICO','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','YT0..YT9999','BATERIA BAJA','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','CL0..CL9999','CIERRE POR USUARIO','CIERRE','5','False','False','False','False','True','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','AT0..AT9999','FALLA DE AC','FALLA','2','False','False','False','False','False','True')")
        ' BA is the only row typed ROBO. Like FA, GA and PA it combines priority '1' with
        ' no_busca_zona 'False'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','BA0..BA9999','ALARMA DE ROBO','ROBO','1','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','BB0..BB9999','ANULACION DE ZONAS','ANULACION DE ZONAS','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','BC0..BC9999','CANCELACION DE ALARMA','INFORMATIVO','3','False','False','False','False','False','True')")
        ' BH and BJ both restore a robbery alarm at priority '7'. They differ in no_busca_zona,
        ' which is 'False' for BH and 'True' for BJ.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','BH0..BH9999','REST. ALARMA ROBO','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','BJ0..BJ9999','PROBL. REST. ALARMA ROBO','RESTAURACION','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','CA0..CA9999','CIERRE AUTOMATICO','CIERRE','5','False','False','False','False','True','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','CT0..CT9999','PERIODO DE APERTURA EXEDIDO','INFORMATIVO','3','False','False','False','False','False','True')")
        ' CW is typed FALLA, so it ranks '2' with the failure rows rather than '5' with the CIERRE
        ' rows. Its salida flag also stays 'False'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','CW0..CW9999','ARMADO FORZADO CON ANULACION DE ZONAS','FALLA','2','False','False','False','False','False','True')")
        ' DD and DF differ only in codigo and descripcion. Both are INFORMATIVO rows at '3' with
        ' no_busca_zona 'True'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','DD0..DD9999','ACCESO DENEGADO','INFORMATIVO','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','DF0..DF9999','ACCESO GARANTIZADO','INFORMATIVO','3','False','False','False','False','False','True')")
        ' entrada is 'True' only on this row. OP is the single APERTURA row and the only one at
        ' priority '4', which falls numerically between the INFORMATIVO '3' and the CIERRE '5'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','OP0..OP9999','APERTURA POR USUARIO','APERTURA','4','False','False','True','False','False','False')")
        ' autotest is 'True' only on RP. RP also holds the highest priority digit in the set, '9',
        ' and its tipo repeats its descripcion.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','RP0..RP9999','TEST PERIODICO DEL SISTEMA','TEST PERIODICO DEL SISTEMA','9','False','True','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','RS0..RS9999','SALIDA DE PROGRAMACION DE DLS','INFORMATIVO','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','AR0..AR9999','REST. DE  A.C.','RESTAURACION','7','False','False','False','False','False','True')")
        ' FA and GA are the two INCENDIO rows, both at priority '1' with no_busca_zona 'False'.
        ' Their restorations FH and GH keep that flag 'False', while the loop rows FJ and FT set
        ' it 'True'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','FA0..FA9999','ALARMA DE INCENDIO','INCENDIO','1','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','FH0..FH9999','REST. ALARMA FUEGO','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','FJ0..FJ9999','REST. LOOP DE FUEGO','RESTAURACION','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','FT0..FT9999','FALLA LOOP DE FUEGO','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','GA0..GA9999','ALARMA DE GAS','INCENDIO','1','False','False','False','False','False','False')")
        ' GB, GJ and GT cover the gas zone's bypass, restoration and failure at priorities '2',
        ' '7' and '2'. Only GT sets no_busca_zona 'True'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','GB0..GB9999','ANULACION ZONAS DE GAS','ANULACION DE ZONAS','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','GJ0..GJ9999','REST. FALLA ZONA DE GAS','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','GT0..GT9999','FALLA DE ZONA DE GAS','FALLA','2','False','False','False','False','False','True')")
        ' HA is typed PANICO at priority '1', like PA at the end. Unlike PA, it sets no_busca_zona
        ' 'True', so the two panic rows differ only in that flag, codigo and descripcion.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','HA0..HA9999','ALARMA DE COACCION','PANICO','1','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','HJ0..HJ9999','REST. FALLA ALARMA ZONA DE ESPERA','RESTAURACION','7','False','False','False','False','False','True')")
        ' HT, HJ and HH cover the failure, failure restoration and alarm restoration of the same
        ' zone type. All three set no_busca_zona 'True', and only HT is below priority '7'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','HT0..HT9999','FALLA ALARMA ZONA DE ESPERA','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','HH0..HH9999','REST. ALARMA ZONA DE ESPERA','RESTAURACION','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','GH0..GH9999','REST. ALARMA DE GAS','RESTAURACION','7','False','False','False','False','False','False')")
        ' PA is the last insert. The method returns nothing, so the caller learns no row count or
        ' status from it, and an exception is the only sign that a statement failed.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMATO SIA','PA0..PA9999','ALARMA DE PANICO','PANICO','1','False','False','False','False','False','False')")
    End Sub

End Class

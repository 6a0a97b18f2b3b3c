' Fills a lookup table named tabla with the event catalogue for the format labelled FORMATO
' CONTACT ID, writing one row per code through an ADODB connection the caller passes in.
' insert_codigos_ID runs 61 literal INSERT statements in a fixed order: 36 codes that start with
' E, then 25 that start with R. Each row holds a description, an event type, a priority and six
' flag columns, all sent as quoted text, so the database's column types decide how values such as
' '1' or 'False' are converted. The method keeps no state and opens no transaction, so the caller
' owns the connection and must open it first.
Imports System.Security.Permissions
Imports System.Management
Imports System.IO.Ports
Imports System.Threading
Imports System.Data.SqlClient
Partial Public Class frmpass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A class-level Dim is private to frmpass and shared by every partial file of the class.
    ''' Because it is typed As Object, member calls made through it are resolved only at run time.
    ''' </summary>
    Dim A As Object

    ''' <summary>
    ''' Private, so only code inside frmpass can call it. The connection must already be open, since
    ''' Execute runs each statement straight away. Execute reports a failed statement as an
    ''' exception, and this method does not catch it. Rows inserted before the failure stay in the
    ''' table unless the caller wrapped the call in its own transaction. The method does not check
    ''' for rows that already exist. Whether a second call adds duplicates or is rejected depends
    ''' only on the table's keys and constraints.
    ''' </summary>
    Private Sub insert_codigos_ID(ByVal siss_dbs As ADODB.Connection)
        ' Every row in this method uses the same column list and puts '20' in the tabla column.
        ' That value groups the whole catalogue under one table number within the shared table.
        ' The six trailing values map in order to nin_tra, autotest, entrada, correo, salida and
        ' no_busca_zona. In this row all six are 'False'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E100','EMERGENCIA MEDICA','ALARMA ACTIVADA','1','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E110','ALARMA DE FUEGO','INCENDIO','1','False','False','False','False','False','False')")
        ' The codigo here is the literal text 'E110..E119', not ten separate rows. An equality
        ' lookup for 'E115' therefore matches nothing. Only code that reads this pattern can treat
        ' it as a range. The plain 'E110' row above is a separate row with its own description.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E110..E119','ALARMA DE INCENDIO','INCENDIO','1','False','False','False','False','False','False')")
        ' Priority '1' is given only to the medical, fire, panic and robbery rows, E100 through
        ' E139. Every row from E100 to E139 except E121 leaves no_busca_zona as 'False'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E120','ALARMA DE PANICO','PANICO','1','False','False','False','False','False','False')")
        ' E121 has type PANICO and priority 1 like its neighbours, but it is the only row in that
        ' group with no_busca_zona set to 'True'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E121','CODIGO DE COAXION INGRESADO','PANICO','1','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E123','PANICO AUDIBLE','PANICO','1','False','False','False','False','False','False')")
        ' E122 is inserted after E123. The order of insertion does not affect the data, because
        ' each row is self-contained.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E122','PANICO SLENCIOSO','PANICO','1','False','False','False','False','False','False')")
        ' The second range row, stored as one text value in the same way as 'E110..E119'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E130..E139','ALARMA DE ROBO','ROBO','1','False','False','False','False','False','False')")
        ' E161 and E361 share the description ALARMA DE ZONA VIOLADA, type SABOTAJE and priority
        ' '2'. A description therefore does not identify a single code, and lookups should use
        ' codigo.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E161','ALARMA DE ZONA VIOLADA','SABOTAJE','2','False','False','False','False','False','True')")
        ' The FALLA rows from E300 to E380 all use priority '2' and set no_busca_zona to 'True'.
        ' The other five flags stay 'False'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E300','FALLA FUENTE ALIMENTACION AUXILIAR','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E301','FALLA ENERGIA ELECTRICA','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E302','BATERIA BAJA','FALLA','2','False','False','False','False','False','True')")
        ' E305 starts with E but is typed RESTAURACION with priority '7', the values used by the R
        ' rows. The prefix alone does not decide the type.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E305','REPOSICION DEL SISTEMA','RESTAURACION','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E309','FALLA TEST DE BATERIA','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E321','FALLA CIRCUITO SIRENA','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E351','FALLA DE LINEA DE TELEFONO','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E354','FALLA DE COMUNICACION','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E361','ALARMA DE ZONA VIOLADA','SABOTAJE','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E380','FALLA GENERAL DEL SISTEMA','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E383','SABOTAJE','SABOTAJE','2','False','False','False','False','False','True')")
        ' entrada is 'True' only on the APERTURA rows, which are E400, E401, E402 and E407. Each
        ' of them has priority '4'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E400','APERTURA CON DOWN LOADING','APERTURA','4','False','False','True','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E401','APERTURA POR USUARIO','APERTURA','4','False','False','True','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E402','APERTURA POR USUARIO','APERTURA','4','False','False','True','False','False','False')")
        ' INFORMATIVO rows use priority '3' and set no_busca_zona to 'True', both here and in the
        ' R block.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E405','CANCELACION DE AUTOARMADO','INFORMATIVO','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E406','APERTURA DESPUES DE UNA ALARMA','INFORMATIVO','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E407','APERTURA CON DOWN LOADING','APERTURA','4','False','False','True','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E411','DLS CONECTADO','INFORMATIVO','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E459','ALARMA DESPUES DEL CIERRE','INFORMATIVO','3','False','False','False','False','False','True')")
        ' E570 has its own type, ANULACION DE ZONAS, with priority '2'. Unlike the FALLA rows at
        ' the same priority, it leaves no_busca_zona as 'False'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E570','ANULACION DE ZONAS','ANULACION DE ZONAS','2','False','False','False','False','False','False')")
        ' This is the only row that sets autotest to 'True'. It is also the only row with priority
        ' '9'. Its tipo repeats the description text.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E602','TEST PERIODICO DEL SISTEMA','TEST PERIODICO DEL SISTEMA','9','False','True','False','False','False','False')")
        ' E623 is inserted before E622. Order does not matter here either.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E623','BUFFER 90% LLENO','INFORMATIVO','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E622','BUFFER 50% LLENO','INFORMATIVO','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E625','TIMER RESET','INFORMATIVO','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E627','INGRESO A PROGRAMACION','INFORMATIVO','3','False','False','False','False','False','True')")
        ' E986 and E988 are the last two E rows. Both are informational, with priority '3'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E986','INICIA CONEXION TARJETA LPL','INFORMATIVO','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','E988','FINALIZA CONEXION TARJETA LPL','INFORMATIVO','3','False','False','False','False','False','True')")
        ' The R block starts here. Most R rows are typed RESTAURACION with priority '7'. R100 to
        ' R130 leave no_busca_zona as 'False', and most restorations of faults set it to 'True'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R100','RESTUARACION ALARMA','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R110','REST. FUEGO','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R115','RESTAURACION ALARMA','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R120','REST. PANICO','RESTAURACION','7','False','False','False','False','False','False')")
        ' R121 sets no_busca_zona to 'True', matching its E121 counterpart.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R121','RESTAURACION CODIGO DE COAXION','RESTAURACION','7','False','False','False','False','False','True')")
        ' Another range stored as one text value. It starts at R122, so the separate R120 and R121
        ' rows do not overlap it.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R122..R129','RESTAURACION DE PANICO','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R130','RESTAURACION DE ALARMA DE ROBO','RESTAURACION','7','False','False','False','False','False','False')")
        ' From R300 to R383 each row pairs with an E code of the same number and keeps that row's
        ' no_busca_zona value of 'True'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R300','REST. FUENTE ALIMENTACION AUXILIAR','RESTAURACION','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R301','RESTAURACION ENERGIA ELECTRICA','RESTAURACION','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R302','RESTAURACION BATERIA','RESTAURACION','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R309','REST. TEST DE BATERIA','RESTAURACION','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R321','RESTAURACION CIRCUITO SIRENA','RESTAURACION','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R351','REST. DE LINEA TELEFONICA','RESTAURACION','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R354','REST. FALLA DE COMUNICACION','RESTAURACION','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R380','REST. FALLA GENERAL','RESTAURACION','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R383','REST. SABOTAJE','RESTAURACION','7','False','False','False','False','False','True')")
        ' salida is 'True' only on the CIERRE rows, which are R400, R401, R402, R403, R407 and
        ' R408. Each has priority '5'. No row sets both entrada and salida.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R400','CIERRE CON DOWN LOADING','CIERRE','5','False','False','False','False','True','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R401','CIERRE POR USUARIO','CIERRE','5','False','False','False','False','True','False')")
        ' R401 and R402 share one description, as E401 and E402 do.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R402','CIERRE POR USUARIO','CIERRE','5','False','False','False','False','True','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R403','ARMADO AUTOMATICO','CIERRE','5','False','False','False','False','True','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R407','CIERRE CON DOWN LOADING','CIERRE','5','False','False','False','False','True','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R408','ARMADO SIN DEMORA','CIERRE','5','False','False','False','False','True','False')")
        ' R411 is typed INFORMATIVO, not RESTAURACION. Like E305, it shows that the prefix does
        ' not fix the type.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R411','SALIDA DE DLS','INFORMATIVO','3','False','False','False','False','False','True')")
        ' R570 leaves no_busca_zona as 'False', matching E570.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R570','REST. ANULACION ZONAS','RESTAURACION','7','False','False','False','False','False','False')")
        ' This is the last insert. nin_tra and correo are 'False' on every one of the 61 rows, so
        ' this method never sets either flag.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMATO CONTACT ID','R627','SALE DE PROGRAMACION','INFORMATIVO','3','False','False','False','False','False','True')")
    End Sub


End Class

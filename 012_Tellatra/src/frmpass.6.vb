' Seeds the maintenance event catalogue by sending a fixed run of insert statements through an
' ADODB Connection, one statement per event code. There is no loop, branch or shared state, so
' rows reach tabla in exactly the order the calls appear. Imports ADODB is what lets the bare type
' name Connection in the parameter resolve to the ADO connection object whose Execute sends each
' SQL string. Most codes fall into families that use one prefix for the failure and another for
' the restoral over the same digits. After those families come wildcard range rows, two-character
' codes, the X block and one periodic self-test row. The caller opens the connection before the
' call and keeps charge of it afterwards; nothing here opens, closes or commits it.
Imports ADODB

Partial Public Class frmpass
    Inherits Form


    ''' <summary>
    ''' Loads the maintenance event catalogue into table tabla as rows of group '40' named
    ''' 'MAINTENANCE'. siss_dbs must be an open connection. Each Execute runs as its own statement,
    ''' and no transaction or error handling is set up here. If one insert fails, the error leaves
    ''' this method and the later rows are never sent. Rows already sent stay unless the caller
    ''' opened a transaction. Nothing checks for existing rows, so a second call sends every row
    ''' again, and the table's own keys decide whether that fails. All values go as quoted text,
    ''' priority and the six flag columns included, so the column types decide how '7' and 'False'
    ''' are stored. Only the last row sets autotest to 'True'. It is the periodic self-test range,
    ''' with type 'PERIODIC TEST SYSTEM' and priority '9'.
    ''' </summary>
    Private Sub insert_codigos_man_eng(ByVal siss_dbs As Connection)
        ' Every statement lists the same twelve columns in the same order, and values match
        ' columns by position, so a new row must keep that order. An apostrophe inside a
        ' description has to be doubled, because each value sits inside single quotes in the SQL
        ' text. The matching failure AT0000 is inserted further down, after the separator. Nothing
        ' in this method depends on a failure and its restoral being adjacent. This description
        ' keeps its trailing space, so an exact text match has to include it.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','AR0000','SHELF 1 PSU3 RESTORAL ','RESTORE','7','False','False','False','False','False','False')")
        ' The PSU rows pair by prefix with the shelf in the last digit. AT marks a failure and AR
        ' a restoral. So AT0001 and AR0001 are shelf 2, and AT0000 and AR0000 are shelf 1.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','AT0001','SHELF 2 PSU3 FAILURE','FAULT','2','False','False','False','False','False','False')")
        ' AR0001's description has no trailing space while AR0000's has one, so code that compares
        ' descriptions exactly must allow for both forms.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','AR0001','SHELF 2 PSU3 RESTORAL','RESTORE','7','False','False','False','False','False','False')")
        ' In the DC/DC3 rows the middle digits give the shelf and the last digit separates A from
        ' B. YP0100 is A on shelf 1, YP0101 is B on shelf 1 and YP0200 is A on shelf 2. Failure
        ' and restoral share the digits but use different prefixes, YP failing and YQ restoring.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YP0100','DC/DC3 A SHELF 1 FAILURE','FAULT','2','False','False','False','False','False','False')")
        ' Each DC/DC3 failure is followed at once by its restoral. Through YQ0201, each of the
        ' four A/B-by-shelf combinations gets a FAULT row at priority '2' and a RESTORE row at
        ' priority '7'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YQ0100','DC/DC3 A SHELF 1 RESTORAL','RESTORE','7','False','False','False','False','False','False')")
        ' YP0101 and YQ0101 are the B module on shelf 1. They keep the same middle digits 01 as
        ' the A pair above and use last digit 1 for B.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YP0101','DC/DC3 B SHELF 1 FAILURE','FAULT','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YQ0101','DC/DC3 B SHELF 1 RESTORAL','RESTORE','7','False','False','False','False','False','False')")
        ' Shelf 2 changes the middle digits to 02 and keeps the A/B last digit, so YP0200 differs
        ' from YP0100 only in the shelf position.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YP0200','DC/DC3 A SHELF 2 FAILURE','FAULT','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YQ0200','DC/DC3 A SHELF 2 RESTORAL','RESTORE','7','False','False','False','False','False','False')")
        ' YP0201 is the last DC/DC3 failure, B on shelf 2, and its restoral YQ0201 follows
        ' directly.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YP0201','DC/DC3 B SHELF 2 FAILURE','FAULT','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YQ0201','DC/DC3 B SHELF 2 RESTORAL','RESTORE','7','False','False','False','False','False','False')")
        ' Battery low uses the same middle-digit shelf numbering, with YT for the failure and YR
        ' for the restoral. So YT0100 pairs with YR0100, and YT0200 pairs with YR0200.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YT0100','BATTERY LOW SHELF 1','FAULT','2','False','False','False','False','False','False')")
        ' The restoral text names the shelf only by a trailing number (RESTORAL 1) instead of
        ' SHELF 1. The codigo digits, not the wording, are what this row shares with its failure.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YR0100','BATTERY LOW RESTORAL 1','RESTORE','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YT0200','BATTERY LOW SHELF 2','FAULT','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YR0200','BATTERY LOW RESTORAL 2','RESTORE','7','False','False','False','False','False','False')")
        ' Fan circuit rows use YX for the failure and YZ for the restoral. Shelf 1 gets both here,
        ' but shelf 2's restoral YZ0200 is sent only after the separator further down.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YX0100','FAN CIRCUIT SHELF 1 FAILURE','FAULT','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YZ0100','FAN CIRCUIT SHELF 1 RESTORAL','RESTORE','7','False','False','False','False','False','False')")
        ' If any call between here and YZ0200 fails, the method stops with this shelf 2 fan
        ' failure stored and its restoral never sent.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YX0200','FAN CIRCUIT SHELF 2 FAILURE','FAULT','2','False','False','False','False','False','False')")
        ' Printer failures use prefix VZ and restorals VY. 0100 and 0200 are the TCP/IP printers
        ' of shelves 1 and 2, and 0101 and 0201 are the parallel ones.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','VZ0100','TCP/IP SHELF 1 PRINTER FAILURE','FAULT','2','False','False','False','False','False','False')")
        ' VY0100 restores the shelf 1 TCP/IP printer failure directly above it. Every printer
        ' failure in this group is followed immediately by its restoral.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','VY0100','TCP/IP SHELF 1 PRINTER RESTORAL','RESTORE','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','VZ0200','TCP/IP SHELF 2 PRINTER FAILURE','FAULT','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','VY0200','TCP/IP SHELF 2 PRINTER RESTORAL','RESTORE','7','False','False','False','False','False','False')")
        ' The parallel printers keep the shelf in the middle digits and use last digit 1, the same
        ' scheme the DC/DC3 rows use for their B module.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','VZ0101','PARALLEL SHELF 1 PRINTER FAILURE','FAULT','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','VY0101','PARALLEL SHELF 1 PRINTER RESTORAL','RESTORE','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','VZ0201','PARALLEL SHELF 2 PRINTER FAILURE','FAULT','2','False','False','False','False','False','False')")
        ' VY0201 ends the printer rows. All eight use the same priorities, '2' for the VZ failures
        ' and '7' for the VY restorals.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','VY0201','PARALLEL SHELF 2 PRINTER RESTORAL','RESTORE','7','False','False','False','False','False','False')")
        ' The SG-TCP/IP rows pair NT failures with NR restorals. The SG-SERIAL rows below pair YC
        ' with YK, each on the same digits.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','NT0100','SG-TCP/IP SHELF 1 FAILURE','FAULT','2','False','False','False','False','False','False')")
        ' NR0100 restores NT0100, and shelf 2 uses the 0200 digits, so both SG-TCP/IP codes end in
        ' 00.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','NR0100','SG-TCP/IP SHELF 1 RESTORAL','RESTORE','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','NT0200','SG-TCP/IP SHELF 2 FAILURE','FAULT','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','NR0200','SG-TCP/IP SHELF 2 RESTORAL','RESTORE','7','False','False','False','False','False','False')")
        ' SG-SERIAL codes end in 01 on both shelves (0101 and 0201), where SG-TCP/IP codes end in
        ' 00. On each shelf, the last digit is what separates the serial rows from the TCP/IP
        ' rows.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YC0101','SG-SERIAL SHELF 1 FAILURE','FAULT','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YK0101','SG-SERIAL SHELF 1 RESTORAL','RESTORE','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YC0201','SG-SERIAL SHELF 2 FAILURE','FAULT','2','False','False','False','False','False','False')")
        ' YK0201 closes the last fixed-code pair of this block. The rows that follow store a
        ' pattern in codigo instead of a single code.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YK0201','SG-SERIAL SHELF 2 RESTORAL','RESTORE','7','False','False','False','False','False','False')")
        ' The range is stored as the single literal text 'YD0..YD9999' in one row and is not
        ' expanded into separate codes. Matching a received code against it is left to whatever
        ' reads the row. At 11 characters this is the longest codigo here, so the codigo column
        ' must hold at least 11.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YD0..YD9999','LINE CARD ABSENT','FAULT','2','False','False','False','False','False','False')")
        ' YE0..YE9999 is the restoral range for the YD0..YD9999 fault range. It is stored the same
        ' literal way and at the same 11-character length, so whatever reads one pattern has to
        ' read the other identically.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YE0..YE9999','LINE CARD RESTORE','RESTORE','7','False','False','False','False','False','False')")
        ' At 57 characters this is the longest description in the method, so the descripcion
        ' column must be at least that wide.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YO0..YO9999','INTERNAL COMMUNICATION ERROR (COMPUTER, PRINTER, CONSOLE)','FAULT','2','False','False','False','False','False','False')")
        ' This INFORMATIVE row uses priority '2', the same value the FAULT rows use. The later X
        ' rows put INFORMATIVE at '3'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','LB0..LB9999','OPERATOR ACTIVITY MODE','INFORMATIVE','2','False','False','False','False','False','False')")
        ' RR0001 and RR0002 are RESTORE rows with no RR failure partner. Their digits line up with
        ' the CPM3 failure rows YX0001 (primary) and YZ0002 (secondary) just below.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','RR0001','PRIMARY CPM3 POWER UP','RESTORE','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','RR0002','SECONDARY CPM3 POWER UP','RESTORE','7','False','False','False','False','False','False')")
        ' YX0001 shares the YX prefix with the fan circuit failures. YZ0002 uses YZ, the prefix of
        ' the fan restorals, yet it is a FAULT row. The prefix alone does not separate failure
        ' from restoral here; the tipo column does.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YX0001','PRIMARY CPM3 FAILURE','FAULT','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YZ0002','SECONDARY CPM3 FAILURE','FAULT','2','False','False','False','False','False','False')")
        ' UPS rows reuse the AT/AR and YT/YR prefixes but put the shelf in the middle digits and
        ' 02 at the end: AT0102 is shelf 1 UPS AC and AT0202 is shelf 2. This differs from the
        ' PSU3 rows, where AT0000 and AT0001 carry the shelf in the last digit.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','AT0102','SHELF 1 UPS AC FAIL (PGM IN)','FAULT','2','False','False','False','False','False','False')")
        ' AR0102 restores AT0102 and keeps priority '7', like the PSU3 restorals that share its AR
        ' prefix.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','AR0102','SHELF 1 UPS AC RESTORE','RESTORE','7','False','False','False','False','False','False')")
        ' In both UPS low-battery pairs the RESTORE row is sent before its FAULT row, the reverse
        ' of the other pairs. Nothing in the method relies on that order.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YR0102','SHELF 1 UPS LOW BATTERY RESTORE','RESTORE','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YT0102','SHELF 1 UPS LOW BATTERY','FAULT','2','False','False','False','False','False','False')")
        ' AT0202 mirrors AT0102, with the shelf digits changed to 02 and the same (PGM IN) suffix.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','AT0202','SHELF 2 UPS AC FAIL (PGM IN)','FAULT','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','AR0202','SHELF 2 UPS AC RESTORE','RESTORE','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YR0202','SHELF 2 UPS LOW BATTERY RESTORE','RESTORE','7','False','False','False','False','False','False')")
        ' Only the shelf 2 low-battery failure carries (PGM IN); its shelf 1 counterpart YT0102
        ' does not. Descriptions therefore do not follow one template across shelves.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YT0202','SHELF 2 UPS LOW BATTERY (PGM IN)','FAULT','2','False','False','False','False','False','False')")
        ' These short codes are text, so '01' keeps its leading zero and is a different codigo
        ' from '1'. Faults here take priority '2' and restorals '7', matching the longer codes
        ' above.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','01','PRINTER ERROR','FAULT','2','False','False','False','False','False','False')")
        ' The two-digit codes pair an odd failure with the next even restoral: 01/02, 03/04,
        ' 05/06, 07/08, 11/12 and 15/16.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','02','PRINTER RESTORE','RESTORE','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','03','BATTERY LOW','FAULT','2','False','False','False','False','False','False')")
        ' The restoral '04' names BATTERY 12 WATTS, while its failure '03' says only BATTERY LOW.
        ' The 8-watt variant is the separate pair '11' and '12'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','04','BATTERY 12 WATTS RESTORE','RESTORE','7','False','False','False','False','False','False')")
        ' '05' keeps a trailing space in its description, so an exact text match on COMMUNICATION
        ' FAULT has to include it.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','05','COMMUNICATION FAULT ','FAULT','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','06','COMMUNICATION RESTORAL','RESTORE','7','False','False','False','False','False','False')")
        ' '07' is INFORMATIVE rather than FAULT yet uses priority '2', and its partner '08' is
        ' still a RESTORE at '7'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','07','CPM TAMPER','INFORMATIVE','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','08','CPM TAMPER RESTORE','RESTORE','7','False','False','False','False','False','False')")
        ' Codes 09, 10, 13 and 14 are never inserted, so a lookup of any of them in this group
        ' finds no row.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','11','BATTERY LOW 8 WATTS','FAULT','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','12','BATTERY LOW 8 WATTS RESTORE','RESTORE','7','False','False','False','False','False','False')")
        ' '15' has the description AC FAULT at priority '2'. X13 further down reuses that same
        ' text at priority '3', so one description can carry different priorities depending on
        ' codigo.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','15','AC FAULT','FAULT','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','16','AC FAULT RESTORE','RESTORE','7','False','False','False','False','False','False')")
        ' D0 is INFORMATIVE at priority '2' and has no RESTORE partner in this method.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','D0','CPM RESET','INFORMATIVE','2','False','False','False','False','False','False')")
        ' Line faults F1 to F4 pair by number with the restorals E1 to E4 below.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','F1','LINE 1 FAULT','FAULT','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','F2','LINE 2 FAULT','FAULT','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','F3','LINE 3 FAULT','FAULT','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','F4','LINE 4 FAULT','FAULT','2','False','False','False','False','False','False')")
        ' E1 to E4 restore F1 to F4 in the same numeric order. All four faults are sent before any
        ' of the restorals.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','E1','LINE 1 FAULT RESTORE','RESTORE','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','E2','LINE 2 FAULT RESTORE','RESTORE','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','E3','LINE 3 FAULT RESTORE','RESTORE','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','E4','LINE 4 FAULT RESTORE','RESTORE','7','False','False','False','False','False','False')")
        '---------------------------------------------
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','AT0000','SHELF 1 PSU3 FAILURE','FAULT','2','False','False','False','False','False','False')")
        ' YZ0200 closes the shelf 2 fan circuit pair opened by YX0200 in the first block. Only
        ' after this call do YX0100 and YX0200 each have a YZ restoral in the table.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','YZ0200','FAN CIRCUIT SHELF 2 RESTORAL','RESTORE','7','False','False','False','False','False','False')")
        ' This is the only row in the method with priority '1'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','B','COMMUNICATION FAIL','FAULT','1','False','False','False','False','False','False')")
        '---------------------------------------------
        'CODIGOS PARA MANTENIMIENTO 2016
        '---------------------------------------------
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X0','HANDLING KEYBOARD','INFORMATIVE','3','False','False','False','False','False','False')")
        ' X1 and X9 share the description TECHNICAL REVIEW, so descripcion alone does not identify
        ' a row.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X1','TECHNICAL REVIEW','INFORMATIVE','3','False','False','False','False','False','False')")
        ' X9 follows X1 directly, and the single-digit codes X2, X3, X4, X7 and X8 are never
        ' inserted. X5 and X6 appear near the end of the method.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X9','TECHNICAL REVIEW','INFORMATIVE','3','False','False','False','False','False','False')")
        ' As text, X10 sorts after X1 and before X11 and X2, so any ordering by codigo follows
        ' that order, not the numbers. The rows are inserted in neither order; for example, X41 to
        ' X50 come before X19.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X10','BATTERY LOW RESTORE','RESTORE','7','False','False','False','False','False','False')")
        ' X11 is a FAULT at priority '3'. Its neighbours X10 and X12 both carry the description
        ' BATTERY LOW RESTORE, so two restoral codes share one text.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X11','BATTERY LOW FAILURE','FAULT','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X12','BATTERY LOW RESTORE','RESTORE','7','False','False','False','False','False','False')")
        ' X13 and X14 are an AC fault pair at '3' and '7'. Their texts match the two-digit pair
        ' '15' and '16', whose fault row uses '2'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X13','AC FAULT','FAULT','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X14','AC FAULT RESTORE','RESTORE','7','False','False','False','False','False','False')")
        ' X15 PAPER IN is INFORMATIVE at '3', while X16 PAPER OUT is typed RESTORE and takes '7'.
        ' In this block the priorities follow the tipo values, not the wording.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X15','PAPER IN','INFORMATIVE','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X16','PAPER OUT','RESTORE','7','False','False','False','False','False','False')")
        ' X17 and X18 both stay INFORMATIVE at '3', so the programming in/out pair has no RESTORE
        ' side.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X17','PROGRAMMING IN','INFORMATIVE','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X18','PROGRAMMING OUT','INFORMATIVE','3','False','False','False','False','False','False')")
        ' X41 to X50 form a run of ten INFORMATIVE codes, all at '3', with no RESTORE row among
        ' them.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X41','PROGRAMMING IN SOFTWARE','INFORMATIVE','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X42','ACCEPTED BY SOFTWARE PROGRAMMING','INFORMATIVE','3','False','False','False','False','False','False')")
        ' X43's description ends in a space, so its exact text is PROGRAMMING FAULT followed by
        ' that space. Despite the word FAULT, its tipo is INFORMATIVE.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X43','PROGRAMMING FAULT ','INFORMATIVE','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X44','PROGRAMMING DENIED','INFORMATIVE','3','False','False','False','False','False','False')")
        ' X45 says PARAMETER and X46 says PARAMETERS, so a text search for one spelling misses the
        ' other row.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X45','REMOTE PARAMETER IN','INFORMATIVE','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X46','REMOTE PARAMETERS ACCEPTED','INFORMATIVE','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X47','PROGRAMMING IN BY REMOTE SOFTWARE','INFORMATIVE','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X48','PROGRAMMING OUT BY REMOTE SOFTWARE','INFORMATIVE','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X49','REMOTE SOFTWARE PROGRAMMING FAILED','INFORMATIVE','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X50','REMOTE SOFTWARE PROGRAMMING DENIED','INFORMATIVE','3','False','False','False','False','False','False')")
        ' X19 and X20, the printer on-line and off-line codes, are both INFORMATIVE. The two-digit
        ' printer pair '01'/'02' is typed FAULT/RESTORE instead.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X19','PRINTER ON LINE','INFORMATIVE','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X20','PRINTER OFF LINE','INFORMATIVE','3','False','False','False','False','False','False')")
        ' X21 is INFORMATIVE at '3', while its restoral X22 is RESTORE at '7'. This pair mixes
        ' tipos the same way X35 and X37 do below.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X21','EXTERNAL PRINTER ERROR','INFORMATIVE','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X22','EXTERNAL PRINTER ERROR RESTORAL','RESTORE','7','False','False','False','False','False','False')")
        ' X30 and X31 are INFORMATIVE rows, and X32 restores X31; their descriptions differ only
        ' by the word RESTORAL.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X30','COMPUTER COMMUNICATION ERROR','INFORMATIVE','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X31','COMPUTER COMMUNICATION PROBLEM','INFORMATIVE','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X32','COMPUTER COMMUNICATION PROBLEM RESTORAL','RESTORE','7','False','False','False','False','False','False')")
        ' X33 and X5 are the only faults in this block at priority '2'. The other X faults use
        ' '3', and every X restoral uses '7'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X33','UPS AC FAILURE','FAULT','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X34','UPS AC RESTORAL','RESTORE','7','False','False','False','False','False','False')")
        ' X35 is typed INFORMATIVE rather than FAULT, so its pair with X37 is INFORMATIVE/RESTORE.
        ' X36 is never inserted.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X35','UPS BATTERY LOW','INFORMATIVE','3','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X37','UPS BATTERY LOW RESTORE','RESTORE','7','False','False','False','False','False','False')")
        ' X5's description has two spaces between LINE and FAILURE, so an exact text match has to
        ' include both.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X5','TELEPHONE LINE  FAILURE','FAULT','2','False','False','False','False','False','False')")
        ' X6 restores X5. The digits 5 and 6 fall below the X10-and-up numbering that most of this
        ' block uses.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X6','TELEPHONE LINE FAILURE RESTORE','RESTORE','7','False','False','False','False','False','False')")
        ' X64 is a RESTORE row at '7', and this method inserts no X fault with the number 64 or 63
        ' to pair with it.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','X64','TELEPHONE LINE RESET','RESTORE','7','False','False','False','False','False','False')")
        'Codigos para pruebas periodicas
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('40','MAINTENANCE','RP0..RP9999','AUTOTEST INTERNAL','PERIODIC TEST SYSTEM','9','False','True','False','False','False','False')")
    End Sub


End Class

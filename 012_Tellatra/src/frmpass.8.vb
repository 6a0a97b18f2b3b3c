' Fills a lookup table with the English-language catalogue of Contact ID event codes. It runs one
' literal INSERT per code through an ADODB connection that the caller supplies. Every row shares
' table number '20' and the format name. Rows differ in code, description, event type, priority
' and six True/False flags, all stored as quoted text. The method does not open, close or commit
' anything itself, so the connection must already be open and any transaction belongs to the
' caller.
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports GMap.NET
Imports GMap.NET.MapProviders
Imports GMap.NET.WindowsForms
Imports GMap.NET.WindowsForms.Markers
Imports System.Threading
Imports System.Management
Imports ADODB

Partial Public Class frmpass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs 61 separate Execute calls with no error handling. If one statement fails, the exception
    ''' propagates and the rows already inserted stay in place unless the caller rolls back. Nothing
    ''' checks for existing rows, so a second call inserts the whole set again unless the table
    ''' itself rejects duplicates.
    ''' </summary>
    Private Sub insert_codigos_ID_eng(ByVal siss_dbs As Connection)
        ' Every statement uses the same column order: tabla, nombre, codigo, descripcion, tipo,
        ' prioridad, then the flags nin_tra, autotest, entrada, correo, salida and no_busca_zona.
        ' Every value is a quoted literal, including the priority digit and the flags, so the
        ' database must convert '1' or 'False' to whatever types those columns have.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E100','KEYPAD MEDICAL EMERGENCY','ALARM ON','1','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E110','FIRE ALARM','FIRE','1','False','False','False','False','False','False')")
        ' E110 has its own row and is also covered by the range text 'E110..E119'. The range is
        ' stored verbatim as one codigo value and is not expanded here, so any matching against it
        ' happens wherever this table is read.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E110..E119','FIRE ALARM','FIRE','1','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E120','PANIC ALARM','PANIC','1','False','False','False','False','False','False')")
        ' Duress is the only priority-'1' E row with no_busca_zona set to 'True'. The panic,
        ' audible panic and silent panic rows around it keep 'False'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E121','DURESS ALARM','PANIC','1','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E123','AUDIBLE PANIC','PANIC','1','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E122','SILENT PANIC','PANIC','1','False','False','False','False','False','False')")
        ' Priority '1' appears only on E100 and the fire, panic, duress and burglary rows. Later
        ' rows use '2' for faults, sabotage and bypass, '3' for informative, '4' for open, '5' for
        ' close, '7' for restore and '9' for the periodic test.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E130..E139','BURGLARY ALARM','BURGLARY','1','False','False','False','False','False','False')")
        ' E161 and E361 carry the same description and the same SABOTAGE type, so two different
        ' codes map to one kind of event in this table.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E161','ALARM ZONE VIOLATED','SABOTAGE','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E300','AUXILIARY POWER SUPPLY FAILURE','FAULT','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E301','AC POWER FAILURE','FAULT','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E302','BATTERY LOW','FAULT','2','False','False','False','False','False','True')")
        ' E305 is the only E-prefixed row typed RESTORE. It takes the restore priority '7' instead
        ' of the fault priority '2' used by the rows around it.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E305','SYSTEM REPLACEMENT','RESTORE','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E309','BATTERY TEST FAILURE','FAULT','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E321','SIREN CIRCUIT FAILURE','FAULT','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E351','TELEPHONE LINE FAILURE','FAULT','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E354','COMUNICATION FAILURE','FAULT','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E361','ALARM ZONE VIOLATED','SABOTAGE','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E380','GENERAL SYSTEM FAILURE','FAULT','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E383','SABOTAGE','SABOTAGE','2','False','False','False','False','False','True')")
        ' entrada is 'True' only on the four OPEN rows E400, E401, E402 and E407. Every other row,
        ' including the informative 4xx rows between them, keeps 'False'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E400','DOWN LOADING OPENING','OPEN','4','False','False','True','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E401','OPEN','OPEN','4','False','False','True','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E402','OPEN','OPEN','4','False','False','True','False','False','False')")
        ' E405, E406, E411 and E459 sit among the 4xx open codes but are typed INFORMATIVE, with
        ' priority '3', entrada 'False' and no_busca_zona 'True'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E405','CANCELL OF AUTO-ARMING','INFORMATIVE','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E406','OPENING AFTER AN ALARM','INFORMATIVE','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E407','DOWN LOADING OPENING','OPEN','4','False','False','True','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E411','DOWN LOADING IN','INFORMATIVE','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E459','AFTER CLOSING ALARM','INFORMATIVE','3','False','False','False','False','False','True')")
        ' E570 uses its own type string, ZONE BYPASS, rather than FAULT or SABOTAGE, while sharing
        ' their priority '2'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E570','ZONE BYPASS','ZONE BYPASS','2','False','False','False','False','False','True')")
        ' E602 is the only row with autotest 'True'. It also carries the largest priority number
        ' used anywhere in this method, '9'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E602','PERIODIC TEST SYSTEM','PERIODIC TEST SYSTEM','9','False','True','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E623','EVENT BUFFER 90%','INFORMATIVE','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E622','EVENT BUFFER 50%','INFORMATIVE','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E625','TIMER RESET','INFORMATIVE','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E627','PROGRAMING IN','INFORMATIVE','3','False','False','False','False','False','True')")
        ' E986 and E988 are informative rows like the 6xx buffer and programming rows, and no R
        ' row in this method has their numbers.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E986','CONNECTION BOARD BEGINS LPL','INFORMATIVE','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','E988','ENDING CARD CONNECTION LPL','INFORMATIVE','3','False','False','False','False','False','True')")

        ' Wherever an R row has the same number as an E row above, both rows have the same
        ' no_busca_zona value. For example, R301 and E301 are both 'True', and R100 and E100 are
        ' both 'False'. Most R rows are typed RESTORE with priority '7'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R100','ARLARM RESTORE','RESTORE','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R110','FIRE RESTORE','RESTORE','7','False','False','False','False','False','False')")
        ' No E115 row exists here; that number only falls inside the 'E110..E119' range text,
        ' while R115 has its own row with the same description as R100.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R115','ARLARM RESTORE','RESTORE','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R120','PANIC RESTORE','RESTORE','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R121','DURESS RESTORE','RESTORE','7','False','False','False','False','False','True')")
        ' 'R122..R129' is stored as a single range value like the E ranges. R121 is inserted
        ' separately with no_busca_zona 'True', while the range row keeps 'False'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R122..R129','PANIC RESTORE','RESTORE','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R130','BURGLARY RESTORE','RESTORE','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R300','AUXILIARY POWER SUPPLY RESTORE','RESTORE','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R301','AC POWER RESTORE','RESTORE','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R302','BATTERY LOW RESTORE','RESTORE','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R309','BATTERY TEST RESTORE','RESTORE','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R321','SIREN CIRCUIT RESTORE','RESTORE','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R351','TELEPHONE LINE RESTORE','RESTORE','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R354','COMMUNICATION FAILURE RESTORE','RESTORE','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R380','GENERAL SYSTEM FAILURE RESTORE','RESTORE','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R383','SABOTAGE RESTORE','RESTORE','7','False','False','False','False','False','True')")
        ' salida is 'True' only on the six CLOSE rows R400, R401, R402, R403, R407 and R408, which
        ' mirror entrada on the OPEN rows. All six use priority '5'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R400','DOWN LOADING CLOSING','CLOSE','5','False','False','False','False','True','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R401','CLOSE','CLOSE','5','False','False','False','False','True','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R402','CLOSE','CLOSE','5','False','False','False','False','True','False')")
        ' R403 and R408 have no E row with the same number in this method. They stand alone as
        ' CLOSE entries.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R403','AUTOMATIC CLOSE','CLOSE','5','False','False','False','False','True','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R407','DOWN LOADING CLOSING','CLOSE','5','False','False','False','False','True','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R408','ARMED PROMPTLY','CLOSE','5','False','False','False','False','True','False')")
        ' R411 and R627 are the only R rows typed INFORMATIVE, with priority '3'. They keep the
        ' same type and no_busca_zona value as E411 and E627.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R411','DOWN LOADING OUT','INFORMATIVE','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R570','ZONE BYPASS RESTORE','RESTORE','7','False','False','False','False','False','True')")
        ' nin_tra and correo are 'False' on every row this method inserts, so nothing here sets
        ' either flag for any code.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('20','FORMAT CONTACT ID','R627','PROGRAMMING OUT','INFORMATIVE','3','False','False','False','False','False','True')")

    End Sub
End Class

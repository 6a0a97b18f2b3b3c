' Loads the English SIA event-code catalogue into the shared lookup table tabla, with one fixed
' INSERT per code sent over an ADODB Connection that the caller supplies. The ADODB import lets
' the parameter be typed as a plain Connection. The method keeps no state of its own: the
' connection passed in is the only thing it shares with the rest of frmpass. The data travels one
' way, from the literal SQL strings to the database. Nothing is read back, and no value here
' depends on another.
Imports ADODB

Partial Public Class frmpass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Inserts one row per SIA event code into tabla through siss_dbs, which must already be open.
    ''' Each Execute is its own statement, and no transaction is started here. If one insert fails,
    ''' the error leaves this method and rows already inserted stay unless the caller began a
    ''' transaction. Nothing checks for existing rows, so a second call adds every code again.
    ''' </summary>
    Private Sub insert_codigos_sia_eng(ByVal siss_dbs As Connection)

        ' Every row carries tabla '10' and nombre 'FORMAT SIA', and those two values group this
        ' set, so a new code needs both. codigo holds a two-letter SIA code with its numeric
        ' range, e.g. 'UT0..UT9999' covers UT0 through UT9999. All values are quoted text,
        ' including prioridad and the six 'True'/'False' flags. nin_tra is 'False' on every row
        ' here.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','UT0..UT9999','DOOR OPEN','INFORMATIVE','3','False','False','False','False','False','True')")
        ' The rows are not sorted by code or by category, and no column refers to another row. To
        ' edit an entry, find it by its codigo text. Its position in the list does not matter.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','UJ0..UJ9999','DOOR CLOSE','INFORMATIVE','3','False','False','False','False','False','True')")
        ' Every row whose tipo is 'RESTORE' uses priority '7', and YK is one of them. A new
        ' restore code should keep that pairing so it ranks with the other restores.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','YK0..YK9999','NETWORK TRANSMISSION','RESTORE','7','False','False','False','False','False','True')")
        ' Priority numbers used across these rows: 1 for alarms, panic, medical and the most
        ' serious faults; 2 for other faults and most bypasses; 3 for most informative codes; 4
        ' for open; 5 for close; 7 for restores; 9 for the periodic test. tipo and prioridad are
        ' set independently per row, so both must be chosen when adding a code.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','YX0..YX9999','GENERAL SYSTEM FAILURE','FAULT','1','False','False','False','False','False','True')")
        ' YX and YZ form a failure/restore pair: 'FAULT' at priority '1' and 'RESTORE' at priority
        ' '7'. Both have no_busca_zona set to 'True'. In every fault/restore pair in this set, the
        ' two rows carry the same no_busca_zona value.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','YZ0..YZ9999','GENERAL SYSTEM FAILURE RESTORE','RESTORE','7','False','False','False','False','False','True')")
        ' JL uses the default informative profile: tipo 'INFORMATIVE', priority '3', and every
        ' flag 'False' except no_busca_zona. Most of the informative rows below copy this profile.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','JL0..JL9999','EVENT BUFFER 75%','INFORMATIVE','3','False','False','False','False','False','True')")
        ' LR is the restore for the telephone-line fault LT, which is inserted later. The table
        ' has no key linking the pair, so the restore row can come before its fault row.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','LR0..LR9999','TELEPHONE LINE RESTORE','RESTORE','7','False','False','False','False','False','True')")
        ' ET is a communication failure with priority '1', the same rank as the alarm codes. Its
        ' restore, ER, follows directly.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','ET0..ET9999','TLINK COMMUNICATION FAILURE','FAULT','1','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','ER0..ER9999','TLINK COMMUNICATION FAILURE RESTORE','RESTORE','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','OR00..OR9999','OPENING AFTER AN ALARM','INFORMATIVE','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','CR0..CR9999','AFTER CLOSING ALARM','INFORMATIVE','3','False','False','False','False','False','True')")
        ' 'MEDICAL EMERGENCY' appears as a tipo only on MA. Its restore, MH, uses the shared
        ' 'RESTORE' tipo, as every restore row here does.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','MA0..MA9999','KEYPAD MEDICAL EMERGENCY','MEDICAL EMERGENCY','1','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','MH0..MH9999','KEYPAD MEDICAL EMERGENCY RESTORE','RESTORE','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','UB0..UB9999','ZONE BYPASS ','ZONE BYPASS','3','False','False','False','False','False','False')")
        ' salida is 'True' only on the closing codes CG, CL and CA, which all use tipo 'CLOSE' and
        ' priority 5.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','CG0..CG9999','DOWN LOADING CLOSING','CLOSE','5','False','False','False','False','True','False')")
        ' LT and YS, both inserted in this block, have the same descripcion text. This shows that
        ' descripcion is not unique: codigo is the only column that tells rows apart.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','LT0..LT9999','TELEPHONE LINE FAULT','FAULT','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','PH0..PH9999','PANIC RESTORE','RESTORE','7','False','False','False','False','False','False')")
        ' BV is the only row with tipo 'ALARM ON'. Unlike the other alarm-type rows, it is ranked
        ' at priority '2', not '1'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','BV0..BV9999','CROSSED ZONES ALARM','ALARM ON','2','False','False','False','False','False','True')")
        ' YS uses the same fault profile as LT: tipo 'FAULT', priority '2', and no_busca_zona
        ' 'True'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','YS0..YS9999','TELEPHONE LINE FAULT','FAULT','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','YC0..YC9999','NETWORK COMMUNICATION FAUL','FAULT','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','LS0..LS9999','PROGRAMING OUT','INFORMATIVE','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','LB0..LB9999','PROGRAMING IN','INFORMATIVE','3','False','False','False','False','False','True')")
        ' XT and YT, the two battery-low codes, share one profile: 'FAULT', priority '2', and
        ' no_busca_zona 'True'. Only the codigo and descripcion differ.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','XT0..XT9999','BATTERY LOW WIRELESS MODULE ','FAULT','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','YT0..YT9999','BATTERY LOW','FAULT','2','False','False','False','False','False','True')")
        ' CL is the plain close code. It has the same flag pattern as CG and CA, with salida
        ' 'True' and no_busca_zona 'False'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','CL0..CL9999','CLOSE','CLOSE','5','False','False','False','False','True','False')")
        ' AT pairs with AR, which is inserted further down. Both set no_busca_zona to 'True',
        ' following the fault/restore rule noted above.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','AT0..AT9999','AC POWER FAILURE','FAULT','2','False','False','False','False','False','True')")
        ' The last column, no_busca_zona, is 'False' on the burglary, fire, gas and PA/PH panic
        ' rows, their bypass and restore rows, OP, RP and the three close codes. It is 'True' on
        ' the rest, including the HA duress, BV crossed-zones and MA medical alarms. When adding a
        ' code, copy the value from the closest matching row.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','BA0..BA9999','BURGLARY ALARM','BURGLARY','1','False','False','False','False','False','False')")
        ' BB is a bypass at priority '2'. Like the burglary alarm it relates to, it keeps
        ' no_busca_zona 'False'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','BB0..BB9999','ZONE BYPASS','ZONE BYPASS','2','False','False','False','False','False','False')")
        ' BC cancels an alarm but is stored as a plain informative row at priority '3'. Nothing in
        ' this row connects it to BA.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','BC0..BC9999','ALARM CANCELLED','INFORMATIVE','3','False','False','False','False','False','True')")
        ' BH, the burglary restore, takes no_busca_zona 'False' from BA. This follows the rule
        ' that a restore row carries the same value as the alarm it restores.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','BH0..BH9999','BURGLARY ALARM RESTORE','RESTORE','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','BJ0..BJ9999','BURGLARY ALARM PROBLEM RESTORE','RESTORE','7','False','False','False','False','False','False')")
        ' CA is the third and last closing code. Along with CG and CL, it makes up the set of rows
        ' with salida 'True'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','CA0..CA9999','AUTOMATIC CLOSE','CLOSE','5','False','False','False','False','True','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','CT0..CT9999','OPENING PERIOD EXCEEDED','INFORMATIVE','3','False','False','False','False','False','True')")
        ' CW is stored as a 'FAULT' at priority '2', even though the event it describes is an
        ' arming action.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','CW0..CW9999','ARMED FORCED BYPASS ZONE WITH','FAULT','2','False','False','False','False','False','True')")
        ' DD and DF are an access pair with identical columns apart from codigo and descripcion.
        ' Both are informative at priority '3'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','DD0..DD9999','ACCESS DENIED','INFORMATIVE','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','DF0..DF9999','ACCESS GUARANTEED','INFORMATIVE','3','False','False','False','False','False','True')")
        ' OP is the only row with entrada set to 'True'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','OP0..OP9999','OPEN','OPEN','4','False','False','True','False','False','False')")
        ' RP is the only row with autotest set to 'True', and it carries the largest priority
        ' number in the set, 9.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','RP0..RP9999','PERIODIC TEST SYSTEM','PERIODIC TEST SYSTEM','9','False','True','False','False','False','False')")
        ' RS pairs in meaning with CG, the downloading close, but it is an informative row. Its
        ' salida is 'False' and its priority is '3', not '5'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','RS0..RS9999','DOWN LOADING OUT','INFORMATIVE','3','False','False','False','False','False','True')")
        ' AR closes the AC power pair begun by AT, with 'RESTORE' at priority '7' and
        ' no_busca_zona 'True'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','AR0..AR9999','AC POWER FAILURE RESTORE','RESTORE','7','False','False','False','False','False','True')")
        ' FA is stored with tipo 'FIRE' at priority '1'. The later gas alarm GA reuses this same
        ' tipo text.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','FA0..FA9999','FIRE ALARM','FIRE','1','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','FH0..FH9999','FIRE ALARM RESTORE','RESTORE','7','False','False','False','False','False','False')")

        ' The fire-loop pair is inserted restore first: FJ, then FT. Both have no_busca_zona
        ' 'True', while the fire alarm pair FA/FH uses 'False'. This shows that the value depends
        ' on whether the row is an alarm or a fault, not on the subsystem.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','FJ0..FJ9999','FIRE LOOP RESTORE','RESTORE','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','FT0..FT9999','FIRE LOOP FAILURE','FAULT','2','False','False','False','False','False','True')")
        ' GA has no tipo of its own. It is stored as 'FIRE' at priority '1', with no_busca_zona
        ' 'False' like FA.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','GA0..GA9999','GAS ALARM','FIRE','1','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','GB0..GB9999','ZONE BYPASS GAS','ZONE BYPASS','2','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','GJ0..GJ9999','ZONE GAS FAILURE RESTORE','RESTORE','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','GT0..GT9999','ZONE GAS FAILURE','FAULT','2','False','False','False','False','False','True')")
        ' HA is a 'PANIC' row at priority '1', as PA is. However, HA sets no_busca_zona to 'True'
        ' and PA sets it to 'False', so the tipo alone does not settle that flag.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','HA0..HA9999','DURESS ALARM','PANIC','1','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','HJ0..HJ9999','DELAY ZONE FAILURE RESTORE','RESTORE','7','False','False','False','False','False','True')")
        ' HT and HJ form the delay-zone fault/restore pair. Both set no_busca_zona to 'True', like
        ' every other fault and fault-restore row in this method.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','HT0..HT9999','DELAY ZONE FAILURE','FAULT','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','HH0..HH9999','DELAY ZONE ALARM RESTORE','RESTORE','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','GH0..GH9999','GAS ALARM RESTORE','RESTORE','7','False','False','False','False','False','False')")

        ' PA is the final insert. The method returns nothing, so a caller can only tell that all
        ' 54 rows were sent by the method returning without an error.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('10','FORMAT SIA','PA0..PA9999','PANIC ALARM','PANIC','1','False','False','False','False','False','False')")

    End Sub


End Class

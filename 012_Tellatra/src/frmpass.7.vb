' Writes a fixed catalogue of "FORMAT 4 + 2" event codes into the tabla table, under table number
' 30, through an ADODB connection the caller has already opened. The method runs one literal
' INSERT per code, in sequence, with no parameters and no transaction around them. If one Execute
' raises, the rows inserted before it stay in place and the later ones are not written. Nothing
' here checks for existing rows, so a second call adds the same rows again unless the table itself
' rejects them.
Imports System.Data.OleDb
Imports ADODB
Imports GMap.NET
Imports GMap.NET.WindowsForms
Imports GMap.NET.MapProviders
Imports GMap.NET.WindowsForms.Markers
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.IO.Ports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Management
Partial Public Class frmpass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Expects siss_dbs to be open. Each row fills every listed column with a quoted string,
    ''' including the flag columns, which hold the text 'True' or 'False'. Priorities follow one
    ''' pattern across the rows: 1 for alarms, 2 for faults, 3 for informative, 4 for open, 5 for
    ''' close, 7 for restores and 9 for the periodic test.
    ''' </summary>
    Private Sub insert_codigos_42_eng(ByVal siss_dbs As ADODB.Connection)
        ' A codigo written as '11..19' stores one row covering a span of codes as plain text
        ' rather than nine separate rows. Every ranged row keeps no_busca_zona at 'False'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMAT 4 + 2','11..19','FIRE ALARM ZONE','FIRE','1','False','False','False','False','False','False')")
        ' CLOSE USER is the only row with salida set to 'True'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMAT 4 + 2','41..49','CLOSE USER','CLOSE','5','False','False','False','False','True','False')")
        ' OPEN USER is the only row with entrada set to 'True', mirroring the salida flag on CLOSE
        ' USER.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMAT 4 + 2','51..59','OPEN USER','OPEN','4','False','False','True','False','False','False')")
        ' Zone restores get priority 7, like all other RESTORE rows, which ranks them below faults
        ' (2) and alarms (1).
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMAT 4 + 2','91..99','ZONE RESTORE','RESTORE','7','False','False','False','False','False','False')")
        ' Code 81 is the only row with autotest 'True'. Unlike the other single two-digit codes,
        ' it leaves no_busca_zona at 'False'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMAT 4 + 2','81','PERIODIC TEST SYSTEM','PERIODIC TEST SYSTEM','9','False','True','False','False','False','False')")

        ' Panel-level fault and restore codes, such as 82 and 83, set no_busca_zona to 'True',
        ' unlike the ranged zone rows.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMAT 4 + 2','82','AC FAULT','FAULT','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMAT 4 + 2','83','AC FAULT RESTORE','RESTORE','7','False','False','False','False','False','True')")


        ' Burglary (31..39) and panic (21..29) ranges share priority 1 with fire, so all three
        ' alarm families rank equally.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMAT 4 + 2','31..39','BURGLARY ALARM','BURGLARY','1','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMAT 4 + 2','21..29','PANIC ALARM','PANIC','1','False','False','False','False','False','False')")

        ' Codes 84, 85 and 80 are all typed FAULT with priority 2. They are written in that order,
        ' but the order of the statements has no effect on the stored data.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMAT 4 + 2','84','SIREN CIRCUIT FAULT','FAULT','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMAT 4 + 2','85','AUXILIARY POWER SOURCE FAULT','FAULT','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMAT 4 + 2','80','BATTERY LOW','FAULT','2','False','False','False','False','False','True')")

        ' Codes 86 to 89 restore the conditions raised by the fault codes above, each typed
        ' RESTORE with priority 7.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMAT 4 + 2','86','BATTERY LOW RESTORE','RESTORE','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMAT 4 + 2','87','SIREN CIRCUIT FAULT RESTORE','RESTORE','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMAT 4 + 2','88','24 HOURS SUPERVISOR RESTORE','RESTORE','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMAT 4 + 2','89','FIRE LOOP RESTORE','RESTORE','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMAT 4 + 2','71','AUXILIARY POWER SOURCE RESTORE','RESTORE','7','False','False','False','False','False','True')")

        ' Code 72 keeps the same flags as the other single-code restores, with only no_busca_zona
        ' set to 'True'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMAT 4 + 2','72','TELEPHONE LINE RESTORE','RESTORE','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMAT 4 + 2','73','AUXILIARY POWER SOURCE RESTORE','RESTORE','7','False','False','False','False','False','True')")
        ' Code 74 is the only row typed INFORMATIVE, and it sits at priority 3, between faults and
        ' openings.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMAT 4 + 2','74','AFTER CLOSING ALARM','INFORMATIVE','3','False','False','False','False','False','True')")

        ' Codes 10, 20 and 30 are the keypad variants of the fire, panic and burglary ranges. They
        ' keep priority 1 but set no_busca_zona to 'True'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMAT 4 + 2','10','KEYPAD FIRE ALARM','FIRE','1','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMAT 4 + 2','20','KEYPAD PANIC ALARM','PANIC','1','False','False','False','False','False','True')")
        ' This is the last row written. After it the method returns with nothing else changed on
        ' the connection.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMAT 4 + 2','30','KEYPAD BURGLARY ALARM','BURGLARY','1','False','False','False','False','False','True')")

    End Sub


End Class

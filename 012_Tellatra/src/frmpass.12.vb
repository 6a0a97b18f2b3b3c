' Seeds the event-code catalogue for the 'FORMATO 4 + 2' reporting format, as rows with tabla '30'
' in table tabla, through an ADODB connection the caller supplies. The rows are built from literal
' SQL, with all boolean flags stored as the text 'True' or 'False'. Each row carries a code or a
' code range, a description, a category (tipo) and a priority. Nothing here reads the table first,
' so a second call sends the same 23 rows again, and what happens then depends on the table's own
' constraints.
Partial Class frmpass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs 23 separate Execute calls in order on an already open connection and has no error
    ''' handling, so an exception from any insert ends the method with the earlier rows already
    ''' sent. The statements do not depend on one another, so their order has no meaning beyond
    ''' which rows exist if one fails. Priorities follow the category: 1 for fire, panic and
    ''' burglary alarms, 2 for faults (FALLA), 3 for informative, 4 for opening, 5 for closing, 7
    ''' for restorals and 9 for the periodic test.
    ''' </summary>
    Private Sub insert_codigos_42(ByVal siss_dbs As ADODB.Connection)
        ' A codigo such as '11..19' is stored as literal range text, not expanded into nine rows,
        ' so whatever matches incoming codes must read the 'a..b' form. Every range row keeps
        ' no_busca_zona 'False'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMATO 4 + 2','11..19','ALARMA DE INCENDIO ZONA','INCENDIO','1','False','False','False','False','False','False')")
        ' Closing is the only row here with salida 'True'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMATO 4 + 2','41..49','CIERRE POR USUARIO','CIERRE','5','False','False','False','False','True','False')")
        ' Opening is the only row with entrada 'True'. The trailing space inside 'APERTURA USUARIO
        ' ' is part of the stored description.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMATO 4 + 2','51..59','APERTURA USUARIO ','APERTURA','4','False','False','True','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMATO 4 + 2','91..99','REST. ZONA','RESTAURACION','7','False','False','False','False','False','False')")
        ' The periodic test is the only row with autotest 'True', and it has the largest priority
        ' number, 9. Like the range rows, it keeps no_busca_zona 'False'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMATO 4 + 2','81','TEST PERIODICO DEL SISTEMA','TEST PERIODICO DEL SISTEMA','9','False','True','False','False','False','False')")
        ' From this code on, every single-code row sets no_busca_zona 'True'. The periodic test
        ' code above is the only single code that does not.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMATO 4 + 2','82','FALLA DE ENERGIA ELECTRICA','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMATO 4 + 2','83','RESTAURACION FALLA ENERGIA ELECTRICA','RESTAURACION','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMATO 4 + 2','31..39','ALARMA DE ROBO ZONA','ROBO','1','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMATO 4 + 2','21..29','ALARMA DE PANICO ZONA','PANICO','1','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMATO 4 + 2','84','FALLA CIRCUITO SIRENA','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMATO 4 + 2','85','FALLA FUENTE DE PODER AUXILIAR','FALLA','2','False','False','False','False','False','True')")
        ' Code 80 sits outside the 81..89 block next to it but uses the same FALLA category and
        ' priority 2 as the other faults.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMATO 4 + 2','80','BATERIA BAJA','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMATO 4 + 2','86','REST. BATERIA BAJA','RESTAURACION','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMATO 4 + 2','87','REST. CIRCUITO SIRENA','RESTAURACION','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMATO 4 + 2','88','REST. SUPERVISOR 24 HORAS','RESTAURACION','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMATO 4 + 2','89','REST. LOOP DE FUEGO','RESTAURACION','7','False','False','False','False','False','True')")
        ' Codes 71 to 73 are single restoral codes, with tipo RESTAURACION and priority 7, listed
        ' apart from the 86 to 89 restorals.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMATO 4 + 2','71','REST. FUENTE DE PODER AUXILIAR','RESTAURACION','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMATO 4 + 2','72','REST. LINEA TELEFONICA','RESTAURACION','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMATO 4 + 2','73','REST. FUENTE PODER AUXILIAR','RESTAURACION','7','False','False','False','False','False','True')")
        ' The only row with tipo INFORMATIVO, at priority 3.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMATO 4 + 2','74','ALARMA DESPUES DEL CIERRE','INFORMATIVO','3','False','False','False','False','False','True')")
        ' Codes 10, 20 and 30 are keypad versions of the fire, panic and burglary alarms. Each
        ' shares its tipo and priority 1 with the matching zone range (11..19, 21..29, 31..39) but
        ' sets no_busca_zona 'True'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMATO 4 + 2','10','ALARMA DE INCENDIO DEL TECLADO','INCENDIO','1','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMATO 4 + 2','20','ALARMA DE PANICO DEL TECLADO','PANICO','1','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('30','FORMATO 4 + 2','30','ALARMA DE ROBO DEL TECLADO','ROBO','1','False','False','False','False','False','True')")
    End Sub


End Class

' Fills the event-code catalog for one alarm-panel reporting format by running a long, fixed
' series of SQL INSERT statements on the tabla table through an ADO connection that the caller
' supplies. The one method takes nothing but that connection and writes one row per event code,
' code range or code list, each tagged with table number '11' and the format name in nombre. Each
' row also carries a description, an event category in tipo, a priority and six text flags. Most
' rows come in pairs: an event and its restoration. Nothing is read back, checked or deduplicated,
' so the caller decides when seeding happens and must pass an open connection.
Imports ADODB

Partial Public Class frmpass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The caller must pass a connection that is already open, because Execute on a closed ADO
    ''' connection raises an error. Each statement runs on its own and nothing here catches errors.
    ''' If any INSERT fails, the error reaches the caller, the remaining rows are skipped, and rows
    ''' already written stay unless the caller opened a transaction on the same connection. No
    ''' existing rows are looked up first, so a second call adds the whole set again unless a key or
    ''' constraint on tabla rejects the rows.
    ''' </summary>
    Private Sub insert_codigos_sia_neo(siss_dbs As ADODB.Connection)
        ' Every statement names the twelve columns in the same order, so any new row must give its
        ' values in exactly that order. Every value, including prioridad and the six flags, is
        ' written as a quoted text literal. The codigo text 'TA0001..TA128' is a range written as
        ' first code, two dots, last code. It is stored as one text value and is not expanded into
        ' separate rows here. Zone tamper is a SABOTAJE row with priority '2' and no_busca_zona
        ' 'True'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','TA0001..TA128','SABOTAJE DE ZONA','SABOTAJE','2','False','False','False','False','False','True')")
        ' Restoration rows follow a fixed pattern throughout this method: tipo 'RESTAURACION',
        ' prioridad '7', and a code prefix that differs from the event prefix (TA becomes TR
        ' here). Unlike its tamper row above, this restoration sets no_busca_zona to 'False'. Two
        ' rows in a pair therefore need not share the same flags.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','TR0001..TR128','REST SABOTAJE DE ZONA','RESTAURACION','7','False','False','False','False','False','False')")

        ' Keypad tamper uses the 0601..0616 block, which covers 16 codes (0616 - 0601 + 1). The
        ' same 06xx numbering appears for keypads in the low-battery block further down.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','TA0601..TA0616','SABOTAJE ALARMA DE TECLADO','SABOTAJE','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','TR0601..TR0616','REST SABOTAJE ALARMA DE TECLADO','RESTAURACION','7','False','False','False','False','False','True')")

        ' Siren tamper uses the 0801..0816 block, 16 codes, with the TA/TR prefixes again marking
        ' event and restoration.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','TA0801..TA0816','SABOTAJE ALARMA DE SIRENA','SABOTAJE','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','TR0801..TR0816','REST SABOTAJE ALARMA DE SIRENA','RESTAURACION','7','False','False','False','False','False','True')")

        ' Repeater tamper covers only 0901..0908, which is 8 codes. The same 09xx block is reused
        ' below for repeater low battery and repeater power faults.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','TA0901..TA0908','SABOTAJE ALARMA DE REPETIDOR','SABOTAJE','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','TR0901..TR0908','REST SABOTAJE ALARMA DE REPETIDOR','RESTAURACION','7','False','False','False','False','False','True')")

        ' Module tamper switches to the ES prefix for the event and EJ for the restoration, unlike
        ' the TA/TR prefixes of the zone and keypad tamper rows above. The block 0101..0116 covers
        ' 16 codes.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','ES0101..ES0116','HSM2108: SABOTAJE MÓDULO EXPANSOR DE 8 ZONAS','SABOTAJE','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','EJ0101..EJ0116','REST HSM2108: SABOTAJE MÓDULO EXPANSOR DE 8 ZONAS','RESTAURACION','7','False','False','False','False','False','True')")

        ' The next expander block moves to the 02xx hundreds (0201..0216, 16 codes). The hundreds
        ' digit separates device groups under the same ES/EJ prefix.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','ES0201..ES0216','HSM2208: SABOTAJE REINICIAR MÓDULO EXPANSOR DE 8 SALIDAS','SABOTAJE','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','EJ0201..EJ0216','REST HSM2208: SABOTAJE REINICIAR MÓDULO EXPANSOR DE 8 SALIDAS','RESTAURACION','7','False','False','False','False','False','True')")

        ' The power-supply module block is only four codes, 0601..0604. It shares the 06xx
        ' hundreds with keypad tamper, but the ES/EJ prefix keeps these codes apart from the TA/TR
        ' keypad codes.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','ES0601..ES0604','SABOTAJE FUENTE DE ALIMENTACIÓN -1A (4 SALIDAS DE ALTA CORRIENTE)','SABOTAJE','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','EJ0601..EJ0604','REST SABOTAJE FUENTE DE ALIMENTACIÓN -1A (4 SALIDAS DE ALTA CORRIENTE)','RESTAURACION','7','False','False','False','False','False','True')")

        ' This second supply-module block starts at 0620 (0620..0623, four codes). The low-voltage
        ' and supervision blocks further down use 0621..0624 for a module with the same
        ' description tag.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','ES0620..ES0623','HSM2300: SABOTAJE REINICIAR MÓDULO DE FUENTE DE ALIMENTACIÓN','SABOTAJE','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','EJ0620..EJ0623','REST HSM2300: SABOTAJE REINICIAR MÓDULO DE FUENTE DE ALIMENTACIÓN','RESTAURACION','7','False','False','False','False','False','True')")

        ' This is a single-code row with no paired restoration. Informational rows like this
        ' mostly use tipo 'INFORMATIVO' with prioridad '3' and no_busca_zona 'True'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','JA0000','BLOQUEO DE TECLADO - ENTRADA INCORRECTA DE CÓDIGO DE ACCESO','INFORMATIVO','3','False','False','False','False','False','True')")
        ' Opening rows are the ones that set entrada to 'True'. The range OP0001..OP0999 spans 999
        ' codes, one per user number. OP0000, the special opening, falls outside it and gets its
        ' own row two statements below. Openings use priority '4' and leave no_busca_zona 'False'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','OP0001..OP0999','APERTURAS DE USUARIO - DESARMADO POR USUARIO','APERTURA','4','False','False','True','False','False','False')")
        ' Although its tipo is 'INFORMATIVO', this cancelled-auto-arm row carries the opening
        ' flags (entrada 'True', priority '4', no_busca_zona 'False'), not the usual informational
        ' set.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','CI0000','ARMADO AUTOMÁTICO CANCELADO','INFORMATIVO','4','False','False','True','False','False','False')")
        ' This special-opening row shares the APERTURA category and entrada flag with the user
        ' openings above. The long description lists each way of disarming, so any code matched to
        ' OP0000 shows that full text.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','OP0000','ABERTURA ESPECIAL - SISTEMA DESARMADO USANDO: INTERRUPTOR DE LLAVE, CÓDIGO DE MANTENIMIENTO, SOFTWARE DLS, LLAVE INALÁMBRICA','APERTURA','4','False','False','True','False','False','False')")
        ' The text is long but is a single quoted literal. Any apostrophe added to a description
        ' would end the SQL string early, because values are spliced directly into the statement
        ' text.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','CT0000','TIEMPO PARA DESARMAR FINALIZADO - SISTEMA NO DESARMADO ANTES DE QUE EXPIRE TIEMPO PARA DESARMAR FINALIZADO','INFORMATIVO','3','False','False','False','False','False','True')")
        ' Closing rows are the ones that set salida to 'True', with priority '5' and no_busca_zona
        ' 'False'. CL0001..CL0999 covers 999 user codes; CL0000 gets its own row below.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','CL0001..CL0999','CIERRES DE USUARIO - SISTEMA ARMADO POR EL USUARIO','CIERRE','5','False','False','False','False','True','False')")
        ' Partial closing gets its own tipo, 'ANULACION DE ZONAS'. None of the six flags is 'True'
        ' here, so unlike the other closing rows it does not set salida.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','CG0000','CIERRE PARCIAL - 1 O MÁS ZONAS ANULADAS CUANDO ESTÁ ARMADO','ANULACION DE ZONAS','3','False','False','False','False','False','False')")
        ' CL0000 is the special closing and shares tipo 'CIERRE' and salida 'True' with the user
        ' closings. It lies outside the CL0001..CL0999 range above.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','CL0000','CIERRE ESPECIAL - SISTEMA ARMADO VÍA: ARMADO RÁPIDO, INTERRUPTOR DE LLAVE, TECLA DE FUNCIÓN, CÓDIGO DE MANTENIMIENTO, SOFTWARE DLS, LLAVE INALÁMBRICA','CIERRE','5','False','False','False','False','True','False')")
        ' The late-to-close pre-alert is also filed as tipo 'CIERRE' with salida 'True', so it
        ' carries the same flags as a real closing.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','CA0000','TARDE P CERRAR - SUENA PRE-ALERTA DE ARMADO AUTOMÁTICO','CIERRE','5','False','False','False','False','True','False')")
        ' The EA range covers 0001..0128, 128 codes, the same 128 span used by the zone-based
        ' ranges throughout the method.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','EA0001..EA0128','FALLO DE SALIDA DEL USUARIO','INFORMATIVO','3','False','False','False','False','False','True')")
        ' Main-panel battery faults use single codes ending in 0000. The 0601..0604 and 0621..0624
        ' ranges further down reuse the YT/YR/YM/YP/YQ prefixes for the auxiliary supply modules.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YT0000',' PROBLEMA DE BATERÍA - PANEL PRINCIPAL','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YR0000','REST PROBLEMA DE BATERÍA - PANEL PRINCIPAL','RESTAURACION','7','False','False','False','False','False','True')")
        ' Battery-absent for the main panel is a FALLA row at priority '2' with no paired
        ' restoration in this method.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YM0000','PROBLEMA DE BATERÍA AUSENTE - PANEL PRINCIPAL','FALLA','2','False','False','False','False','False','True')")
        ' The charge-fault row uses YP and its restoration uses YQ. This is another prefix pair
        ' where the second letter marks the restoration.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YP0000','PROBLEMA DE CARGA DE BATERÍA - ALIMENTACIÓN AUXILIAR PANEL PRINCIPAL','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YQ0000','REST PROBLEMA DE CARGA DE BATERÍA - PANEL PRINCIPAL','RESTAURACION','7','False','False','False','False','False','True')")
        ' The main-panel mains-power fault is one of the few FALLA rows with priority '1'; most
        ' other FALLA rows here use '2'. AT0000 stays separate from the wireless-zone range
        ' AT0001..AT0128 and the repeater range AT0901..AT0908 added later.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','AT0000','PROBLEMA DE ENERGIA ELECTRICA DE PANEL - PANEL PRINCIPAL','FALLA','1','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','AR0000','REST PROBLEMA DE ENERGIA ELECTRICA DE PANEL - PANEL PRINCIPAL','RESTAURACION','7','False','False','False','False','False','True')")
        ' The siren-circuit fault also uses priority '1'. It uses the single code 0999 instead of
        ' a range.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YA0999','PROBLEMA DE CIRCUITO DE SIRENA','FALLA','1','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YH0999','REST PROBLEMA DE CIRCUITO DE SIRENA','RESTAURACION','7','False','False','False','False','False','True')")
        ' The phone-line fault pair uses the single code 0001 under the LT (fault) and LR
        ' (restoration) prefixes.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','LT0001','FALLA DE TLM (LÍNEA DE TELÉFONO)','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','LR0001','REST FALLA DE TLM (LÍNEA DE TELÉFONO)','RESTAURACION','7','False','False','False','False','False','True')")
        ' The code 0992 is fixed here for the two-wire smoke input on PGM 2. The general fire
        ' fault and its restoration come later as FT0000/FJ0000.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','FT0992','PROBLEMA  HUMO DE 2 HILOS, PGM 2','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','FJ0992','REST PROBLEMA  HUMO DE 2 HILOS, PGM 2','RESTAURACION','7','False','False','False','False','False','True')")
        ' This starts the low-voltage series under EM (fault) and EN (restoration). The suffix
        ' identifies the device group: 0000 for the system, 0001..0032 for keypads, 0101..0162 and
        ' 0201..0262 for two module types, 0551 for one host device, then 0601..0604 and
        ' 0621..0624 for the supply modules.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','EM0000','ROBLEMA BAJO VOLTAJE MÓDULO CABLEADO - SISTEMA','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','EN0000','REST PROBLEMA BAJO VOLTAJE MÓDULO CABLEADO - SISTEMA','RESTAURACION','7','False','False','False','False','False','True')")
        ' The keypad range 0001..0032 covers 32 codes. The codigo of the matching restoration
        ' below ends with a trailing space inside the quotes, and that space is stored as part of
        ' the value.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','EM0001..EM0032','PROBLEMA BAJO VOLTAJE MÓDULO CABLEADO - TECLADO','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','EN0001..EN0032 ','REST PROBLEMA BAJO VOLTAJE MÓDULO CABLEADO - TECLADO','RESTAURACION','7','False','False','False','False','False','True')")
        ' EM0101..EM0162 spans 62 codes (162 - 101 + 1). That is wider than the 16-code 0101..0116
        ' tamper block used for the same module type above.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','EM0101..EM0162','PROBLEMA BAJO VOLTAJE MÓDULO CABLEADO - HSM2108','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','EN0101..EN0162','REST PROBLEMA BAJO VOLTAJE MÓDULO CABLEADO - HSM2108','RESTAURACION','7','False','False','False','False','False','True')")
        ' EM0201..EM0262 follows the same rule one hundreds block up and also spans 62 codes.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','EM0201..EM0262','PROBLEMA BAJO VOLTAJE MÓDULO CABLEADO - HSM2208','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','EN0201..EN0262','REST PROBLEMA BAJO VOLTAJE MÓDULO CABLEADO - HSM2208','RESTAURACION','7','False','False','False','False','False','True')")

        ' This host-device row uses the single code 0551. The same number reappears under the
        ' ET/ER supervision prefixes below.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','EM0551','PROBLEMA BAJO VOLTAJE MÓDULO CABLEADO - HSM2HOST','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','EN0551','REST PROBLEMA BAJO VOLTAJE MÓDULO CABLEADO - HSM2HOST','RESTAURACION','7','False','False','False','False','False','True')")

        ' The 0601..0604 supply-module block is four codes, matching the module's four-code tamper
        ' block under ES/EJ above.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','EM0601..EM0604','PROBLEMA BAJO VOLTAJE MÓDULO CABLEADO - HSM2204','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','EN0601..EN0604','REST PROBLEMA BAJO VOLTAJE MÓDULO CABLEADO - HSM2204','RESTAURACION','7','False','False','False','False','False','True')")

        ' This block uses 0621..0624, which is offset by one from the 0620..0623 tamper block for
        ' the module with the same description tag above.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','EM0621..EM0624','PROBLEMA BAJO VOLTAJE MÓDULO CABLEADO - HSM2300','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','EN0621..EN0624','REST PROBLEMA BAJO VOLTAJE MÓDULO CABLEADO - HSM2300','RESTAURACION','7','False','False','False','False','False','True')")

        ' The supervision series mirrors the low-voltage series with ET for faults and ER for
        ' restorations. It uses the same suffix blocks: 0000 system, 0001..0032, 0101..0162,
        ' 0201..0262, 0551, 0601..0604 and 0621..0624. A change to one device block usually needs
        ' matching edits in both series.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','ET0000','PROBLEMA  COMUNICADOR ALTERNO - SUPERVISIÓN DE MÓDULO CABLEADO - SISTEMA','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','ER0000','REST PROBLEMA SUPERVISIÓN DE MÓDULO CABLEADO - SISTEMA','RESTAURACION','7','False','False','False','False','False','True')")

        ' Keypad supervision covers 32 codes, 0001..0032, the same span as keypad low voltage.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','ET0001..ET0032','PROBLEMA SUPERVISIÓN DE MÓDULO CABLEADO - TECLADO','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','ER0001..ER0032','REST PROBLEMA SUPERVISIÓN DE MÓDULO CABLEADO - TECLADO','RESTAURACION','7','False','False','False','False','False','True')")

        ' Supervision for the 01xx module group spans 62 codes, the same as the EM/EN block for
        ' that group.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','ET0101..ET0162','PROBLEMA SUPERVISIÓN DE MÓDULO CABLEADO - HSM2108','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','ER0101..ER0162','REST PROBLEMA SUPERVISIÓN DE MÓDULO CABLEADO - HSM2108','RESTAURACION','7','False','False','False','False','False','True')")

        ' Supervision for the 02xx module group also spans 62 codes.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','ET0201..ET0262','PROBLEMA SUPERVISIÓN DE MÓDULO CABLEADO - HSM2208','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','ER0201..ER0262','REST PROBLEMA SUPERVISIÓN DE MÓDULO CABLEADO - HSM2208','RESTAURACION','7','False','False','False','False','False','True')")
        ' The single host-device code 0551 gets both a supervision fault and a restoration row.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','ET0551','PROBLEMA SUPERVISIÓN DE MÓDULO CABLEADO - HSM2HOST','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','ER0551','REST PROBLEMA SUPERVISIÓN DE MÓDULO CABLEADO - HSM2HOST','RESTAURACION','7','False','False','False','False','False','True')")

        ' The description of this fault row starts with a space, and its restoration below has a
        ' double space after REST. Both are stored exactly as written.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','ET0601..ET0604',' PROBLEMA SUPERVISIÓN DE MÓDULO CABLEADO - HSM2204','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','ER0601..ER0604','REST  PROBLEMA SUPERVISIÓN DE MÓDULO CABLEADO - HSM2204','RESTAURACION','7','False','False','False','False','False','True')")

        ' This block closes the supervision series with the 0621..0624 supply-module codes.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','ET0621..ET0624','PROBLEMA SUPERVISIÓN DE MÓDULO CABLEADO - HSM2300','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','ER0621..ER0624','REST PROBLEMA SUPERVISIÓN DE MÓDULO CABLEADO - HSM2300','RESTAURACION','7','False','False','False','False','False','True')")

        ' Auxiliary supply faults use YI (fault) and YJ (restoration) across the two four-code
        ' supply-module blocks.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YI0601..YI0604','PROBLEMA FUENTE AUXILIAR 1 HSM2204','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YJ0601..YJ0604','REST PROBLEMA FUENTE AUXILIAR 1 HSM2204','RESTAURACION','7','False','False','False','False','False','True')")

        ' This is the second supply-module block, 0621..0624, under the same YI/YJ pair.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YI0621..YI0624','PROBLEMA FUENTE AUXILIAR 1 HSM2300','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YJ0621..YJ0624','REST PROBLEMA FUENTE AUXILIAR 1 HSM2300','RESTAURACION','7','False','False','False','False','False','True')")

        ' Low battery on the auxiliary supplies reuses the YT/YR prefixes of the main-panel
        ' battery pair above. The two are told apart only by the suffix: 0000 for the main panel,
        ' 06xx for the modules.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YT0601..YT0604','PROBLEMA BAJA BATERÍA FUENTE AUXILIAR 1 HSM2204','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YR0601..YR0604','REST PROBLEMA BAJA BATERÍA FUENTE AUXILIAR 1 HSM2204','RESTAURACION','7','False','False','False','False','False','True')")

        ' This block covers the same low-battery condition for the 0621..0624 module block.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YT0621..YT0624','PROBLEMA BAJA BATERÍA FUENTE AUXILIAR 1 HSM2300','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YR0621..YR0624','REST PROBLEMA BAJA BATERÍA FUENTE AUXILIAR 1 HSM2300','RESTAURACION','7','False','False','False','False','False','True')")

        ' Battery-absent for both module blocks is added as two FALLA rows, and no YM restoration
        ' row follows either of them in this method.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YM0601..YM0604','PROBLEMA BATERÍA AUSENTE FUENTE AUXILIAR 1 HSM2204','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YM0621..YM0624',' PROBLEMA BATERÍA AUSENTE FUENTE AUXILIAR 1 HSM2300','FALLA','2','False','False','False','False','False','True')")

        ' Charger faults use YP/YQ, the same prefixes as the main-panel charge fault, with the
        ' module blocks as suffixes.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YP0601..YP0604','PROBLEMA CARGADOR FUENTE AUXILIAR 1 HSM2204','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YQ0601..YQ0604','REST PROBLEMA CARGADOR FUENTE AUXILIAR 1 HSM2204','RESTAURACION','7','False','False','False','False','False','True')")

        ' This is the charger pair for the 0621..0624 block.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YP0621..YP0624','PROBLEMA CARGADOR FUENTE AUXILIAR 1 HSM2300','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YQ0621..YQ0624','REST PROBLEMA CARGADOR FUENTE AUXILIAR 1 HSM2300','RESTAURACION','7','False','False','False','False','False','True')")

        ' This alternate-communicator fault pair uses the single code 0001 under YX and YZ. Range
        ' rows with those same prefixes appear further down.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YX0001','FALLA DE COMUNICADOR ALTERNO RADIO - CELULAR - RED','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YZ0001','REST FALLA DE COMUNICADOR ALTERNO RADIO - CELULAR - RED','RESTAURACION','7','False','False','False','False','False','True')")

        ' YS0001..YS0004 covers four receivers. Its restoration uses the YZ prefix with the same
        ' four-code range.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YS0001..YS0004','AUSENCIA  COMUNICADOR ALTERNO RECEPTOR','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YZ0001..YZ0004','REST AUSENCIA  COMUNICADOR ALTERNO RECEPTOR','RESTAURACION','7','False','False','False','False','False','True')")

        ' Only a restoration row is added for the YK range. No fault row with a YK code is
        ' inserted in this method.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YK0001..YK0004','REST PROBLEMA SUPERVISIÓN COMUNICADOR ALTERNO DE RECEPTOR ','RESTAURACION','7','False','False','False','False','False','True')")

        ' Installer entry and exit are informational single codes, LB0000 and LS0000. The 0900
        ' suffix on the same prefixes is used later for firmware update events.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','LB0000','ENTRAR INSTALADOR - SE HA INGRESADO A PROGRAMACIÓN DEL INSTALADOR','INFORMATIVO','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','LS0000','SALIR INSTALADOR - SE HA SALIDO DE PROGRAMACIÓN DEL INSTALADOR','INFORMATIVO','3','False','False','False','False','False','True')")

        ' This single restoration row uses YR0001, a suffix that differs from YR0000 (main-panel
        ' battery) and the YR06xx module ranges.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YR0001','REST PROBLEMA COMUNICADOR ALTERNO GENERAL','RESTAURACION','7','False','False','False','False','False','True')")

        ' The wireless low-battery series uses XT (fault) and XR (restoration). Here the suffix
        ' selects the device type: 0001..0128 zones, 0601..0616 keypads, 0701..0764 keys,
        ' 0801..0864 sirens and 0901..0908 repeaters.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','XT0001..XT0128','PROBLEMA BAJA BATERÍA ZONA INALÁMBRICA','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','XR0001..XR0128','REST PROBLEMA BAJA BATERÍA ZONA INALÁMBRICA','RESTAURACION','7','False','False','False','False','False','True')")

        ' In this pair the restoration row is inserted before its fault row. The keypad block
        ' 0601..0616 covers 16 codes.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','XR0601..XR0616','REST PROBLEMA BAJA BATERÍA TECLADOS INALÁMBRICOS','RESTAURACION','7','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','XT0601..XT0616','PROBLEMA BAJA BATERÍA TECLADOS INALÁMBRICOS','FALLA','2','False','False','False','False','False','True')")

        ' Wireless keys use 0701..0764, which is 64 codes.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','XT0701..XT0764','PROBLEMA BAJA BATERÍA LLAVES INALÁMBRICAS','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','XR0701..XR0764','REST PROBLEMA BAJA BATERÍA LLAVES INALÁMBRICAS','RESTAURACION','7','False','False','False','False','False','True')")

        ' Wireless sirens use 0801..0864, also 64 codes. That is wider than the 0801..0816 siren
        ' tamper block above.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','XT0801..XT0864','PROBLEMA BAJA BATERÍA SIRENAS INALÁMBRICAS','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','XR0801..XR0864','REST PROBLEMA BAJA BATERÍA SIRENAS INALÁMBRICAS','RESTAURACION','7','False','False','False','False','False','True')")

        ' Repeaters keep the same 0901..0908 block (8 codes) used for repeater tamper and repeater
        ' power.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','XT0901..XT0908','PROBLEMA BAJA BATERÍA REPETIDORES INALÁMBRICOS','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','XR0901..XR0908','REST PROBLEMA BAJA BATERÍA REPETIDORES INALÁMBRICOS','RESTAURACION','7','False','False','False','False','False','True')")

        ' The wireless-zone power fault range AT0001..AT0128 shares its prefix with the main-panel
        ' code AT0000 and the repeater range AT0901..AT0908, and each is a separate row.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','AT0001..AT0128','PROBLEMA DE ENERGIA ZONA INALÁMBRICA','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','AR0001..AR0128','REST PROBLEMA DE ENERGIA ZONA INALÁMBRICA','RESTAURACION','7','False','False','False','False','False','True')")

        ' Wireless device faults use UT (fault) and UJ (restoration) over the 128 zone codes.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','UT0001..UT0128','FALLA DISPOSITIVO INALÁMBRICO','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','UJ0001..UJ0128','REST FALLA DISPOSITIVO INALÁMBRICO','RESTAURACION','7','False','False','False','False','False','True')")

        ' Wireless temperature-probe faults follow the same 128-code pattern under KT (fault) and
        ' KJ (restoration).
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','KT0001..KT0128','PROBLEMA SONDA DE TEMPERATURA INALÁMBRICA','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','KJ0001..KJ0128','REST PROBLEMA SONDA DE TEMPERATURA INALÁMBRICA','RESTAURACION','7','False','False','False','False','False','True')")

        ' Although this pair describes a self-test problem, autotest stays 'False'. The only row
        ' in this method that sets autotest is the periodic-test row further down.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YX0001..YX0128','PROBLEMA DE AUTOPRUEBA ZONA INALAMBRICA','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YZ0001..YZ0128','REST PROBLEMA DE AUTOPRUEBA ZONA INALAMBRICA','RESTAURACION','7','False','False','False','False','False','True')")

        ' Repeater power faults reuse the AT/AR prefixes with the 0901..0908 block.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','AT0901..AT0908','FALLA DE ENERGIA DE REPETIDOR','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','AR0901..AR0908','REST FALLA DE ENERGIA DE REPETIDOR','RESTAURACION','7','False','False','False','False','False','True')")

        ' The duress code is tipo 'PANICO' at priority '1', with no restoration row.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','HA0000','ALARMA DE COACCIÓN - CÓDIGO INGRESADO EN EL TECLADO','PANICO','1','False','False','False','False','False','True')")

        ' Here the codigo is the literal text 'OR()' instead of a prefix with digits. The row has
        ' its own tipo, 'APERTURA DESPUÉS DE ALARMA', and unlike the other opening rows it leaves
        ' entrada 'False'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','OR()','APERTURA DESPUÉS DE ALARMA - DESARMADO CON LA ALARMA EN MEMORIA','APERTURA DESPUÉS DE ALARMA','3','False','False','False','False','False','True')")

        ' The recent-closing range spans 999 codes, the same span as the user openings and
        ' closings, but it is filed as informational with no flags beyond no_busca_zona.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','CR0001..CR0999','CIERRE RECIENTE - LA ALARMA OCURRE EN EL PLAZO DE DOS MINUTOS DE ARMAR EL SISTEMA','INFORMATIVO','3','False','False','False','False','False','True')")

        ' The verified and unverified burglary rows are INFORMATIVO but carry priority '1', the
        ' level otherwise used for alarms.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','BV0000','ROBO VERIFICADO - UNA SEGUNDA ALARMA DE CRUCE DE ZONA OCURRE DENTRO DEL TIEMPO DE CRUCE DE ZONA','INFORMATIVO','1','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','BG0000','ROBO NO VERIFICADO - UNA SEGUNDA ALARMA DE CRUCE DE ZONA NO OCURRE DENTRO DEL TIEMPO DE CRUCE DE ZONA','INFORMATIVO','1','False','False','False','False','False','True')")

        ' This supervision alarm is filed as tipo 'FALLA' at priority '2'. UA0000 and UH0000 lie
        ' outside the UA0001..UA0128 and UH0001..UH0128 zone ranges added at the end.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','UA0000','ALARMA DE SUPERVISIÓN DE EXPANSOR DE ZONA HSM2108','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','UH0000','REST ALARMA DE SUPERVISIÓN DE EXPANSOR DE ZONA HSM2108','RESTAURACION','7','False','False','False','False','False','True')")

        ' Alarm cancel is an APERTURA row with entrada 'True', but unlike the user openings it
        ' sets no_busca_zona to 'True'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','BC0001..BC0999','ALARMA CANCELADA ANTES DE QUE EXPIRE EL TEMPORIZADOR DE CANCELACIÓN DE ALARMA','APERTURA','4','False','False','True','False','False','True')")

        ' The auxiliary-input alarm uses the single code 9992 with tipo 'ALARMA ACTIVADA' at
        ' priority '1'. Its restoration below sets no_busca_zona to 'False', while the alarm row
        ' sets it to 'True'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','UA9992','PGM2 (ENTRADA SILENCIOSA 24 HORAS) - ALARMA ENTRADA AUX','ALARMA ACTIVADA','1','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','UH9992','REST PGM2 (ENTRADA SILENCIOSA 24 HORAS) - ALARMA ENTRADA AUX','RESTAURACION','7','False','False','False','False','False','False')")

        ' Each keypad-key alarm (F, M, P below) uses code 0000 and a tipo matching its emergency:
        ' INCENDIO, EMERGENCIA MEDICA or PANICO. The zone-based ranges FA, MA and PA 0001..0128
        ' come later as separate rows.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','FA0000','ALARMA DE TECLA F','INCENDIO','1','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','FH0000','REST ALARMA DE TECLA F','RESTAURACION','7','False','False','False','False','False','True')")

        ' The M key pair follows the same pattern: priority '1' for the alarm and '7' for the
        ' restoration.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','MA0000','ALARMA DE TECLA M','EMERGENCIA MEDICA','1','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','MH0000','REST ALARMA DE TECLA M','RESTAURACION','7','False','False','False','False','False','True')")

        ' The P key pair is filed under PANICO, the same tipo as the duress and hold-up rows.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','PA0000','ALARMA DE TECLA P','PANICO','1','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','PH0000','REST ALARMA DE TECLA P','RESTAURACION','7','False','False','False','False','False','True')")

        ' Zone bypass at arming covers 128 zone codes, informational at priority '2', with no
        ' restoration row.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','UB0001..UB0128','ANULAR ZONA AL MOMENTO DEL ARMADO','INFORMATIVO','2','False','False','False','False','False','True')")

        ' Walk-test start and end are separate informational ranges of 999 codes each, under TS
        ' and TE.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','TS0001..TS0999','INICIO PRUEBA DE PASO','INFORMATIVO','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','TE0001..TE0999','FIN PRUEBA DE PASO','INFORMATIVO','3','False','False','False','False','False','True')")

        ' This is the only row whose codigo holds a comma-separated list (three codes) instead of
        ' one code or a first..last range. It is also the only row in the method with autotest
        ' 'True'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','RP0000,RY0000,RP0001','PRUEBA PERIÓDICA','TEST PERIODICO DEL SISTEMA','2','False','True','False','False','False','False')")
        ' The system test code RX0000 is informational, not a periodic test, so its autotest flag
        ' stays 'False'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','RX0000','PRUEBA DE SISTEMA - *6 SIRENA PRUEBA DE COMUNICACIONES','INFORMATIVO','2','False','False','False','False','False','True')")

        ' This general system problem is filed as 'ALARMA GENERAL' at priority '1', not as a FALLA
        ' row. The code YX0000 sits below the YX0001 rows above.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YX0000','PROBLEMA GENERAL DE SISTEMA - OCURRIÓSE RESTAURÓ PROBLEMA DE INTERF. INALAMBRICA','ALARMA GENERAL','1','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','YZ0000','RETS PROBLEMA GENERAL DE SISTEMA - OCURRIÓSE RESTAURÓ PROBLEMA DE  INTERF. INALAMBRICA','RESTAURACION','7','False','False','False','False','False','True')")

        ' The general fire fault uses FT0000/FJ0000, separate from the FT0992/FJ0992 two-wire
        ' smoke pair above.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','FT0000','PROBLEMA DE FUEGO','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','FJ0000','REST PROBLEMA DE FUEGO','RESTAURACION','7','False','False','False','False','False','True')")

        ' Gas faults cover the 128 zone codes under GT/GJ. The 24-hour gas alarms near the end use
        ' GA/GH.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','GT0001..GT0128',' PROBLEMA DE GAS','FALLA','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','GJ0001..GJ0128','REST PROBLEMA DE GAS','RESTAURACION','7','False','False','False','False','False','True')")

        ' The restart after total power loss is a single informational code at priority '2'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','RR0000','ACTIV FRÍO - EL SISTEMA HA REINICIADO DESPUÉS DE PÉRDIDA DE POTENCIA TOTAL','INFORMATIVO','2','False','False','False','False','False','True')")

        ' The event-memory warning is informational at priority '3' with no restoration.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','JL0000','MEMORIA DE EVENTOS 75% LLENA','INFORMATIVO','3','False','False','False','False','False','True')")

        ' Remote session start and end are separate informational codes, RB0000 and RS0000.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','RB0000','ENTRAR DLS - INICIO DE SESIÓN DE DESCARGA REMOTA','INFORMATIVO','3','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','RS0000','SALIDA DLS - FIN DE SESIÓN DE DESCARGA REMOTA','INFORMATIVO','3','False','False','False','False','False','True')")

        ' Firmware update events use suffix 0900 on the LB/LS prefixes, which keeps them apart
        ' from the installer entry/exit codes LB0000/LS0000. The failure row LU0900 is a FALLA at
        ' the same priority '2'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','LB0900','INICIO ACTUALIZ FIRMWARE DE PANEL FUNCIÓN REALIZADA','INFORMATIVO','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','LS0900','FIN ACTUALIZ FIRMWARE DE PANEL FUNCIÓN REALIZADA','INFORMATIVO','2','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','LU0900',' FALLA AL ACTUALIZ FIRMWARE DE PANEL','FALLA','2','False','False','False','False','False','True')")

        ' The zone-alarm block starts here. Burglary and fire each cover the 128 zone codes at
        ' priority '1', and most rows in this block set no_busca_zona to 'False'. The tamper pair
        ' just below is the exception.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','BA0001..BA0128','ALARMA DE ROBO','ROBO','1','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','FA0001..FA0128','ALARMA DE INCENDIO','INCENDIO','1','False','False','False','False','False','False')")
        ' This 24-hour tamper pair writes its range as TA0001..TA0128 and TR0001..TR0128, at
        ' priority '1' with no_busca_zona 'True'. The zone tamper pair at the top of the method
        ' uses priority '2' and different flags.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','TA0001..TA0128','24 HR. SABOTAJE ','SABOTAJE','1','False','False','False','False','False','True')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','TR0001..TR0128','REST 24 HR. SABOTAJE ','RESTAURACION','7','False','False','False','False','False','True')")
        ' Supervisory alarms use tipo 'ALARMA ACTIVADA' at priority '1'. Their restorations use
        ' the usual priority '7', and both rows leave no_busca_zona 'False'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','US0001..US0128','ALARMA 24 HR. DE SUPERVISIÓN','ALARMA ACTIVADA','1','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','UR0001..UR0128','REST ALARMA 24 HR. DE SUPERVISIÓN','RESTAURACION','7','False','False','False','False','False','False')")
        ' The UA/UH zone ranges sit beside the single UA0000/UH0000 and UA9992/UH9992 rows added
        ' earlier. Each is its own row with its own description.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','UA0001..UA0128','ALARMA 24 HR. ZUMBADOR DE SUPERVISIÓN','ALARMA ACTIVADA','1','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','UH0001..UH0128','REST ALARMA 24 HR. ZUMBADOR DE SUPERVISIÓN','RESTAURACION','7','False','False','False','False','False','False')")

        ' The fire supervisory pair uses FS (alarm) and FV (restoration). Its restoration
        ' description ends with two spaces, and those spaces are stored as written.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','FS0001..FS0128','ALARMA SUPERVISIÓN DE FUEGO','ALARMA ACTIVADA','1','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','FV0001..FV0128','REST ALARMA SUPERVISIÓN DE FUEGO  ','RESTAURACION','7','False','False','False','False','False','False')")
        ' From here on, each 24-hour zone type gets an alarm row at priority '1' and a restoration
        ' at '7', both over 0001..0128. The second prefix letter changes from A to H for the
        ' restoration: GA/GH, HA/HH, PA/PH, WA/WH, KA/KH, MA/MH and QA/QH.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','GA0001..GA0128','ALARMA 24 HORAS GAS','ALARMA ACTIVADA','1','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','GH0001..GH0128','REST ALARMA 24 HORAS GAS','RESTAURACION','7','False','False','False','False','False','False')")
        ' Hold-up alarms are filed under PANICO, the same tipo as the panic-zone pair that
        ' follows.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','HA0001..HA0128','ALARMA 24 HORAS ASALTO','PANICO','1','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','HH0001..HH0128','REST ALARMA 24 HORAS ASALTO','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','PA0001..PA0128','ALARMA 24 HORAS PANICO','PANICO','1','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','PH0001..PH0128','REST ALARMA 24 HORAS PANICO','RESTAURACION','7','False','False','False','False','False','False')")
        ' Flood alarms use the generic 'ALARMA ACTIVADA' category, and so do heat and general
        ' emergency.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','WA0001..WA0128','ALARMA 24 HORAS INUNDACION','ALARMA ACTIVADA','1','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','WH0001..WH0128','REST ALARMA 24 HORAS INUNDACION','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','KA0001..KA0128','ALARMA 24 HORAS CALOR','ALARMA ACTIVADA','1','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','KH0001..KH0128','REST ALARMA 24 HORAS CALOR','RESTAURACION','7','False','False','False','False','False','False')")
        ' The medical zone pair shares tipo 'EMERGENCIA MEDICA' with the M key row above. They are
        ' told apart by code 0000 versus the 0001..0128 range.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','MA0001..MA0128','ALARMA 24 HORAS EMERGENCIA MEDICA','EMERGENCIA MEDICA','1','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','MH0001..MH0128','REST ALARMA 24 HORAS EMERGENCIA MEDICA','RESTAURACION','7','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','QA0001..QA0128','ALARMA 24 HORAS EMERGENCIA','ALARMA ACTIVADA','1','False','False','False','False','False','False')")
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','QH0001..QH0128','REST ALARMA 24 HORAS EMERGENCIA','RESTAURACION','7','False','False','False','False','False','False')")
        ' The burglary restoration is the last row inserted, apart from the BA alarm row that
        ' opens the zone block. It sets no_busca_zona to 'True', while its alarm row sets 'False'.
        siss_dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida,no_busca_zona) values ('11','FORMATO SIA NEO','BH0001..BH0128','REST ALARMA DE ROBO','RESTAURACION','7','False','False','False','False','False','True')")

    End Sub
End Class

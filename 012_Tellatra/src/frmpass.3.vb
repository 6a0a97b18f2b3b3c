' Makes sure the database behind the shared ADODB connection dbs has every table the application
' stores data in, then seeds default rows, all from the single method verifica_tables of the
' frmpass form. The method first runs a long series of CREATE TABLE IF NOT EXISTS statements. It
' then adds one maintenance row to tabla in the language chosen by idioma, and finally writes a
' status or default row into each of several tables that are still empty. Every step checks before
' it writes, so the method can run on every start against a new or an existing database. dbs must
' be open and idioma set before it is called, since both come from outside this method.
Imports ADODB
Partial Public Class frmpass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works in three phases on the one connection: create the tables, add the maintenance row to
    ''' tabla, then seed the empty status tables. The phases must stay in this order because the
    ''' seeding queries read tables that the create phase makes. Nothing is returned, and progress
    ''' is reported only through message boxes when a statement fails.
    ''' </summary>
    Private Sub verifica_tables()
        Try

            ' Because of IF NOT EXISTS, a table that is already there is left exactly as it is.
            ' Adding a column to one of these strings therefore changes only databases created
            ' from now on, never ones where the table exists. The literal spans two lines, so the
            ' line break becomes part of the SQL text, and the server reads it as whitespace.
            dbs.Execute("create table If Not exists tmp_netio_receiver
            (indice varchar(5) null, trama varchar(255) null, socket varchar(5) null, ide_netio varchar(25) null)")

            ' Flags in this and most later tables, such as chrome, vlc_player, grabador, open and
            ' mostrar, are varchar(10) text rather than booleans. The seeds at the end write
            ' 'True' and 'False' as strings, so any code reading these flags has to compare text.
            dbs.Execute("create table if not exists pop_up_cam (cuenta_mst varchar(25) null, direccion_ip varchar(255) null, chrome varchar(10) null,vlc_player varchar(10) null, id serial, usuario varchar(100) null, password varchar(100) null, grabador varchar(10) null,area varchar(255) null, zona varchar(10) null, open varchar(10) null,mostrar varchar(10) null)")
            ' indice_vt and id_pop_up_vt are varchar(10), while pop_up_cam.id is a serial number.
            ' No foreign key is declared, so the database itself does not check that these values
            ' match an existing row.
            dbs.Execute("create table if Not exists vt_pop_up (id serial, indice_vt varchar(10) null, id_pop_up_vt varchar(10) null)")

            dbs.Execute("create table if Not exists app_ext_web (id serial, address text null, enable varchar(10) null)")
            ' This is the first of many conf/tipo style tables keyed by an account text (cuenta)
            ' plus a serial id. The id_app_ext column is plain text, and nothing here constrains
            ' its value.
            dbs.Execute("CREATE TABLE if not exists app_ext_web_tipo (cuenta  VARCHAR(25)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_app_ext VARCHAR(100)  NULL)")

            ' This table uses a serial indice instead of id. fecha and hora are varchar(25), so
            ' sorting compares strings, not times. For example, '9:05' sorts after '10:00' because
            ' the character '9' is greater than '1'.
            dbs.Execute("CREATE TABLE if Not exists bastones (indice serial, num_part  VARCHAR(10)  NULL,nom_cuenta  VARCHAR(255)  NULL,id_disp  VARCHAR(25)  NULL,nm_disp  VARCHAR(100)  NULL,particion  VARCHAR(100)  NULL,prioridad  VARCHAR(10)  NULL,codigo  VARCHAR(100)  NULL,tipo  VARCHAR(100)  NULL,descripcion  text  NULL,color  VARCHAR(10)  NULL,fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,comentario  text NULL,com  VARCHAR(25)  NULL,us_zn  VARCHAR(25)  NULL,cuenta_mst  VARCHAR(25)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE If Not exists clacificar (nombre  VARCHAR(255)  NULL,id serial,estacion VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
            ' clacifi_obl has one column and no key, so the schema does not stop it from holding
            ' more than one row.
            dbs.Execute("CREATE TABLE If Not exists clacifi_obl (obligatorio  VARCHAR(5)  NULL)")

            ' file_ubic is text holding a location, not the image bytes. The temp1 to temp4
            ' columns recur in many tables, and nothing in this method writes them.
            dbs.Execute("CREATE TABLE If Not exists image_list (cuenta_mst  VARCHAR(10)  NULL,nom_cuenta  VARCHAR(255)  NULL,num_part  VARCHAR(10)  NULL,particion  varchar(255) null,fecha  VARCHAR(25) NULL,hora  VARCHAR(25) NULL,file_ubic text NULL,zona  VARCHAR(25) NULL,id serial,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp3  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")

            dbs.Execute("CREATE TABLE If Not exists ruta_bastones (cuenta_mst  VARCHAR(10)  NULL,nom_cuenta  VARCHAR(255)  NULL,num_part  VARCHAR(10)  NULL,particion  varchar(255) null,id_disp  VARCHAR(20) NULL,id serial,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp3  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")

            ' logo is a MySQL longblob, so the image bytes live in the row itself, with name_logo
            ' kept alongside. cta_ini and cta_fin are varchar(10). A range test done on them as
            ' text compares character by character, so '100' counts as less than '20'.
            dbs.Execute(" create table If Not exists empresas (nombre varchar(100) null, correo varchar(100) null, id serial, telefono varchar(100) null,logo longblob, num_cuentas varchar(10) null, fecha_ini varchar(25) null, fecha_fin varchar(25) null, name_logo varchar(100) null, cta_ini varchar(10) null,cta_fin varchar(10) null,forwarding text null,whats_emp varchar(255) null,tk_telegram_emp varchar(255) null,mail_add_emp varchar(255) null,mail_port_emp varchar(25) null, tls_mail_emp varchar(10) null, user_mail_emp varchar(100) null,pass_mail_emp varchar(100) null, account_mail_emp varchar(100) null, nm_emp_mail_emp varchar(100) null, msj_txt_mail_emp varchar(255) null)")

            dbs.Execute("create table If Not exists est_empresas (id_empresa varchar(10) null, num_est varchar(10) null, id serial, nom_empresa varchar(100) null)")

            ' This literal also spans three lines, and its embedded line breaks are harmless
            ' whitespace in the SQL. Note that estacion here is varchar(10), while other tables
            ' size estacion as varchar(5) or varchar(255).
            dbs.Execute("create table If Not exists eventos_man (cuenta_mst varchar(10) null, nom_cuenta varchar(255) null, id serial, tipo varchar(100) null, num_part varchar(10) null,
                 particion varchar(100) null, codigo varchar(100) null, fecha varchar(25) null,estacion varchar(10) null, hora varchar(25) null, descripcion varchar(255) null,
                operador varchar(255) null)")

            ' Each column is a varchar(10) switch, one per service, including seven port switches
            ' named puerto_1 to puerto_7. This table is not seeded below, so it starts empty until
            ' something else inserts a row.
            dbs.Execute("CREATE TABLE If Not exists control_servicios (id serial,evento_rcb_ser  varchar(10)  NULL,polling  VARCHAR(10)   NULL,revisa_apertura  varchar(10)   NULL,tiempo_tmp  VARCHAR(10)  NULL,autotest  VARCHAR(10)  NULL,crt_aper_cie  VARCHAR(10)  NULL,busca_falla_retardo_cierres  VARCHAR(10)  NULL,inactividad  VARCHAR(10)  NULL,elimina_ape_cie  VARCHAR(10)  NULL,backup_thread_pro  VARCHAR(10)  NULL,retorno_tmp  VARCHAR(10)  NULL,puerto_1  VARCHAR(10)  NULL,puerto_2  VARCHAR(10)  NULL,puerto_3  VARCHAR(10)  NULL,puerto_4  VARCHAR(10)  NULL,puerto_5  VARCHAR(10)  NULL,puerto_6  VARCHAR(10)  NULL,puerto_7  VARCHAR(10)  NULL,correo  VARCHAR(10)  NULL,carga_ip_rcb  VARCHAR(10)  NULL,whats_init  VARCHAR(10)  NULL,carga_ip_gps  VARCHAR(10)  NULL)")
            dbs.Execute(" create table if not exists estaciones_cli (cuenta_mst varchar(10) null, numero varchar(10) null, id serial)")
            dbs.Execute("CREATE TABLE if not exists rutas (nombre  VARCHAR(255)  NULL,descripcion  VARCHAR(255)  NULL,id serial,estacion varchar(5) null,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp3  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
            ' rutas_asigned stores both id_ruta and a copy of the route name in nm_ruta. Renaming
            ' a route in rutas therefore does not change the names already copied here, because
            ' the database does not propagate it.
            dbs.Execute("CREATE TABLE if not exists rutas_asigned (cuenta_mst  VARCHAR(10)  NULL,nom_cuenta  VARCHAR(255)  NULL,num_part  VARCHAR(10)  NULL,particion  varchar(255) null,id_ruta  VARCHAR(20) NULL,nm_ruta  VARCHAR(255) NULL,id serial,estacion varchar(5) null,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp3  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")

            ' disp_gps repeats the same id_ruta and nm_ruta pair, so the same copied-name rule
            ' applies to GPS devices.
            dbs.Execute("CREATE TABLE  If Not exists disp_gps (id_disp  VARCHAR(20)  NULL,phone  VARCHAR(25)  NULL,name  VARCHAR(25)  NULL,id_ruta  VARCHAR(20) NULL,nm_ruta  VARCHAR(255) NULL,id  serial,estacion varchar(5) null,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp3  VARCHAR(255)  NULL)")

            ' Here hora is a real TIME column while fecha stays varchar(10), so only the time part
            ' gets type checking. The table has no serial or key, so identical log lines can
            ' coexist.
            dbs.Execute("create table If Not exists rpt_opr_log(fecha varchar(10) null,hora time null,cuenta_mst varchar(10) null,num_part varchar(10) null,operador varchar(100) null,tipo varchar(255) null,descripcion varchar(255) null,comentario text null)")

            ' This is a keyless history table whose hora_* columns are TIME. That differs from
            ' most event tables in this method, which keep times as text.
            dbs.Execute("create table If Not exists rpt_historico(cuenta_mst VarChar(10) null,fecha_organizacion varchar(10) null,hora_organizacion time null,fecha_recepcion  varchar(10) null,hora_recepcion time null,fecha_despacho varchar(10) null,hora_despacho time null,hora_apertura1 time null,hora_apertura2 time null,hora_cierre1 time null,hora_cierre2 time null,particion varchar(100) null,nombre varchar(255) null,tipo varchar(100) null,codigo varchar(100) null,descripcion varchar(255) null,num_part varchar(10) null,comentario text null,grupo varchar(100) null,opr varchar(100) null,linea varchar(10) null,receptor varchar(10) null)")
            dbs.Execute(" create table if not exists hist_cuentas (cuenta_mst varchar(25) null, nom_cuenta varchar(255) null, particion varchar(255) null, num_part varchar(10) null, fecha varchar(15) null, hora varchar(15) null, codigo varchar(100) null, tipo varchar(255) null, descripcion varchar(255) null)")

            ' replicador has spare columns (reinicia1, estado1, LOG_status1, LOG_status2) whose
            ' meaning this method does not show. Nothing below seeds this table.
            dbs.Execute("CREATE TABLE if not exists replicador (inicia  VARCHAR(10)  NULL,reinicia  VARCHAR(10)  NULL,estado  VARCHAR(255)  NULL,reinicia1  VARCHAR(10)  NULL,estado1  VARCHAR(10)  NULL,name_file  VARCHAR(100)  NULL,pos_reg  VARCHAR(255)  NULL,LOG_slave_status  VARCHAR(255)  NULL,id serial,LOG_status1  VARCHAR(255)  NULL,LOG_status2  VARCHAR(255)  NULL)")

            ' latitud and longitud are varchar(55), so the database enforces no numeric type or
            ' coordinate range on them. The table keeps both a receive date and time (fecha, hora)
            ' and a second pair (fecha_d, hora_d).
            dbs.Execute("CREATE TABLE if not exists gps_reg (fecha  VARCHAR(25)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(25)   NULL,hora_d  TIME   NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,num_part  VARCHAR(25)  NULL,cuenta_mst  VARCHAR(25)  NULL,prioridad  VARCHAR(25)  NULL,latitud  VARCHAR(55)  NULL,longitud  VARCHAR(55)  NULL,evendata  VARCHAR(255)  NULL,consola  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,id_disp  VARCHAR(45)  NULL,linea  VARCHAR(5)  NULL)")

            dbs.Execute("CREATE TABLE if not exists seguimiento (cuenta_mst  VARCHAR(25)  NULL,fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,detalle  text  NULL,operador  VARCHAR(255) NULL,id serial,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp3  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")

            ' ip1 to ip4 are four separate varchar(10) columns rather than a single address
            ' column. estado, intervalo, activo and falla are all text as well.
            dbs.Execute("CREATE TABLE if not exists polling(cuenta  VARCHAR(255)  NULL,id serial,ip1  VARCHAR(10)  NULL,ip2  VARCHAR(10)  NULL,ip3  VARCHAR(10)  NULL,ip4  VARCHAR(10)  NULL,estado  VARCHAR(10)  NULL,intervalo  VARCHAR(10)  NULL,activo  VARCHAR(10)  NULL,falla VARCHAR(10) NULL)")

            ' replica_status is created here and then seeded further down when it is empty. It
            ' must stay above that seed step.
            dbs.Execute("CREATE TABLE if not exists replica_status (mensaje  text  NULL,id  serial,estado VARCHAR(255)  NULL,temp1 VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if not exists tellatra_service (estado  VARCHAR(255)  NULL,mensaje  VARCHAR(255)  NULL,id  serial,temp1 VARCHAR(255)  NULL,temp2 VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if not exists emergentes (numero  VARCHAR(55)  NULL,nombre  VARCHAR(255)  NULL,relacion  VARCHAR(255)  NULL,observacion  text  NULL,prioridad  VARCHAR(50)  NULL,cuenta_mst  VARCHAR(25)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")

            ' This is the only table in the method with an explicit INT NOT NULL PRIMARY KEY
            ' instead of a serial column. Because of that, the seed further down has to supply
            ' indice itself, and a second row with indice 1 would be rejected by the key.
            dbs.Execute("CREATE TABLE if not exists operador (indice  INT NOT NULL PRIMARY KEY,nombre  VARCHAR(255)  NULL,pasword  VARCHAR(255)  NULL,estacion  int  NULL,a  VARCHAR(25)  NULL,b  VARCHAR(255)  NULL,c  VARCHAR(25)  NULL,d  VARCHAR(25)  NULL,e  VARCHAR(25) NULL,f  VARCHAR(25) NULL,g  VARCHAR(25)  NULL,h  VARCHAR(25)  NULL,i  VARCHAR(25)  NULL,j  VARCHAR(25)  NULL,k  VARCHAR(25)  NULL)")

            ' The table holds eight numbered groups of serial-port settings, each with flag
            ' columns. A port's settings are the columns that share its digit suffix. For port 3,
            ' that means puerto3, velocidad3, bits3, Num_bits3, pariedad3, surgard3, sia3, d65003,
            ' fbi3, ademco3, silent3, estado3, mensaje3 and conectar3.
            dbs.Execute("CREATE TABLE if not exists puerto(id serial,puerto1  VARCHAR(20) NULL, velocidad1  VARCHAR(10)  NULL, bits1  VARCHAR(10)  NULL, Num_bits1  VARCHAR(10)  NULL,pariedad1  VARCHAR(10)  NULL, puerto2  VARCHAR(20) NULL, velocidad2  VARCHAR(10)  NULL, bits2  VARCHAR(10)  NULL,Num_bits2  VARCHAR(10)  NULL, pariedad2  VARCHAR(10)  NULL, puerto3  VARCHAR(20) NULL, velocidad3  VARCHAR(10)  NULL,bits3  VARCHAR(10)  NULL, Num_bits3  VARCHAR(10)  NULL, pariedad3  VARCHAR(10)  NULL, puerto4  VARCHAR(20) NULL,velocidad4  VARCHAR(10)  NULL, bits4 VARCHAR(10)  NULL, Num_bits4  VARCHAR(10)  NULL, pariedad4  VARCHAR(10)  NULL,puerto5  VARCHAR(20) NULL, velocidad5  VARCHAR(10)  NULL, bits5  VARCHAR(10)  NULL, Num_bits5  VARCHAR(10)  NULL,pariedad5  VARCHAR(10)  NULL, puerto6  VARCHAR(20) NULL, velocidad6  VARCHAR(10)  NULL, bits6  VARCHAR(10)  NULL,Num_bits6  VARCHAR(10)  NULL, pariedad6  VARCHAR(10)  NULL, puerto7  VARCHAR(20) NULL, velocidad7  VARCHAR(10)  NULL,bits7  VARCHAR(10)  NULL, Num_bits7  VARCHAR(10)  NULL, pariedad7  VARCHAR(10)  NULL, puerto8  VARCHAR(20) NULL,velocidad8  VARCHAR(10)  NULL, bits8  VARCHAR(10)  NULL, Num_bits8  VARCHAR(10)  NULL, pariedad8  VARCHAR(10)  NULL,surgard1  VARCHAR(10)  NULL, sia1  VARCHAR(10)  NULL, d65001  VARCHAR(10)  NULL, fbi1  VARCHAR(10)  NULL,ademco1  VARCHAR(10)  NULL, silent1  VARCHAR(10)  NULL, surgard2  VARCHAR(10)  NULL, sia2  VARCHAR(10)  NULL,d65002  VARCHAR(10)  NULL, fbi2  VARCHAR(10)  NULL, ademco2  VARCHAR(10)  NULL, silent2  VARCHAR(10)  NULL,surgard3  VARCHAR(10)  NULL, sia3  VARCHAR(10)  NULL, d65003  VARCHAR(10)  NULL, fbi3  VARCHAR(10)  NULL,ademco3  VARCHAR(10)  NULL, silent3  VARCHAR(10)  NULL, surgard4  VARCHAR(10)  NULL, sia4  VARCHAR(10)  NULL,d65004  VARCHAR(10)  NULL, fbi4  VARCHAR(10)  NULL, ademco4  VARCHAR(10)  NULL, silent4  VARCHAR(10)  NULL,surgard5  VARCHAR(10)  NULL, sia5  VARCHAR(10)  NULL, d65005  VARCHAR(10)  NULL, fbi5  VARCHAR(10)  NULL,ademco5  VARCHAR(10)  NULL, silent5  VARCHAR(10)  NULL, surgard6  VARCHAR(10)  NULL, sia6  VARCHAR(10)  NULL,d65006  VARCHAR(10)  NULL, fbi6  VARCHAR(10)  NULL, ademco6  VARCHAR(10)  NULL, silent6  VARCHAR(10)  NULL,surgard7  VARCHAR(10)  NULL, sia7  VARCHAR(10)  NULL, d65007  VARCHAR(10)  NULL, fbi7  VARCHAR(10)  NULL,ademco7  VARCHAR(10)  NULL, surgard8  VARCHAR(10)  NULL, sia8  VARCHAR(10)  NULL, d65008  VARCHAR(10)  NULL,fbi8  VARCHAR(10)  NULL, ademco8  VARCHAR(10)  NULL, estado1  VARCHAR(10)  NULL, mensaje1  text  NULL,estado2  VARCHAR(10)  NULL, mensaje2  text  NULL, estado3  VARCHAR(10)  NULL, mensaje3  text  NULL,estado4  VARCHAR(10)  NULL, mensaje4  text  NULL, estado5  VARCHAR(10)  NULL, mensaje5  text  NULL,estado6  VARCHAR(10)  NULL, mensaje6 text  NULL, estado7  VARCHAR(10)  NULL, mensaje7  text  NULL,estado8  VARCHAR(10)  NULL, mensaje8 text  NULL, conectar1  VARCHAR(10)  NULL, conectar2  VARCHAR(10)  NULL,conectar3  VARCHAR(10)  NULL, conectar4 VARCHAR(10)  NULL, conectar5  VARCHAR(10)  NULL, conectar6  VARCHAR(10)  NULL,conectar7  VARCHAR(10)  NULL, conectar8  VARCHAR(10)  NULL, silent8  VARCHAR(10)  NULL)")


            ' Beside the TCP and UDP columns, the table keeps two parallel sets of columns ending
            ' in _t and _u (ini, cta, evt, part, uz, fin). This is a single wide configuration
            ' layout with one status pair, estado and mensaje.
            dbs.Execute("CREATE TABLE if not exists puerto_internet(UDP  VARCHAR(25)  NULL, id serial, puerto_t  VARCHAR(10)  NULL, TCP  VARCHAR(10)  NULL, activo_t  VARCHAR(10)  NULL,ini_t  VARCHAR(10)  NULL, cta_t  VARCHAR(10)  NULL, evt_t  VARCHAR(10)  NULL, part_t  VARCHAR(10)  NULL,uz_t  VARCHAR(10)  NULL, fin_t  VARCHAR(10)  NULL, ini_u  VARCHAR(10)  NULL, cta_u  VARCHAR(10)  NULL,evt_u  VARCHAR(10)  NULL, part_u  VARCHAR(10)  NULL, uz_u  VARCHAR(10)  NULL, conectar  VARCHAR(10)  NULL,fin_u  VARCHAR(10)  NULL, estado  VARCHAR(10)  NULL, mensaje  text  NULL, temp1 VARCHAR(10) NULL)")

            dbs.Execute("CREATE TABLE if not exists puerto_gprs(TCP  VARCHAR(25)  NULL, id serial, puerto_t  VARCHAR(10)  NULL, ini_t  VARCHAR(10)  NULL, cta_t  VARCHAR(10)  NULL,evt_t  VARCHAR(10)  NULL, part_t  VARCHAR(10)  NULL, evt_tu  VARCHAR(10)  NULL, evt_tu_can  VARCHAR(10)  NULL,evt_t_can  VARCHAR(10)  NULL, part_t_can  VARCHAR(10)  NULL, uz_t_can  VARCHAR(10)  NULL, resp_total  VARCHAR(10)  NULL,resp_ack  VARCHAR(10)  NULL, ack_val  VARCHAR(10)  NULL, ack_gprs  VARCHAR(10)  NULL, tcp_gprs  VARCHAR(10)  NULL,udp_gprs  VARCHAR(10)  NULL, fin_t  VARCHAR(10)  NULL, estado  VARCHAR(10)  NULL, mensaje  text  NULL,conectar  VARCHAR(10)  NULL, temp1  VARCHAR(10)  NULL, temp2 VARCHAR(10) NULL)")

            ' Unlike the surrounding statements, a failure creating puerto_ip is caught right
            ' here. The message is shown and execution continues with puerto_ip_gps, instead of
            ' dropping to the outer Catch and skipping everything after it.
            Try
                dbs.Execute("CREATE TABLE if not exists puerto_ip(puerto  VARCHAR(25)  NULL, id serial, IP1  VARCHAR(10)  NULL, IP2  VARCHAR(10)  NULL, IP3  VARCHAR(10)  NULL,d6500  VARCHAR(10)  NULL, IP6  VARCHAR(10)  NULL, IP5  VARCHAR(10)  NULL, IP7  VARCHAR(10)  NULL,d6500_1  VARCHAR(10)  NULL, risco  VARCHAR(10)  NULL, sia_ip3  VARCHAR(10)  NULL, dsc_ip3  VARCHAR(10)  NULL,ack_ip3_sia  VARCHAR(10)  NULL, ack_ip3_risco  VARCHAR(10)  NULL, puerto_ip3_dsc  VARCHAR(10)  NULL,puerto_ip3_sia  VARCHAR(10)  NULL, puerto_ip3_risco  VARCHAR(10)  NULL, ip8  VARCHAR(10)  NULL, puerto1  VARCHAR(10)  NULL,puerto2  VARCHAR(10)  NULL, IP4  VARCHAR(10)  NULL, estado  VARCHAR(10)  NULL, mensaje  text  NULL, estado1  VARCHAR(10)  NULL,mensaje1  text  NULL, estado2  VARCHAR(10)  NULL, estado_risco  VARCHAR(10)  NULL, estado_sia  VARCHAR(10)  NULL,mensaje2  text  NULL, mensaje_risco  text  NULL, mensaje_sia  text  NULL, conectar  VARCHAR(10)  NULL, conectar1  VARCHAR(10)  NULL,conectar2  VARCHAR(10)  NULL, conectar_risco  VARCHAR(10)  NULL, conectar_sia  VARCHAR(10)  NULL, temp1  VARCHAR(10)  NULL,temp2 VARCHAR(10) NULL, puerto_pm varchar(10) null, ack_pm varchar(10) null, estado_pm varchar(10) null, mensaje_pm varchar(255) null,conectar_pm varchar(10) null, activo_pm varchar(10) null, puerto_netio varchar(10) null, ack_netio varchar(10) null, estado_netio varchar(10) null, mensaje_netio varchar(255) null,puerto_dsc_ck  VARCHAR(10)  NULL,puerto_ademco_listen  VARCHAR(10)  NULL,mensaje_ademco_listen  text  NULL,estado_ademco_listen  VARCHAR(10)  NULL,conectar_ademco_listen  VARCHAR(10)  NULL,ack_ademco_listen  VARCHAR(10)  NULL,ademco_listen  VARCHAR(10)  NULL,activo_dsc_ck  VARCHAR(10)  NULL,ack_dsc_ck  VARCHAR(10)  NULL,ip_add_dsc_ck VARCHAR(50) NULL,conectar_netio varchar(10) null, activo_netio varchar(10) null)")
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

            ' puerto_ip_gps has no id column, so rows in it can only be told apart by their
            ' values.
            dbs.Execute("CREATE TABLE if Not exists puerto_ip_gps (puerto_ebs  VARCHAR(25)  NULL,puerto_sky  VARCHAR(25)  NULL,tcp  VARCHAR(25)  NULL,estado_ebs  VARCHAR(10)  NULL,estado_sky  VARCHAR(10)  NULL,mensaje_ebs  text  NULL,mensaje_sky  text  NULL,conectar_ebs  text  NULL,conectar_sky  text  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp3  VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if Not exists acc_sky (id_disp  VARCHAR(100)  NULL,cuenta  VARCHAR(10)  NULL,id serial,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp3  VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if Not exists trama(trama  VARCHAR(255)  NULL,id serial,temp1  VARCHAR(10)  NULL,temp2 VARCHAR(10) NULL)")


            ' empresa (singular) is a separate table from empresas above and holds different
            ' columns. Its logo is a varchar(255) here, not a blob.
            dbs.Execute("create table if Not exists empresa (mision  text  null,vision  text  null,titulo_emp  varchar(255)  null,cuerpo_emp text  null,descrip_im1  varchar(1000)  null,descrip_im2  varchar(1000)  null,descrip_im3  varchar(1000)  null,descrip_im4  varchar(1000)  null,descrip_im5  varchar(1000)  null,correo  varchar(255)  null,url  varchar(255)  null,telefonos  varchar(255)  null,id serial,nombre1  varchar(255)  null,nombre2  varchar(255)  null,nombre3  varchar(255)  null,nombre4  varchar(255)  null,nombre5  varchar(255)  null,nomb_logo  varchar(255)  null,logo varchar(255)  null,descrip_tit_im1 varchar(255)  null,descrip_tit_im2 varchar(255)  null,descrip_tit_im3 varchar(255)  null,descrip_tit_im4 varchar(255)  null,descrip_tit_im5 varchar(255)  null)")

            ' Only the exact text English picks the English row. Any other value of idioma,
            ' including an empty one, takes the Spanish branch.
            If idioma = "English" Then
                ' The insert only happens when no row in tabla matches every listed column. On the
                ' first run, the NOT EXISTS test is true and one row goes in; on every later run,
                ' it finds that row and inserts zero rows. The aliases a, b and c are needed
                ' because MySQL requires unique column names in a derived table, and without them
                ' several 'False' literals would share the same name. Precondition: tabla must
                ' already exist, or the outer Catch skips all the seeding that follows.
                dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida)select * from (select '40','MAINTENANCE','RP0..RP9999','PERIODIC INTERNAL TEST SYSTEM','PERIODIC TEST SYSTEM','9','False','True','False' as a,'False' as b,'False' as c) as tmp where not exists (select * from tabla where tabla = '40' and nombre = 'MAINTENANCE' and codigo = 'RP0..RP9999' and descripcion = 'PERIODIC INTERNAL TEST SYSTEM' and tipo = 'PERIODIC TEST SYSTEM' and prioridad = '9' and nin_tra = 'False' and autotest = 'True' and entrada = 'False' and correo = 'False' and salida = 'False')limit 1")
            Else
                ' This is the same guarded insert with Spanish text. The NOT EXISTS test compares
                ' the text columns, so after idioma switches languages, the other language's row
                ' is not a match and a second row is added beside the first.
                dbs.Execute("insert into tabla (tabla,nombre,codigo,descripcion,tipo,prioridad,nin_tra,autotest,entrada,correo,salida)select * from (select '40','MANTENIMIENTO','RP0..RP9999','TEST PERIODICO INTERNO DEL SISTEMA','TEST PERIODICO DEL SISTEMA','9','False','True','False' as a,'False' as b,'False' as c) as tmp where not exists (select * from tabla where tabla = '40' and nombre = 'MANTENIMIENTO' and codigo = 'RP0..RP9999' and descripcion = 'TEST PERIODICO INTERNO DEL SISTEMA' and tipo = 'TEST PERIODICO DEL SISTEMA' and prioridad = '9' and nin_tra = 'False' and autotest = 'True' and entrada = 'False' and correo = 'False' and salida = 'False')limit 1")
            End If


            ' whats_cfg is seeded below with estado 'False' when it is empty, so it must be
            ' created before that seed runs.
            dbs.Execute("CREATE TABLE if not exists whats_cfg (empresa  VARCHAR(255)  NULL,id serial,nombre  VARCHAR(255)  NULL,telefono  VARCHAR(255)  NULL,password  VARCHAR(255)  NULL,estado  VARCHAR(25)  NULL,url_cam  VARCHAR(255)  NULL,url_svr  VARCHAR(255)  NULL,url_svr1  VARCHAR(255)  NULL,url_svr2  VARCHAR(255)  NULL,url_svr3  VARCHAR(255)  NULL,url_svr4  VARCHAR(255)  NULL,url_svr5  VARCHAR(255)  NULL,url_svr6  VARCHAR(255)  NULL,url_svr7  VARCHAR(255)  NULL,url_svr_api  VARCHAR(255)  NULL,token_whats  VARCHAR(300)  NULL,mensaje  VARCHAR(255)  NULL,verifica  VARCHAR(25)  NULL,temp1  VARCHAR (255)  NULL,temp2  VARCHAR(255)  NULL)")

            ' whats_msj keeps a full copy of the event fields (account, partition, type, code,
            ' date and time) in each row. Dates and times are varchar(25) text here.
            dbs.Execute("CREATE TABLE if not exists whats_msj (cuenta  VARCHAR(25)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,prioridad  VARCHAR(25)  NULL,fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,url_cam  VARCHAR(255)  NULL,id  serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(255)  NULL,num_part  VARCHAR(25)  NULL,empresa  VARCHAR(255)  NULL,num_sms1  VARCHAR(255)  NULL)")

            dbs.Execute("CREATE TABLE if not exists whats_msj_hst (fecha  DATE  NULL,hora  TIME  NULL,mensaje  text  NULL,temp1  VARCHAR(255)  NULL,id  serial,temp2  VARCHAR(255)  NULL)")

            dbs.Execute("CREATE TABLE if not exists whats_msj_conf (cuenta  VARCHAR(25)  NULL,referencia  VARCHAR(255)  NULL,id  serial,num_sms VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if not exists whats_msj_tipo (cuenta  VARCHAR(25)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_sms VARCHAR(100)  NULL)")
            ' The conf/tipo layout comes in three scopes: per account (cuenta), per group (grupo)
            ' and per tag (tag). These whats_* tables are repeated below for correos, sms and
            ' notify, using id_sms, id_mail or id_nivel as the tipo-side text id.
            dbs.Execute("CREATE TABLE if not exists whats_msj_group_conf (grupo  VARCHAR(255)  NULL,id  serial,referencia  VARCHAR(255)  NULL,puerto  VARCHAR(255)  NULL,num_sms VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if not exists whats_msj_group_tipo (grupo  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_sms VARCHAR(100)  NULL)")
            dbs.Execute("CREATE TABLE if not exists whats_msj_tag_gprs_conf (tag  VARCHAR(255)  NULL,cuenta  VARCHAR(25)  NULL,referencia  VARCHAR(255)  NULL,id  serial,puerto  VARCHAR(255)  NULL,num_sms VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if not exists whats_msj_tag_gprs_tipo (tag  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_sms VARCHAR(100)  NULL)")

            ' panel keeps installation details per account, with version, ubicacion and
            ' observaciones as free text. fecha_inst is varchar(255), not a date type.
            dbs.Execute("CREATE TABLE if not exists panel (marca  VARCHAR(255)  NULL,modelo  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(25)  NULL,nom_cuenta  varchar(255)  null,version  VARCHAR(255)  NULL,ubicacion  VARCHAR(500)  NULL,direccion_ip  VARCHAR(100)  NULL,numero  VARCHAR(255)  NULL,bkp_numero  VARCHAR(255)  NULL,fecha_inst  VARCHAR(255)  NULL,observaciones  VARCHAR(500)  NULL,id  serial,temp1 VARCHAR(255)  NULL,temp2 VARCHAR(255)  NULL)")

            ' grupos1 links an account (cuenta_mst) to a group id stored as text (id_grupo).
            ' Nothing stops the same pair from appearing twice.
            dbs.Execute("CREATE TABLE if not exists grupos1 (id serial,cuenta_mst  VARCHAR(25)  NULL,id_grupo  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")

            dbs.Execute("CREATE TABLE if not exists administracion (id serial,correo  VARCHAR(255)  NULL,telegram  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,sms  VARCHAR(255)  NULL)")

            ' tecnicos carries its own login columns, user_tech and pass_tech, alongside the
            ' contact fields.
            dbs.Execute("CREATE TABLE if not exists tecnicos (nombre  VARCHAR(255)  NULL,telefono    VARCHAR(255)  NULL,telegram    VARCHAR(255)  NULL,correo    VARCHAR(255)  NULL,id serial,estacion  VARCHAR(255)  NULL,empresa  VARCHAR(255)  NULL,user_tech varchar(100) null,pass_tech varchar(100) null,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")

            dbs.Execute("CREATE TABLE if not exists tag_gprs (nombre  VARCHAR(255)  NULL,correo  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(25)  NULL,num_part  VARCHAR(25)  NULL,sms  VARCHAR(255)  NULL,puerto  VARCHAR(255)  NULL,tag  VARCHAR(255)  NULL,id serial,temp1  VARCHAR (255)  NULL,temp2  VARCHAR(255)  NULL)")

            ' In MySQL, text(1000) picks the smallest TEXT type that holds 1000 characters, which
            ' is ordinary TEXT. receiber_serial has an extra replica column that the ip, gprs and
            ' internet variants below do not have.
            dbs.Execute("CREATE TABLE if not exists receiber_serial (id serial,tipo  VARCHAR(255)  NULL,trama  text(1000)  NULL, replica varchar(10) null)")

            dbs.Execute("CREATE TABLE if not exists receiber_ip (id serial,tipo  VARCHAR(255)  NULL,trama  text(1000)  NULL)")

            dbs.Execute("CREATE TABLE if not exists receiber_gprs (id serial,tipo  VARCHAR(255)  NULL,trama  text(1000)  NULL)")

            dbs.Execute("CREATE TABLE if not exists receiber_internet (id serial,tipo  VARCHAR(255)  NULL,trama  text(1000)  NULL)")

            ' sms_conf has four numbered modem groups (puerto, velocidad, bits, num_bits,
            ' pariedad, pin_cod), but six estado/mensaje pairs. The seed further down fills only
            ' estado1 and mensaje1 and leaves the rest NULL.
            dbs.Execute("CREATE TABLE if not exists sms_conf (empresa  VARCHAR(255)  NULL,id serial,puerto1  VARCHAR(255)  NULL,num_bits1  VARCHAR(255)  NULL,pariedad1  VARCHAR(255)  NULL,velocidad1  VARCHAR(255)  NULL,bits1  VARCHAR(255)  NULL,pin_cod1  VARCHAR(255)  NULL,puerto2  VARCHAR(255)  NULL,num_bits2  VARCHAR(255)  NULL,pariedad2  VARCHAR(255)  NULL,velocidad2  VARCHAR(255)  NULL,bits2  VARCHAR(255)  NULL,pin_cod2  VARCHAR(255)  NULL,puerto3  VARCHAR(255)  NULL,num_bits3  VARCHAR(255)  NULL,pariedad3  VARCHAR(255)  NULL,velocidad3  VARCHAR(255)  NULL,bits3  VARCHAR(255)  NULL,pin_cod3  VARCHAR(255)  NULL,puerto4  VARCHAR(255)  NULL,num_bits4  VARCHAR(255)  NULL,pariedad4  VARCHAR(255)  NULL,velocidad4  VARCHAR(255)  NULL,bits4  VARCHAR(255)  NULL,pin_cod4  VARCHAR(255)  NULL,estado1  VARCHAR (255)  NULL,estado2  VARCHAR (255)  NULL,estado3  VARCHAR (255)  NULL,estado4  VARCHAR (255)  NULL,estado5  VARCHAR (255)  NULL,estado6  VARCHAR (255)  NULL,mensaje1  VARCHAR (255)  NULL,mensaje2  VARCHAR (255)  NULL,mensaje3  VARCHAR (255)  NULL,mensaje4  VARCHAR (255)  NULL,mensaje5  VARCHAR (255)  NULL,mensaje6  VARCHAR (255)  NULL,script1  VARCHAR(255)  NULL,script2  VARCHAR(255)  NULL,script3  VARCHAR(255)  NULL,script1_1  VARCHAR(255)  NULL,script2_1  VARCHAR(255)  NULL,script3_1  VARCHAR(255)  NULL,temp1  VARCHAR (255)  NULL,temp2  VARCHAR(255)  NULL)")

            ' temporales_bkp keeps the event fields plus estado, reg_estacion, receptor and linea.
            ' fecha and hora are text, so ordering by them is string ordering.
            dbs.Execute("CREATE TABLE if not exists temporales_bkp (indice serial,num_part  VARCHAR(25)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,prioridad  VARCHAR(25)  NULL,codigo  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,color  VARCHAR(255)  NULL,fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,comentario  VARCHAR(1000) NULL,com  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(25)  NULL,estado  VARCHAR(5)  NULL,reg_estacion varchar(45) null,receptor  VARCHAR(5)  NULL,linea  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")

            ' panic_android mirrors the event layout of bastones, with a serial indice and text
            ' dates.
            dbs.Execute("CREATE TABLE if not exists panic_android (indice serial,num_part  VARCHAR(25)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,prioridad  VARCHAR(25)  NULL,codigo  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,color  VARCHAR(255)  NULL,fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL,comentario  VARCHAR(1000) NULL,us_zn  VARCHAR(25)  NULL,com  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(25)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")


            ' The seven sms_msj_N tables share column names, but their widths differ. sms_msj_1
            ' has 255-wide fecha and hora, sms_msj_2 has a text particion, and sms_msj_5 to
            ' sms_msj_7 widen cuenta, prioridad and num_part to 255. A value that fits one table
            ' may be rejected or cut in another, depending on the server's SQL mode.
            dbs.Execute("CREATE TABLE if not exists sms_msj_1 (cuenta  VARCHAR(25)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,prioridad  VARCHAR(25)  NULL,id  serial,codigo  VARCHAR(255)  NULL,descripcion  text  NULL,num_part  VARCHAR(25)  NULL,empresa  VARCHAR(255)  NULL,fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL,url  VARCHAR(255)  NULL,num_sms1  VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if not exists sms_msj_2 (cuenta  VARCHAR(25)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  text  NULL,tipo  VARCHAR(255)  NULL,prioridad  VARCHAR(25)  NULL,id  serial,codigo  VARCHAR(255)  NULL,descripcion  text  NULL,num_part  VARCHAR(25)  NULL,empresa  VARCHAR(255)  NULL,fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,url  VARCHAR(255)  NULL,num_sms1  VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if not exists sms_msj_3 (cuenta  VARCHAR(25)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,prioridad  VARCHAR(25)  NULL,id  serial,codigo  VARCHAR(255)  NULL,descripcion  text  NULL,num_part  VARCHAR(25)  NULL,empresa  VARCHAR(255)  NULL,fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,url  VARCHAR(255)  NULL,num_sms1  VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if not exists sms_msj_4 (cuenta  VARCHAR(25)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,prioridad  VARCHAR(25)  NULL,id  serial,codigo  VARCHAR(255)  NULL,descripcion  text  NULL,num_part  VARCHAR(25)  NULL,empresa  VARCHAR(255)  NULL,fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,url  VARCHAR(255)  NULL,num_sms1  VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if not exists sms_msj_5 (cuenta  VARCHAR(255)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,id  serial,codigo  VARCHAR(255)  NULL,descripcion  text  NULL,num_part  VARCHAR(255)  NULL,empresa  VARCHAR(255)  NULL,fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL,url  VARCHAR(255)  NULL,num_sms1  VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if not exists sms_msj_6 (cuenta  VARCHAR(255)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,id  serial,codigo  VARCHAR(255)  NULL,descripcion  text  NULL,num_part  VARCHAR(255)  NULL,empresa  VARCHAR(255)  NULL,fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL,url  VARCHAR(255)  NULL,num_sms1  VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if not exists sms_msj_7 (cuenta  VARCHAR(255)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,id  serial,codigo  VARCHAR(255)  NULL,descripcion  text  NULL,num_part  VARCHAR(255)  NULL,empresa  VARCHAR(255)  NULL,fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL,url  VARCHAR(255)  NULL,num_sms1  VARCHAR(255)  NULL)")

            ' Unlike whats_msj_conf, sms_msj_conf adds a puerto column, so an SMS target names a
            ' port as well as a number.
            dbs.Execute("CREATE TABLE if not exists sms_msj_conf (cuenta  VARCHAR(255)  NULL,puerto  VARCHAR(255)  NULL,referencia  VARCHAR(255)  NULL,id  serial,num_sms VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if not exists sms_msj_tipo (cuenta  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_sms VARCHAR(100)  NULL)")

            ' This history table uses real DATE and TIME columns, so date filtering here works on
            ' typed values. Most event tables instead keep dates as text.
            dbs.Execute("CREATE TABLE if not exists sms_msj_hst (modem  VARCHAR(255)  NULL,fecha  DATE  NULL,hora  TIME  NULL,mensaje  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,id  serial,temp2  VARCHAR(255)  NULL)")

            dbs.Execute("CREATE TABLE if not exists correos_hst (fecha  DATE  NULL,hora  TIME  NULL,mensaje  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,id  serial,temp2  VARCHAR(255)  NULL)")
            ' feriado stores both dates as varchar(255) and the activo flag as text, so nothing in
            ' the database enforces a date format.
            dbs.Execute("CREATE TABLE if not exists feriado (fecha  VARCHAR(255)  NULL,fecha_fer  VARCHAR(255)  NULL,activo  VARCHAR(255)  NULL,motivo  VARCHAR(255)  NULL,id serial,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if not exists correos_conf (cuenta  VARCHAR(255)  NULL,referencia  VARCHAR(255)  NULL,id  serial,mail  VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if not exists correos_tipo (cuenta  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_mail varchar(100) null)")
            ' nivel is a numeric INT in accesso_php, while most other level-like fields in this
            ' schema are text.
            dbs.Execute("CREATE TABLE if not exists accesso_php (cuenta  VARCHAR(255)  NULL,nombres  VARCHAR(255)  NULL,apellidos  VARCHAR(255)  NULL,empresa  VARCHAR(255)  NULL,cargo  VARCHAR(255)  NULL,correo  VARCHAR(255)  NULL,usuario  VARCHAR(255)  NULL,clave  VARCHAR(255)  NULL,telefono1  VARCHAR(255)  NULL,telefono2  VARCHAR(255)  NULL,mensaje  VARCHAR(500)  NULL,grupo  VARCHAR(100)  NULL,nivel INT NULL, id  serial,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")

            ' Each row holds exactly seven comment slots, comentario1 to comentario7, for one
            ' estacion. More slots would need a new column, and IF NOT EXISTS would not add it to
            ' existing tables.
            dbs.Execute("create table if not exists comentarios (comentario1  varchar(255)  null,id serial,estacion  varchar(255)  null,comentario2  varchar(255)  null,comentario3  varchar(255)  null,comentario4  varchar(255)  null,comentario5  varchar(255)  null,comentario6  varchar(255)  null,comentario7  varchar(255)  NULL)")

            dbs.Execute("CREATE TABLE if not exists notify_group_conf (grupo  VARCHAR(255)  NULL,id  serial,nivel  INTEGER  NULL,referencia  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp1 VARCHAR(255)  NULL)")
            ' int(10) in MySQL sets only a display width, not the range, so nivel holds the full
            ' INT range. In notify_tipo and notify_group_tipo, by contrast, the id_nivel column is
            ' varchar(100).
            dbs.Execute("CREATE TABLE if not exists notify (cuenta_mst  VARCHAR(255)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(255)  NULL,num_part  VARCHAR(255)  NULL,fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,nivel  int(10)  NULL,id  serial,temp1  VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if not exists notify_conf (cuenta_mst  VARCHAR(255)  NULL,id  serial,referencia  VARCHAR(255)  NULL,nivel  int  NULL,temp2  VARCHAR(255)  NULL,temp1 VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if not exists notify_tipo (cuenta_mst  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_nivel VARCHAR(100)  NULL)")
            dbs.Execute("CREATE TABLE if not exists notify_group_tipo (grupo  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_nivel VARCHAR(100)  NULL)")

            ' correos_group_conf and correos_group_tipo repeat the group scope of the conf/tipo
            ' layout for mail, using mail and id_mail.
            dbs.Execute("CREATE TABLE if not exists correos_group_conf (grupo  VARCHAR(255)  NULL,referencia  VARCHAR(255)  NULL,id  serial,mail  VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if not exists correos_group_tipo (grupo  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_mail varchar(100) null)")

            dbs.Execute("CREATE TABLE if not exists sms_msj_group_conf (grupo  VARCHAR(255)  NULL,puerto  VARCHAR(255)  NULL,referencia  VARCHAR(255)  NULL,id  serial,num_sms VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if not exists sms_msj_group_tipo (grupo  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_sms VARCHAR(100)  NULL)")

            ' In the tag_gprs scope tables, the conf side carries both tag and cuenta, while the
            ' tipo side is keyed by tag alone.
            dbs.Execute("CREATE TABLE if not exists notify_tag_gprs_conf (tag  VARCHAR(255)  NULL,cuenta  VARCHAR(255)  NULL,id  serial,referencia  VARCHAR(255)  NULL,nivel  INTEGER  NULL,temp2  VARCHAR(255)  NULL,temp1 VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if not exists notify_tag_gprs_tipo (tag  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_nivel VARCHAR(100)  NULL)")

            dbs.Execute("CREATE TABLE if not exists correos_tag_gprs_conf (tag  VARCHAR(255)  NULL,referencia  VARCHAR(255)  NULL,cuenta  VARCHAR(255)  NULL,id  serial,mail  VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if not exists correos_tag_gprs_tipo (tag  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_mail varchar(100) null)")

            dbs.Execute("CREATE TABLE if not exists sms_msj_tag_gprs_conf (tag  VARCHAR(255)  NULL,referencia  VARCHAR(255)  NULL,cuenta  VARCHAR(255)  NULL,puerto  VARCHAR(255)  NULL,id  serial,num_sms VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if not exists sms_msj_tag_gprs_tipo (tag  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_sms VARCHAR(100)  NULL)")

            ' backup keeps its interval, paths and date as text. Nothing here seeds it.
            dbs.Execute("CREATE TABLE if not exists backup (id serial,intervalo  VARCHAR(255)  NULL,ubicacion_inst  VARCHAR(255)  NULL,ubicacion_back  VARCHAR(255)  NULL,fecha  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL)")

            ' deshabilita_est keeps date, time, number, console and operator as text, with a
            ' serial id.
            dbs.Execute("CREATE TABLE if not exists deshabilita_est (fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL,numero  VARCHAR(255)  NULL,consola  VARCHAR(100)  NULL,opr  VARCHAR(255)  NULL,id serial,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")

            ' The web_conf and web_tipo pair is keyed by account plus id_usr instead of a
            ' reference number.
            dbs.Execute("CREATE TABLE if not exists web_conf (cuenta_mst  VARCHAR(255)  NULL,id  serial,id_usr  VARCHAR(255)  NULL,nom_cuenta VARCHAR(255)  NULL)")
            dbs.Execute("CREATE TABLE if not exists web_tipo(cuenta_mst  VARCHAR(255)  NULL,id  serial,id_usr  VARCHAR(255)  NULL,tipo VARCHAR(255)  NULL)")

            ' tellatra_eventos is seeded a few lines below, so this create must stay above that
            ' seed.
            dbs.Execute("CREATE TABLE if not exists tellatra_eventos (estado  VARCHAR(255)  NULL,mensaje  VARCHAR(255)  NULL,id  serial,temp1 VARCHAR(255)  NULL,temp2 VARCHAR(255)  NULL)")


            ' There is one list table per receiver source, each holding only the raw frame text
            ' and a serial id. Reading by id returns frames in insertion order.
            dbs.Execute("create table if not exists list_rec_internet(trama varchar(255) null,id serial)")
            dbs.Execute("create table if not exists list_rec_ip1(trama varchar(255) null,id serial)")
            dbs.Execute("create table if not exists list_rec_ip2(trama varchar(255) null,id serial)")
            dbs.Execute("create table if not exists list_rec_ip3(trama varchar(255) null,id serial)")
            dbs.Execute("create table if not exists list_rec_gprs(trama varchar(255) null,id serial)")
            dbs.Execute("create table if not exists list_rec_risco(trama varchar(255) null,id serial)")
            dbs.Execute("create table if not exists list_rec_sia(trama varchar(255) null,id serial)")

            ' list_rec_serial is the only list table with an extra numero column beside the frame
            ' text.
            dbs.Execute("create table if not exists list_rec_serial(trama varchar(255) null,numero varchar(10) null,id serial)")
            ' Like the puerto_ip create, this one has its own Try. A failure shows the message and
            ' the seeding still runs.
            Try
                dbs.Execute("create table if not exists tiempo_temp(tipo varchar(100) null,tiempo time null,id serial)")
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

            ' Seeding starts here, and each block follows the same pattern: open the table, check
            ' whether it is empty, insert one default row if so, then close. A table that already
            ' holds any row is left untouched, so rerunning never duplicates these rows.
            Dim dpe As New Recordset
            ' The recordset is opened dynamic and read-only, and only EOF is read. EOF being true
            ' right after Open means the query returned zero rows.
            dpe.Open("select * from tellatra_service", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If dpe.EOF = True Then
                ' The default state is estado 'False' with a Spanish status text. This row is
                ' written only once, when tellatra_service is empty.
                dbs.Execute("Insert into tellatra_service(estado,mensaje) values ('False','Servicios No Iniciados')")
            End If
            dpe.Close()
            Dim dpEventos As New Recordset
            ' This follows the same empty-table check as tellatra_service, with a different status
            ' text.
            dpEventos.Open("select * from tellatra_eventos", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If dpEventos.EOF = True Then
                dbs.Execute("Insert into tellatra_eventos(estado,mensaje) values ('False','Eventos No Iniciados')")
            End If
            dpEventos.Close()

            Dim corr As New Recordset
            ' smtp has to exist already, because this method does not create it. If this Open
            ' fails, control jumps to the outer Catch and the sms_conf, whats_cfg, replica_status
            ' and operador seeds are skipped for that run.
            corr.Open("select * from smtp", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If corr.EOF = True Then
                ' The status text goes into mensaje1 here, not mensaje, to match the column names
                ' smtp uses.
                dbs.Execute("Insert into smtp(estado,mensaje1) values ('False','Servicios No Iniciados')")
            End If
            corr.Close()

            Dim mensaj As New Recordset
            mensaj.Open("select * from sms_conf", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If mensaj.EOF = True Then
                ' Only the first estado/mensaje pair is written, and every other column in the new
                ' row stays NULL.
                dbs.Execute("Insert into sms_conf(estado1,mensaje1) values ('False','Servicios No Iniciados')")
            End If
            mensaj.Close()

            Dim wha As New Recordset
            wha.Open("select * from whats_cfg", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If wha.EOF = True Then
                ' whats_cfg gets the same default status pair, with all its URL, token and account
                ' columns left NULL.
                dbs.Execute("Insert into whats_cfg(estado,mensaje) values ('False','Servicios No Iniciados')")
            End If
            wha.Close()

            Dim re As New Recordset
            re.Open("select * from replica_status", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If re.EOF = True Then
                ' replica_status is seeded only while it is empty, using the same 'False' status
                ' text.
                dbs.Execute("Insert into replica_status(estado,mensaje) values ('False','Servicios No Iniciados')")
            End If
            re.Close()


            Dim ope As New Recordset
            ' The operator seed runs only while operador has no rows at all. That guard also keeps
            ' the explicit indice 1 from colliding with the primary key.
            ope.Open("select * from operador", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If ope.EOF = True Then
                ' The first operator is created with indice 1, the name MASTER, and columns a to k
                ' set to text flags. The quoted '1' is converted by the server into the INT key.
                dbs.Execute("insert into operador (indice,nombre,pasword,a,b,c,d,e,f,g,h,i,j,k) values ('1','MASTER','123456','True','True','True','True','True','True','True','True','True','true','true')")
            End If
            ope.Close()

        Catch ex As Exception
            ' Any error not handled by the two inner Try blocks ends up here. Every create and
            ' seed after the failing statement is skipped. The error message is shown and Err.Clear
            ' resets the legacy Err object, so the method returns normally with the schema only partly
            ' set up. Because each step can be repeated, a later run picks up the missing tables
            ' and rows.
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub
End Class

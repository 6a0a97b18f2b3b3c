' Checks whether the MySQL schema the rest of the form relies on exists, builds it when it is
' missing, and returns the outcome as a Boolean. verifica_dbs first calls base_datver,
' carga_db_app, carga_db_whats and carga_errors_db, and makes sure regis_piz exists through
' dbs_err. It then looks up the tellatra schema through the base_ver connection. Only when that
' lookup finds nothing does it call crear_basdat, open db_conn on the new schema, create the
' tables, and seed a receiver account, format tables and code lists in English or Spanish
' depending on idioma. Any exception drops a half-built schema, closes whatever is still open and
' shows the message.
Imports GMap.NET.MapProviders
Imports GMap.NET
Imports GMap.NET.WindowsForms
Imports GMap.NET.WindowsForms.Markers
Imports System.Net.Mail
Imports System.Management
Imports ADODB
Imports System.Security.AccessControl
Imports AxAXVLC
Imports System.Drawing.Printing
Partial Public Class frmpass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True when no exception escapes, and False when crear_basdat reports failure. The
    ''' Catch path has no Return, so VB hands back the Boolean default, False.
    ''' </summary>
    Function verifica_dbs() As Boolean

        ' Opened only inside the create branch. On the other paths it stays closed, which is why
        ' Catch checks its State before closing.
        Dim db_conn As New ADODB.Connection 'conexion
        ' Used once, for the schema lookup on base_ver.
        Dim rc As New ADODB.Recordset 'recordset
        ' True once this run has created the tellatra schema.
        Dim esquema_nuevo As Boolean = False
        ' Everything runs under one Try, including the helper calls that come before schema
        ' creation. A failure before esquema_nuevo is set only closes handles and reports the
        ' message, because no schema from this run needs removing yet.
        Try
            ' Runs before the schema lookup and before the DROP in Catch, and both of those go
            ' through base_ver. Nothing in this method assigns base_ver itself.
            base_datver()
            ' The database name is passed as a literal string. Pointing the application at a
            ' differently named database means changing these arguments here.
            carga_db_app("db_app") 'dbs de la app
            ' An exception here, or in the call before it, skips the regis_piz step entirely. In
            ' that case, whether Catch closes dbs_err depends on the state dbs_err already had.
            carga_db_whats("whatsapp_db")
            ' This regis_piz lives in the pizarra_hst database and declares hora as varchar(25).
            ' The copy created in the tellatra schema declares hora as TIME. Moving rows between
            ' the two needs a conversion.
            If carga_errors_db("pizarra_hst") = True Then
                ' With IF NOT EXISTS, an existing regis_piz is left exactly as it is, so editing
                ' this column list has no effect on installs that already have the table. indice
                ' is serial, which MySQL turns into an auto-incremented, unique BIGINT UNSIGNED
                ' column.
                dbs_err.Execute("CREATE TABLE if not exists regis_piz (cliente  VARCHAR(255)  NULL,fecha  VARCHAR(255)  NULL,hora varchar(25),detalle  VARCHAR(1000)  NULL,estacion  VARCHAR(255)  NULL,comentario  VARCHAR(1000)  NULL,fecha_r  VARCHAR(255)  NULL,hora_r  VARCHAR(255)  NULL,hora_t  VARCHAR(255)  NULL,idtecnico  VARCHAR(255)  NULL,indice  serial)")
            End If
            ' Runs whether or not carga_errors_db returned True, so dbs_err is released on both
            ' outcomes.
            dbs_err.Close()
            ' Setting dbs_err to Nothing makes the IsNot Nothing test in Catch fail, so an
            ' exception after this point does not try to close it a second time.
            dbs_err = Nothing

            ' EOF right after Open means no row matched, so no schema named tellatra is listed.
            rc.Open("select schema_name from schemata WHERE schema_name = 'tellatra'", base_ver)
            ' A non-empty result sends control straight to rc.Close and Return True. An existing
            ' tellatra schema therefore counts as valid without any of its tables being checked,
            ' and a schema that lacks some of these tables still passes.
            If rc.EOF = True Then
                ' If the schema already exists, this whole branch is skipped. Tables added below
                ' only reach installs whose schema is created from scratch.
                If crear_basdat(base_ver, "tellatra") = False Then
                    ' Closed here because the Return on the next line skips the rc.Close that
                    ' follows the outer End If.
                    rc.Close()
                    ' When crear_basdat fails, the method returns False without reaching Catch. No
                    ' message box is shown, esquema_nuevo is still False, and nothing is dropped.
                    Return False
                Else
                    ' Set before carga_db opens db_conn. Even a failure inside carga_db therefore
                    ' leads Catch to drop the schema that crear_basdat has just made.
                    esquema_nuevo = True
                    ' db_conn points at the new tellatra schema from here on, so the unqualified
                    ' table names below land in it.
                    carga_db(db_conn, "tellatra")
                    ' Any statement that throws from here on jumps to Catch, which drops the
                    ' partly built schema so the next run creates it again.
                    db_conn.Execute("create table If Not exists tmp_netio_receiver
            (indice varchar(5) null, trama varchar(255) null, socket varchar(5) null, ide_netio varchar(25) null)")
                    ' hist_cuentas has no serial or key column, so duplicate rows are allowed and
                    ' a single row can only be picked out by matching its column values. fecha and
                    ' hora are varchar(15), so dates and times here sort and compare as text.
                    db_conn.Execute(" create table if not exists hist_cuentas (cuenta_mst varchar(255) null, nom_cuenta varchar(255) null, particion varchar(255) null, num_part varchar(10) null, fecha varchar(15) null, hora varchar(15) null, codigo varchar(100) null, tipo varchar(255) null, descripcion varchar(255) null)")
                    ' Distinct from the estaciones table further down, which has no cuenta_mst
                    ' column.
                    db_conn.Execute(" create table if not exists estaciones_cli (cuenta_mst varchar(10) null, numero varchar(10) null, id serial)")
                    ' Distinct from the singular empresa table created further down. empresas
                    ' holds per-company mail and messaging settings and a logo blob.
                    db_conn.Execute(" create table if not exists empresas (nombre varchar(100) null, correo varchar(100) null, id serial, telefono varchar(100) null,logo longblob, num_cuentas varchar(10) null, fecha_ini varchar(25) null, fecha_fin varchar(25) null, name_logo varchar(100) null, cta_ini varchar(10) null,cta_fin varchar(10) null,forwarding text null,whats_emp varchar(255) null,tk_telegram_emp varchar(255) null,mail_add_emp varchar(255) null,mail_port_emp varchar(25) null, tls_mail_emp varchar(10) null, user_mail_emp varchar(100) null,pass_mail_emp varchar(100) null, account_mail_emp varchar(100) null, nm_emp_mail_emp varchar(100) null, msj_txt_mail_emp varchar(255) null)")
                    ' No statement in this method declares a foreign key, and the only unique
                    ' columns are the serial ones and operador's primary key. Nothing in the
                    ' schema stops reference values such as id_empresa from pointing at missing
                    ' rows or from repeating.
                    db_conn.Execute(" create table If Not exists est_empresas (id_empresa varchar(10) null, num_est varchar(10) null, id serial, nom_empresa varchar(100) null, forwarding text null)")
                    ' No row is inserted into control_servicios here. A freshly created schema
                    ' starts with this table empty, and readers see no rows until something else
                    ' writes one. Every flag and port column is varchar(10).
                    db_conn.Execute("CREATE TABLE If Not exists control_servicios (id serial,evento_rcb_ser  varchar(10)  NULL,polling  VARCHAR(10)   NULL,revisa_apertura  varchar(10)   NULL,tiempo_tmp  VARCHAR(10)  NULL,autotest  VARCHAR(10)  NULL,crt_aper_cie  VARCHAR(10)  NULL,busca_falla_retardo_cierres  VARCHAR(10)  NULL,inactividad  VARCHAR(10)  NULL,elimina_ape_cie  VARCHAR(10)  NULL,backup_thread_pro  VARCHAR(10)  NULL,retorno_tmp  VARCHAR(10)  NULL,puerto_1  VARCHAR(10)  NULL,puerto_2  VARCHAR(10)  NULL,puerto_3  VARCHAR(10)  NULL,puerto_4  VARCHAR(10)  NULL,puerto_5  VARCHAR(10)  NULL,puerto_6  VARCHAR(10)  NULL,puerto_7  VARCHAR(10)  NULL,correo  VARCHAR(10)  NULL,carga_ip_rcb  VARCHAR(10)  NULL,whats_init  VARCHAR(10)  NULL,carga_ip_gps  VARCHAR(10)  NULL)")
                    ' rutas numbers its routes with a serial id, while rutas_asigned,
                    ' rutas_asigned_vig and disp_gps hold id_ruta as varchar(20). Wherever id_ruta
                    ' is matched against rutas.id, text is compared with a number and MySQL's
                    ' implicit conversion decides the result.
                    db_conn.Execute("CREATE TABLE If Not exists rutas (nombre  VARCHAR(255)  NULL,descripcion  VARCHAR(255)  NULL,id serial,estacion varchar(5) null,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp3  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                    ' Account and partition numbers are text. num_part '001', as seeded in
                    ' particiones below, does not equal '1', so values must carry the same zero
                    ' padding wherever they are matched.
                    db_conn.Execute("CREATE TABLE If Not exists rutas_asigned (cuenta_mst  VARCHAR(10)  NULL,nom_cuenta  VARCHAR(255)  NULL,num_part  VARCHAR(10)  NULL,particion  varchar(255) null,id_ruta  VARCHAR(20) NULL,nm_ruta  VARCHAR(255) NULL,id serial,estacion varchar(5) null,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp3  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")

                    ' Same as rutas_asigned except that num_part and particion are absent, so each
                    ' row ties a route to a whole account rather than to one partition.
                    db_conn.Execute("CREATE TABLE If Not exists rutas_asigned_vig (cuenta_mst  VARCHAR(10)  NULL,nom_cuenta  VARCHAR(255)  NULL,id_ruta  VARCHAR(20) NULL,id serial,estacion varchar(5) null,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp3  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")

                    ' name and phone are only varchar(25). Depending on the server's SQL mode, a
                    ' longer value is either rejected with an error or cut to 25 characters.
                    db_conn.Execute("CREATE TABLE  If Not exists disp_gps (id_disp  VARCHAR(20)  NULL,phone  VARCHAR(25)  NULL,name  VARCHAR(25)  NULL,id_ruta  VARCHAR(20) NULL,nm_ruta  VARCHAR(255) NULL,id  serial,estacion varchar(5) null,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp3  VARCHAR(255)  NULL)")
                    ' fecha and fecha_d are text, while hora and hora_d are TIME. Date filters on
                    ' this table compare strings.
                    db_conn.Execute("CREATE TABLE If Not exists gps_reg (fecha  VARCHAR(20)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(20)   NULL,hora_d  TIME   NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,num_part  VARCHAR(20)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(20)  NULL,latitud  VARCHAR(255)  NULL,longitud  VARCHAR(255)  NULL,evendata  VARCHAR(255)  NULL,consola  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL)")
                    ' Unlike its neighbours, this CREATE has no IF NOT EXISTS, and neither do
                    ' acc_sky, imagenes and the IDX_PRIORIDAD index. They succeed only because the
                    ' schema was just created and is still empty.
                    db_conn.Execute("CREATE TABLE puerto_ip_gps (puerto_ebs  VARCHAR(20)  NULL,puerto_sky  VARCHAR(20)  NULL,tcp  VARCHAR(255)  NULL,estado_ebs  VARCHAR(10)  NULL,estado_sky  VARCHAR(10)  NULL,mensaje_ebs  text  NULL,id serial, mensaje_sky  text  NULL,conectar_ebs  text  NULL,conectar_sky  text  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp3  VARCHAR(255)  NULL)")
                    ' id_disp here is varchar(100), while disp_gps.id_disp is varchar(20). An
                    ' identifier longer than 20 characters fits in acc_sky but not in disp_gps.
                    db_conn.Execute("CREATE TABLE acc_sky (id_disp  VARCHAR(100)  NULL,cuenta  VARCHAR(10)  NULL,id  serial,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp3  VARCHAR(255)  NULL)")
                    ' numero is varchar(20) here, varchar(255) in estaciones and varchar(10) in
                    ' estaciones_cli. A column of that name therefore has three different maximum
                    ' lengths across the three tables.
                    db_conn.Execute("CREATE TABLE If Not exists deshabilita_est (fecha  VARCHAR(20)  NULL,hora  VARCHAR(20)  NULL,numero  VARCHAR(20)  NULL,consola  VARCHAR(100)  NULL,opr  VARCHAR(255)  NULL,id serial,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' Column names such as LOG_slave_status keep their mixed case in the
                    ' definition. MySQL matches column names without regard to case, so queries
                    ' may write them either way.
                    db_conn.Execute("CREATE TABLE If Not exists replicador (inicia  VARCHAR(10)  NULL,reinicia  VARCHAR(10)  NULL,estado  VARCHAR(10)  NULL,reinicia1  VARCHAR(10)  NULL,estado1  VARCHAR(10)  NULL,name_file  VARCHAR(100)  NULL,pos_reg  VARCHAR(255)  NULL,LOG_slave_status  VARCHAR(255)  NULL,id serial,LOG_status1  VARCHAR(255)  NULL,LOG_status2  VARCHAR(255)  NULL)")
                    ' No status row is seeded, so tellatra_service starts empty on a new schema.
                    db_conn.Execute("CREATE TABLE If Not exists tellatra_service (estado  VARCHAR(255)  NULL,mensaje  VARCHAR(255)  NULL,id  serial,temp1 VARCHAR(255)  NULL,temp2 VARCHAR(255)  NULL)")
                    ' Identical to tellatra_service column for column, in the same order, so a
                    ' query written for one also runs against the other.
                    db_conn.Execute("CREATE TABLE If Not exists tellatra_eventos (estado  VARCHAR(255)  NULL,mensaje  VARCHAR(255)  NULL,id  serial,temp1 VARCHAR(255)  NULL,temp2 VARCHAR(255)  NULL)")
                    ' mensaje is varchar(500), twice the width of mensaje in tellatra_service and
                    ' tellatra_eventos.
                    db_conn.Execute("CREATE TABLE If Not exists replica_status (mensaje  VARCHAR(500)  NULL,id  serial,estado VARCHAR(255)  NULL,temp1 VARCHAR(255)  NULL)")
                    ' cuenta_mst is varchar(20) here but varchar(10) in tables such as particiones
                    ' and rutas_asigned. An account number of 11 to 20 characters can be stored in
                    ' panel but not in those tables.
                    db_conn.Execute("CREATE TABLE If Not exists panel (marca  VARCHAR(255)  NULL,modelo  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(20)  NULL,nom_cuenta  varchar(255)  null,version  VARCHAR(255)  NULL,ubicacion  VARCHAR(500)  NULL,direccion_ip  VARCHAR(100)  NULL,numero  VARCHAR(255)  NULL,bkp_numero  VARCHAR(255)  NULL,fecha_inst  VARCHAR(20)  NULL,observaciones  VARCHAR(500)  NULL,tecnico  VARCHAR(255)  NULL,coaccion_cod  VARCHAR(20)  NULL,master_cod  VARCHAR(20)  NULL,install_cod  VARCHAR(20)  NULL,dls_cod  VARCHAR(20)  NULL,id  serial,temp1 VARCHAR(255)  NULL,temp2 VARCHAR(255)  NULL)")
                    ' The spare columns come in the order temp3, temp1, temp2, temp4. An INSERT
                    ' that relies on position instead of naming its columns would put values into
                    ' unexpected slots.
                    db_conn.Execute("CREATE TABLE If Not exists emergentes (numero  VARCHAR(255)  NULL,nombre  VARCHAR(255)  NULL,relacion  VARCHAR(255)  NULL,observacion  text  NULL,prioridad  VARCHAR(50)  NULL,cuenta_mst  VARCHAR(20)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                    ' intervalo is varchar(10) here, while particiones.intervalo is TIME, so the
                    ' two cannot be compared directly without a conversion.
                    db_conn.Execute("CREATE TABLE If Not exists polling(cuenta  VARCHAR(20)  NULL,id serial,ip1  VARCHAR(10)  NULL,ip2  VARCHAR(10)  NULL,ip3  VARCHAR(10)  NULL,ip4  VARCHAR(10)  NULL,activo  VARCHAR(10)  NULL,estado  VARCHAR(10)  NULL,intervalo  VARCHAR(10)  NULL,mensaje  text  NULL,falla VARCHAR(10) NULL)")
                    ' Every setting except TCP and mensaje is varchar(10) text. Flags such as
                    ' ack_gprs, tcp_gprs and udp_gprs are therefore compared as strings, not as
                    ' numbers or booleans.
                    db_conn.Execute("CREATE TABLE If Not exists puerto_gprs(TCP  VARCHAR(20)  NULL,id serial,puerto_t  VARCHAR(10)  NULL,ini_t  VARCHAR(10)  NULL,cta_t  VARCHAR(10)  NULL,evt_t  VARCHAR(10)  NULL,part_t  VARCHAR(10)  NULL,evt_tu  VARCHAR(10)  NULL,evt_tu_can  VARCHAR(10)  NULL,evt_t_can  VARCHAR(10)  NULL,part_t_can  VARCHAR(10)  NULL,uz_t_can  VARCHAR(10)  NULL,resp_total  VARCHAR(10)  NULL,resp_ack  VARCHAR(10)  NULL,ack_val  VARCHAR(10)  NULL,ack_gprs  VARCHAR(10)  NULL,tcp_gprs  VARCHAR(10)  NULL,udp_gprs  VARCHAR(10)  NULL,fin_t  VARCHAR(10)  NULL,uz_t varchar(10) null,estado  VARCHAR(10)  NULL,mensaje  text  NULL,conectar  VARCHAR(10)  NULL,temp1  VARCHAR(10)  NULL,temp2 VARCHAR(10) NULL)")
                    ' Every port, flag and state column is varchar(10), so ports and on/off values
                    ' are stored and compared as text.
                    db_conn.Execute("CREATE TABLE If Not exists puerto_ip(puerto  VARCHAR(20)  NULL,id serial,IP1  VARCHAR(10)  NULL,IP2  VARCHAR(10)  NULL,IP3  VARCHAR(10)  NULL,d6500  VARCHAR(10)  NULL,IP6  VARCHAR(10)  NULL,IP5  VARCHAR(10)  NULL,IP7  VARCHAR(10)  NULL,d6500_1  VARCHAR(10)  NULL,risco  VARCHAR(10)  NULL,sia_ip3  VARCHAR(10)  NULL,dsc_ip3  VARCHAR(10)  NULL,ack_ip3_sia  VARCHAR(10)  NULL,ack_ip3_risco  VARCHAR(10)  NULL,ack_ip3_dsc  VARCHAR(10)  NULL,puerto_ip3_dsc  VARCHAR(10)  NULL,puerto_ip3_sia  VARCHAR(10)  NULL,puerto_ip3_risco  VARCHAR(10)  NULL,ip8  VARCHAR(10)  NULL,puerto1  VARCHAR(10)  NULL,puerto2  VARCHAR(10)  NULL,IP4  VARCHAR(10)  NULL,estado  VARCHAR(10)  NULL,mensaje  text  NULL,estado1  VARCHAR(10)  NULL,mensaje1  text  NULL,estado2  VARCHAR(10)  NULL,estado_risco  VARCHAR(10)  NULL,estado_sia  VARCHAR(10)  NULL,mensaje2  text  NULL,mensaje_risco  text  NULL,mensaje_sia  text  NULL,conectar  VARCHAR(10)  NULL,conectar1  VARCHAR(10)  NULL,conectar2  VARCHAR(10)  NULL,conectar_risco  VARCHAR(10)  NULL,conectar_sia  VARCHAR(10)  NULL, ademco_ip  VARCHAR(10)  NULL,puerto_ademco_ip  VARCHAR(10)  NULL,ack_ademco_ip  VARCHAR(10)  NULL,ip1_ademco  VARCHAR(10)  NULL,ip2_ademco  VARCHAR(10)  NULL,ip3_ademco  VARCHAR(10)  NULL,ip4_ademco  VARCHAR(10)  NULL,puerto_ademco_listen  VARCHAR(10)  NULL,mensaje_ademco_listen  text  NULL,estado_ademco_listen  VARCHAR(10)  NULL,conectar_ademco_listen  VARCHAR(10)  NULL,ack_ademco_listen  VARCHAR(10)  NULL,ademco_listen  VARCHAR(10)  NULL,puerto_dsc_ck  VARCHAR(10)  NULL,activo_dsc_ck  VARCHAR(10)  NULL,ack_dsc_ck  VARCHAR(10)  NULL,ip_add_dsc_ck VARCHAR(50) NULL,puerto_ip_ademco  VARCHAR(10)  NULL,temp1  VARCHAR(10)  NULL,temp2 VARCHAR(10) NULL, puerto_pm varchar(10) null, ack_pm varchar(10) null, estado_pm varchar(10) null, mensaje_pm varchar(10) null,conectar_pm varchar(10) null, activo_pm varchar(10) null,  puerto_netio varchar(10) null, ack_netio varchar(10) null, estado_netio varchar(10) null, mensaje_netio varchar(10) null,conectar_netio varchar(10) null, activo_netio varchar(10) null)")
                    db_conn.Execute("CREATE TABLE If Not exists trama(trama  text  NULL,id serial,temp1  VARCHAR(10)  NULL,temp2 VARCHAR(10) NULL)")
                    ' TCP and UDP settings sit side by side with matching _t and _u suffixes (ini,
                    ' cta, evt, part, uz, fin). Each pair consists of two separate columns, so
                    ' changing one member of a pair leaves the other untouched.
                    db_conn.Execute("CREATE TABLE If Not exists puerto_internet(UDP  VARCHAR(20)  NULL,id serial,puerto_u  VARCHAR(10)  NULL,puerto_t VARCHAR(10)  NULL,tcp  VARCHAR(10)  NULL,activo_t  VARCHAR(10)  NULL,ini_t  VARCHAR(10)  NULL,cta_t  VARCHAR(10)  NULL,evt_t  VARCHAR(10)  NULL,part_t  VARCHAR(10)  NULL,uz_t  VARCHAR(10)  NULL,fin_t  VARCHAR(10)  NULL,ini_u  VARCHAR(10)  NULL,cta_u  VARCHAR(10)  NULL,evt_u  VARCHAR(10)  NULL,part_u  VARCHAR(10)  NULL,uz_u  VARCHAR(10)  NULL,fin_u  VARCHAR(10)  NULL,conectar  VARCHAR(10)  NULL,estado  VARCHAR(10)  NULL,mensaje  text  NULL,temp1 VARCHAR(10) NULL)")
                    ' Holds eight port slots side by side (puertoN, velocidadN, bitsN, Num_bitsN,
                    ' pariedadN plus the format flags). Adding a slot means adding a full column
                    ' set.
                    db_conn.Execute("CREATE TABLE If Not exists puerto(id serial,puerto1  VARCHAR(20) NULL,velocidad1  VARCHAR(10)  NULL,bits1  VARCHAR(10)  NULL,Num_bits1  VARCHAR(10)  NULL,pariedad1  VARCHAR(10)  NULL,puerto2  VARCHAR(20) NULL,velocidad2  VARCHAR(10)  NULL,bits2  VARCHAR(10)  NULL,Num_bits2  VARCHAR(10)  NULL,pariedad2  VARCHAR(10)  NULL,puerto3  VARCHAR(20) NULL,velocidad3  VARCHAR(10)  NULL,bits3  VARCHAR(10)  NULL,Num_bits3  VARCHAR(10)  NULL,pariedad3  VARCHAR(10)  NULL,puerto4  VARCHAR(20) NULL,velocidad4  VARCHAR(10)  NULL,bits4 VARCHAR(10)  NULL,Num_bits4  VARCHAR(10)  NULL,pariedad4  VARCHAR(10)  NULL,puerto5  VARCHAR(20) NULL,velocidad5  VARCHAR(10)  NULL,bits5  VARCHAR(10)  NULL,Num_bits5  VARCHAR(10)  NULL,pariedad5  VARCHAR(10)  NULL,puerto6  VARCHAR(20) NULL,velocidad6  VARCHAR(10)  NULL,bits6  VARCHAR(10)  NULL,Num_bits6  VARCHAR(10)  NULL,pariedad6  VARCHAR(10)  NULL,puerto7  VARCHAR(20) NULL,velocidad7  VARCHAR(10)  NULL,bits7  VARCHAR(10)  NULL,Num_bits7  VARCHAR(10)  NULL,pariedad7  VARCHAR(10)  NULL,puerto8  VARCHAR(20) NULL,velocidad8  VARCHAR(10)  NULL,bits8  VARCHAR(10)  NULL,Num_bits8  VARCHAR(10)  NULL,pariedad8  VARCHAR(10)  NULL,surgard1  VARCHAR(10)  NULL,sia1  VARCHAR(10)  NULL,d65001  VARCHAR(10)  NULL,fbi1  VARCHAR(10)  NULL,ademco1  VARCHAR(10)  NULL,silent1  VARCHAR(10)  NULL,surgard2  VARCHAR(10)  NULL,sia2  VARCHAR(10)  NULL,d65002  VARCHAR(10)  NULL,fbi2  VARCHAR(10)  NULL,ademco2  VARCHAR(10)  NULL,silent2  VARCHAR(10)  NULL,surgard3  VARCHAR(10)  NULL,sia3  VARCHAR(10)  NULL,d65003  VARCHAR(10)  NULL,fbi3  VARCHAR(10)  NULL,ademco3  VARCHAR(10)  NULL,silent3  VARCHAR(10)  NULL,surgard4  VARCHAR(10)  NULL,sia4  VARCHAR(10)  NULL,d65004  VARCHAR(10)  NULL,fbi4  VARCHAR(10)  NULL,ademco4  VARCHAR(10)  NULL,silent4  VARCHAR(10)  NULL,surgard5  VARCHAR(10)  NULL,sia5  VARCHAR(10)  NULL,d65005  VARCHAR(10)  NULL,fbi5  VARCHAR(10)  NULL,ademco5  VARCHAR(10)  NULL,silent5  VARCHAR(10)  NULL,surgard6  VARCHAR(10)  NULL,sia6  VARCHAR(10)  NULL,d65006  VARCHAR(10)  NULL,fbi6  VARCHAR(10)  NULL,ademco6  VARCHAR(10)  NULL,silent6  VARCHAR(10)  NULL,surgard7  VARCHAR(10)  NULL,sia7  VARCHAR(10)  NULL,d65007  VARCHAR(10)  NULL,fbi7  VARCHAR(10)  NULL,ademco7  VARCHAR(10)  NULL,silent7  VARCHAR(10)  NULL,surgard8  VARCHAR(10)  NULL,sia8  VARCHAR(10)  NULL,d65008  VARCHAR(10)  NULL,fbi8  VARCHAR(10)  NULL,ademco8  VARCHAR(10)  NULL,estado1  VARCHAR(10)  NULL,mensaje1  text  NULL,estado2  VARCHAR(10)  NULL,mensaje2  text  NULL,estado3  VARCHAR(10)  NULL,mensaje3  text  NULL,estado4  VARCHAR(10)  NULL,mensaje4  text  NULL,estado5  VARCHAR(10)  NULL,mensaje5  text  NULL,estado6  VARCHAR(10)  NULL,mensaje6 text  NULL,estado7  VARCHAR(10)  NULL,mensaje7  text  NULL,estado8  VARCHAR(10)  NULL,mensaje8 text  NULL,conectar1  VARCHAR(10)  NULL,conectar2  VARCHAR(10)  NULL,conectar3  VARCHAR(10)  NULL,conectar4 VARCHAR(10)  NULL,conectar5  VARCHAR(10)  NULL,conectar6  VARCHAR(10)  NULL,conectar7  VARCHAR(10)  NULL,conectar8  VARCHAR(10)  NULL,silent8  VARCHAR(10)  NULL)")
                    ' fecha and tiempo are varchar(20), so they are stored exactly as written and
                    ' are not validated as dates or times.
                    db_conn.Execute("CREATE TABLE If Not exists registro (serie  VARCHAR(255)  NULL,fecha  VARCHAR(20)  NULL,tiempo  VARCHAR(20)  NULL,intervalo  VARCHAR(255)  NULL,empresa  VARCHAR(255)  NULL,estado  VARCHAR(255)  NULL,id serial,esclavo  VARCHAR(20)  NULL,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                    ' id_cli and id_part are longtext, with a very large capacity, whereas the
                    ' account and partition numbers themselves are limited to varchar(20).
                    db_conn.Execute("CREATE TABLE If Not exists zonas (zona  VARCHAR(20)  NULL,descripcion  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(20)  NULL,num_part  VARCHAR(20)  NULL,url_cam varchar(300) null,url_user varchar(100) null,url_pass varchar(100) null,id serial,id_cli longtext,id_part longtext,nom_cuenta  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,inactiva  VARCHAR(45)  NULL,particion  VARCHAR(255)  NULL)")
                    ' fecha_fer is varchar(20), so holiday dates compare as strings. For example,
                    ' a string comparison puts '10/01' before '9/01' because '1' sorts before '9'.
                    db_conn.Execute("CREATE TABLE If Not exists feriado (fecha  VARCHAR(20)  NULL,fecha_fer  VARCHAR(20)  NULL,activo  VARCHAR(20)  NULL,motivo  VARCHAR(255)  NULL,estacion VARCHAR(255)  NULL,id serial,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' Each row carries up to eight images inline as LONGBLOB columns, paired by
                    ' number with nombre1 to nombre8. Reading a row with SELECT * pulls all eight
                    ' blobs over the connection.
                    db_conn.Execute("create table imagenes (cuenta_mst  varchar(20)  null,nom_cuenta  varchar(255)  null,nombre1  varchar(255)  null,nombre2  varchar(255)  null,nombre3  varchar(255)  null,nombre4  varchar(255)  null,nombre5  varchar(255)  null,nombre6  varchar(255)  null,nombre7  varchar(255)  null,nombre8  varchar(255)  null,id serial,id_cli longtext,ubicacion1  LONGBLOB,ubicacion2  LONGBLOB,ubicacion3  LONGBLOB,ubicacion4  LONGBLOB,ubicacion5  LONGBLOB,ubicacion6  LONGBLOB,ubicacion7  LONGBLOB,ubicacion8  LONGBLOB)")
                    ' logo is varchar(255) here, while empresas.logo is longblob. This table keeps
                    ' a logo as text, and empresas keeps it as bytes.
                    db_conn.Execute("create table If Not exists empresa (mision  text  null,vision  text  null,titulo_emp  varchar(255)  null,cuerpo_emp text  null,descrip_im1  varchar(1000)  null,descrip_im2  varchar(1000)  null,descrip_im3  varchar(1000)  null,descrip_im4  varchar(1000)  null,descrip_im5  varchar(1000)  null,correo  varchar(255)  null,url  varchar(255)  null,telefonos  varchar(255)  null,id serial,nombre1  varchar(255)  null,nombre2  varchar(255)  null,nombre3  varchar(255)  null,nombre4  varchar(255)  null,nombre5  varchar(255)  null,nomb_logo  varchar(255)  null,logo varchar(255)  null,descrip_tit_im1 varchar(255)  null,descrip_tit_im2 varchar(255)  null,descrip_tit_im3 varchar(255)  null,descrip_tit_im4 varchar(255)  null,descrip_tit_im5 varchar(255)  null)")
                    ' The serial column is named indice here, not id. fecha_ini and fecha_fin are
                    ' varchar(20) text.
                    db_conn.Execute("CREATE TABLE If Not exists recordatorio (cuenta_mst  VARCHAR(20)  NULL,nom_cuenta  VARCHAR(255)  NULL,fecha_ini  VARCHAR(20)  NULL,indice  serial,id_cli longtext,fecha_fin  VARCHAR(20)  NULL,mensaje  TEXT  NULL)")
                    ' file_ubic is text and the row has no blob column, so unlike imagenes this
                    ' table stores a location string rather than image data.
                    db_conn.Execute("CREATE TABLE If Not exists image_list (cuenta_mst  VARCHAR(10)  NULL,nom_cuenta  VARCHAR(255)  NULL,num_part  VARCHAR(10)  NULL,particion  varchar(255) null,fecha  VARCHAR(25) NULL,hora  VARCHAR(25) NULL,file_ubic text NULL,zona  VARCHAR(25) NULL,id serial,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp3  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                    ' text(n) sets a minimum capacity, not a limit. The server picks a text type
                    ' large enough for n characters.
                    db_conn.Execute("CREATE TABLE If Not exists log_servicio (id serial,detalle  VARCHAR(255)  NULL,Error  text(1000)  NULL,temp1  text(255)  NULL)")
                    ' receiber_serial, receiber_ip, receiber_gprs and receiber_internet share the
                    ' same four columns. Only the table name differs, so one query shape serves
                    ' all four.
                    db_conn.Execute("CREATE TABLE If Not exists receiber_serial (id serial,tipo  VARCHAR(255)  NULL,canal  VARCHAR(100)  NULL,trama  text(1000)  NULL)")
                    db_conn.Execute("CREATE TABLE If Not exists receiber_ip (id serial,tipo  VARCHAR(255)  NULL,canal  VARCHAR(100)  NULL,trama  text(1000)  NULL)")
                    db_conn.Execute("CREATE TABLE If Not exists receiber_gprs (id serial,tipo  VARCHAR(255)  NULL,canal  VARCHAR(100)  NULL,trama  text(1000)  NULL)")
                    db_conn.Execute("CREATE TABLE If Not exists receiber_internet (id serial,tipo  VARCHAR(255)  NULL,canal  VARCHAR(100)  NULL,trama  text(1000)  NULL)")
                    ' administracion gets no seed row and starts empty.
                    db_conn.Execute("CREATE TABLE If Not exists administracion (id serial,correo  VARCHAR(255)  NULL,telegram  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,sms  VARCHAR(255)  NULL)")
                    ' intervalo and fecha are both varchar(20) text here, so neither is checked as
                    ' a number or a date by the server.
                    db_conn.Execute("CREATE TABLE If Not exists backup (id serial,intervalo  VARCHAR(20)  NULL,ubicacion_inst  VARCHAR(255)  NULL,ubicacion_back  VARCHAR(255)  NULL,fecha  VARCHAR(20)  NULL,temp1  VARCHAR(255)  NULL)")
                    ' camaraIP is the only table here whose name contains capital letters. Whether
                    ' MySQL matches table names case-sensitively depends on the server's
                    ' lower_case_table_names setting and file system, so queries that spell it
                    ' exactly camaraIP match under every setting.
                    db_conn.Execute("CREATE TABLE If Not exists camaraIP (cuenta_mst  VARCHAR(20)  NULL,nom_cuenta  VARCHAR(255)  NULL,direccion_IP  VARCHAR(255)  NULL,chrome  VARCHAR(255)  NULL,usuario  VARCHAR(100)  NULL,password  VARCHAR(100)  NULL,grabador  VARCHAR(10)  NULL,id serial,id_cli longtext,area  VARCHAR(255)  NULL,zona  VARCHAR(20)  NULL,temp1  VARCHAR(255)  NULL,vlc_player VARCHAR(10)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' zona is varchar(10) here but varchar(20) in camaraIP. The flag columns
                    ' chrome, vlc_player, grabador, open and mostrar are all varchar(10) text.
                    db_conn.Execute("create table if not exists pop_up_cam (cuenta_mst varchar(25) null, direccion_ip varchar(255) null, chrome varchar(10) null,vlc_player varchar(10) null, id serial, usuario varchar(100) null, password varchar(100) null, grabador varchar(10) null,area varchar(255) null, zona varchar(10) null, open varchar(10) null,mostrar varchar(10) null)")
                    ' nivel is INT, while every other non-key column is varchar, so it is the only
                    ' column in accesso_php that compares numerically.
                    db_conn.Execute("CREATE TABLE If Not exists accesso_php (cuenta  VARCHAR(20)  NULL,nombres  VARCHAR(255)  NULL,apellidos  VARCHAR(255)  NULL,empresa  VARCHAR(255)  NULL,cargo  VARCHAR(255)  NULL,correo  VARCHAR(255)  NULL,usuario  VARCHAR(255)  NULL,clave  VARCHAR(255)  NULL,telefono1  VARCHAR(255)  NULL,telefono2  VARCHAR(255)  NULL,mensaje  VARCHAR(500)  NULL,nivel INT NULL,id  serial,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' The web manager row uses account '0000', the same number as the receiver
                    ' account seeded in cliente. nivel is given as the text '1' for an INT column,
                    ' which the server converts.
                    db_conn.Execute("insert into accesso_php (cuenta,nombres,apellidos,empresa,cargo,correo,usuario,clave,telefono1,telefono2,mensaje,nivel) values ('0000','Sistema de Monitoreo','Tellatra','Tellatra','Manager','admin@monitoring.example','Tellatra','<WEB_ADMIN_PASSWORD>','593200000000','593200000000','Acceso Manager Web al sistema de Monitoreo Tellatra','1')")
                    ' clave here is varchar(20), so longer keys for panel users do not fit.
                    db_conn.Execute("CREATE TABLE if not exists usuarios (usr  VARCHAR(20)  NULL,nombre  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(20)  NULL,num_part  VARCHAR(20)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,direccion  VARCHAR(1000)  NULL,id serial,id_cli longtext,id_part longtext,telefono1  VARCHAR(255)  NULL,telefono2  VARCHAR(255)  NULL,clave  VARCHAR(20)  NULL,titulo1  VARCHAR(255)  NULL,titulo2  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,cargo  VARCHAR(255)  NULL)")
                    ' prioridad is the only int column. The other flag columns in tabla are
                    ' varchar.
                    db_conn.Execute("CREATE TABLE if not exists tabla (tabla  VARCHAR(20)  NULL,nombre  VARCHAR(255)  NULL,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(255)  NULL,prioridad  int  NULL,id serial,id_tbl longtext,tipo  VARCHAR(255)  NULL,autotest  VARCHAR(20)  NULL,entrada  VARCHAR(20)  NULL,salida  VARCHAR(20)  NULL,nin_tra  VARCHAR(20)  NULL,no_busca_zona varchar(45) null,procedimiento text null,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,correo VARCHAR(20)  NULL)")
                    ' The five seed rows below go into tablas. tabla is varchar(20), so '10' and
                    ' '11' are compared as strings.
                    db_conn.Execute("CREATE TABLE if not exists tablas (tabla  VARCHAR(20)  NULL,nombre  VARCHAR(255)  NULL,estacion VARCHAR(255)  NULL,id serial,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,correo VARCHAR(255)  NULL)")
                    ' fecha is varchar(255) text while hora is TIME. A value such as '08:30'
                    ' inserted into hora is stored as 08:30:00, whereas fecha keeps whatever
                    ' string it was given.
                    db_conn.Execute("CREATE TABLE if not exists apertura (cuenta_mst  VARCHAR(20)  NULL,num_part  VARCHAR(20)  NULL,apertura  VARCHAR(255)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,id serial,cuenta  VARCHAR(20)  NULL,fecha  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,hora  TIME  NULL)")
                    ' Unlike apertura, aperturas has no hora column and stores turno as
                    ' varchar(255).
                    db_conn.Execute("CREATE TABLE if not exists aperturas (nombre_ap  VARCHAR(255)  NULL,agencia_ap  VARCHAR(255)  NULL,turno  VARCHAR(255)  NULL,id serial,fecha  VARCHAR(20)  NULL,cuenta_mst  VARCHAR(20)  NULL,rep_cod  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' Holds one varchar(255) column per weekday, lunes through domingo, plus three
                    ' turn columns. None of them uses a date or time type.
                    db_conn.Execute("CREATE TABLE if not exists apr_crt (agencia_ctr  VARCHAR(255)  NULL,hora  VARCHAR(20)  NULL,primer_turno  VARCHAR(255)  NULL,segundo_turno  VARCHAR(255)  NULL,tercer_turno  VARCHAR(255)  NULL,lunes  VARCHAR(255)  NULL,id serial,martes  VARCHAR(255)  NULL,miercoles  VARCHAR(255)  NULL,jueves  VARCHAR(255)  NULL,viernes  VARCHAR(255)  NULL,sabado  VARCHAR(255)  NULL,domingo  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,cuenta_mst VARCHAR(255)  NULL)")
                    ' hor_ini and intervalo are varchar(20) here, while the column of the same
                    ' name in particiones is TIME. An intervalo value is therefore stored as text
                    ' in one table and as a time in the other.
                    db_conn.Execute("CREATE TABLE if not exists autotest (cuenta_mst  VARCHAR(20)  NULL,hor_ini  VARCHAR(20)  NULL,intervalo  VARCHAR(20)  NULL,id serial,id_cli longtext,id_part longtext,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,fecha  VARCHAR(20)  NULL,num_part  VARCHAR(20)  NULL,sincronico  VARCHAR(10)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' No seed row is written for tecnicos, so the table starts empty.
                    db_conn.Execute("CREATE TABLE if not exists tecnicos (nombre  VARCHAR(255)  NULL,telefono    VARCHAR(255)  NULL,telegram   VARCHAR(255)  NULL,whatsapp   VARCHAR(255)  NULL,correo    VARCHAR(255)  NULL,id serial,estacion  VARCHAR(255)  NULL,empresa  VARCHAR(255)  NULL,user_tech varchar(100) null,pass_tech varchar(100) null,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' Mirrors apertura: fecha is varchar(255) and hora is TIME. cierre takes the
                    ' place of apertura, and there is no cuenta column.
                    db_conn.Execute("CREATE TABLE if not exists cierre (cuenta_mst  VARCHAR(20)  NULL,num_part  VARCHAR(20)  NULL,cierre  VARCHAR(255)  NULL,nom_cuenta  VARCHAR(255)  NULL,fecha    VARCHAR(255)  NULL,id serial,particion  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,hora  TIME  NULL)")
                    ' Holds three numbered slots for each of three groups of phone numbers, all
                    ' varchar(255).
                    db_conn.Execute("CREATE TABLE if not exists ciudad (nombre  VARCHAR(255)  NULL,estacion VARCHAR(255)  NULL,id serial,telef_pol1  VARCHAR(255)  NULL,telef_pol2  VARCHAR(255)  NULL,telef_pol3  VARCHAR(255)  NULL,telef_bomb1  VARCHAR(255)  NULL,telef_bomb2  VARCHAR(255)  NULL,telef_bomb3  VARCHAR(255)  NULL,telef_hosp1  VARCHAR(255)  NULL,telef_hosp2  VARCHAR(255)  NULL,telef_hosp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' Only id is unique. Nothing stops two cliente rows from having the same
                    ' cuenta, so inserting another '0000' row would succeed and duplicate the
                    ' seeded receiver account.
                    db_conn.Execute("CREATE TABLE if not exists cliente (nombre  VARCHAR(255)  NULL,cuenta  VARCHAR(20)  NULL,direccion  VARCHAR(255)  NULL,ciudad  VARCHAR(255)  NULL,correo  VARCHAR(255)  NULL,nota  TEXT  NULL,grupo  VARCHAR(255)  NULL,clave_gen  VARCHAR(255)  NULL,estacion  VARCHAR(255)  NULL,maps_google varchar(255) null,ini_monitoreo varchar(20) null,ruc varchar(20) null,cid varchar(20) null,cent_cost varchar(20) null,num_id varchar(20) null,id serial,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp3  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                    ' fecha and hora are varchar(20) text, not DATE and TIME.
                    db_conn.Execute("CREATE TABLE if not exists seguimiento (cuenta_mst  VARCHAR(20)  NULL,fecha  VARCHAR(20)  NULL,hora  VARCHAR(20)  NULL,detalle  VARCHAR(1000)  NULL,operador  VARCHAR(255) NULL,id serial,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp3  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                    ' Four modem slots each carry puerto, num_bits, pariedad, velocidad, bits and
                    ' pin_cod. There are six estado and six mensaje columns, so status slots are
                    ' not paired one to one with port slots.
                    db_conn.Execute("CREATE TABLE if not exists sms_conf (empresa  VARCHAR(255)  NULL,id serial,puerto1  VARCHAR(20)  NULL,num_bits1  VARCHAR(20)  NULL,pariedad1  VARCHAR(20)  NULL,velocidad1  VARCHAR(20)  NULL,bits1  VARCHAR(20)  NULL,pin_cod1  VARCHAR(20)  NULL,puerto2  VARCHAR(20)  NULL,num_bits2  VARCHAR(20)  NULL,pariedad2  VARCHAR(20)  NULL,velocidad2  VARCHAR(20)  NULL,bits2  VARCHAR(20)  NULL,pin_cod2  VARCHAR(20)  NULL,puerto3  VARCHAR(20)  NULL,num_bits3  VARCHAR(20)  NULL,pariedad3  VARCHAR(20)  NULL,velocidad3  VARCHAR(20)  NULL,bits3  VARCHAR(20)  NULL,pin_cod3  VARCHAR(20)  NULL,puerto4  VARCHAR(20)  NULL,num_bits4  VARCHAR(20)  NULL,pariedad4  VARCHAR(20)  NULL,velocidad4  VARCHAR(20)  NULL,bits4  VARCHAR(20)  NULL,pin_cod4  VARCHAR(20)  NULL,estado1  VARCHAR (255)  NULL,estado2  VARCHAR (255)  NULL,estado3  VARCHAR (255)  NULL,estado4  VARCHAR (255)  NULL,estado5  VARCHAR (255)  NULL,estado6  VARCHAR (255)  NULL,mensaje1  VARCHAR (255)  NULL,mensaje2  VARCHAR (255)  NULL,mensaje3  VARCHAR (255)  NULL,mensaje4  VARCHAR (255)  NULL,mensaje5  VARCHAR (255)  NULL,mensaje6  VARCHAR (255)  NULL,script1  VARCHAR(255)  NULL,script2  VARCHAR(255)  NULL,script3  VARCHAR(255)  NULL,script1_1  VARCHAR(255)  NULL,script2_1  VARCHAR(255)  NULL,script3_1  VARCHAR(255)  NULL,temp1  VARCHAR (255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' Eight server URL columns (url_svr and url_svr1 through url_svr7) sit beside
                    ' url_svr_api. token_whats is varchar(305), wider than the other varchar
                    ' columns in this table.
                    db_conn.Execute("CREATE TABLE if not exists whats_cfg (empresa  VARCHAR(255)  NULL,id serial,nombre  VARCHAR(255)  NULL,telefono  VARCHAR(255)  NULL,id_whats VARCHAR(255)  NULL,client_id_whats VARCHAR(255)  NULL,client_secret_whats VARCHAR(255)  NULL,password  VARCHAR(255)  NULL,estado  VARCHAR(255)  NULL,verifica  VARCHAR(25)  NULL,url_cam  VARCHAR(155)  NULL,url_svr  VARCHAR(255)  NULL,url_svr1  VARCHAR(255)  NULL,url_svr2  VARCHAR(255)  NULL,url_svr3  VARCHAR(255)  NULL,url_svr4  VARCHAR(255)  NULL,url_svr5  VARCHAR(255)  NULL,url_svr6  VARCHAR(255)  NULL,url_svr7  VARCHAR(255)  NULL,url_svr_api  VARCHAR(255)  NULL,token_whats  VARCHAR(305)  NULL,mensaje  text  NULL,temp1  VARCHAR (255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' whats_msj has url_cam, which the sms_msj tables lack, and its descripcion is
                    ' varchar(255) where theirs is text.
                    db_conn.Execute("CREATE TABLE if not exists whats_msj (cuenta  VARCHAR(20)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,fecha  VARCHAR(20)  NULL,hora  VARCHAR(20)  NULL,url  VARCHAR(500)  NULL,id  serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(255)  NULL,num_part  VARCHAR(20)  NULL,empresa  VARCHAR(255)  NULL,url_cam VARCHAR(155) null,num_sms1  VARCHAR(255)  NULL)")
                    ' sms_msj_1 through sms_msj_6 share one column set. Their descripcion is text,
                    ' so a long description is not cut at 255 characters as it is in whats_msj.
                    db_conn.Execute("CREATE TABLE if not exists sms_msj_1 (cuenta  VARCHAR(20)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,fecha  VARCHAR(20)  NULL,url  VARCHAR(500)  NULL,hora  VARCHAR(20)  NULL,id  serial,codigo  VARCHAR(255)  NULL,descripcion  text  NULL,num_part  VARCHAR(20)  NULL,empresa  VARCHAR(255)  NULL,num_sms1  VARCHAR(255)  NULL)")
                    db_conn.Execute("CREATE TABLE if not exists sms_msj_2 (cuenta  VARCHAR(20)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,fecha  VARCHAR(20)  NULL,url  VARCHAR(500)  NULL,hora  VARCHAR(20)  NULL,id  serial,codigo  VARCHAR(255)  NULL,descripcion  text  NULL,num_part  VARCHAR(20)  NULL,empresa  VARCHAR(255)  NULL,num_sms1  VARCHAR(255)  NULL)")
                    ' sms_msj_3 lists url before fecha, while sms_msj_1, 2, 4, 5 and 6 list fecha
                    ' before url. Inserts into these tables must name their columns.
                    db_conn.Execute("CREATE TABLE if not exists sms_msj_3 (cuenta  VARCHAR(20)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,url  VARCHAR(500)  NULL,fecha  VARCHAR(20)  NULL,hora  VARCHAR(20)  NULL,id  serial,codigo  VARCHAR(255)  NULL,descripcion  text  NULL,num_part  VARCHAR(20)  NULL,empresa  VARCHAR(255)  NULL,num_sms1  VARCHAR(255)  NULL)")
                    db_conn.Execute("CREATE TABLE if not exists sms_msj_4 (cuenta  VARCHAR(20)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,fecha  VARCHAR(20)  NULL,url  VARCHAR(500)  NULL,hora  VARCHAR(20)  NULL,id  serial,codigo  VARCHAR(255)  NULL,descripcion  text  NULL,num_part  VARCHAR(20)  NULL,empresa  VARCHAR(255)  NULL,num_sms1  VARCHAR(255)  NULL)")
                    db_conn.Execute("CREATE TABLE if not exists sms_msj_5 (cuenta  VARCHAR(20)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,fecha  VARCHAR(20)  NULL,url  VARCHAR(500)  NULL,hora  VARCHAR(20)  NULL,id  serial,codigo  VARCHAR(255)  NULL,descripcion  text  NULL,num_part  VARCHAR(20)  NULL,empresa  VARCHAR(255)  NULL,num_sms1  VARCHAR(255)  NULL)")
                    db_conn.Execute("CREATE TABLE if not exists sms_msj_6 (cuenta  VARCHAR(20)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,fecha  VARCHAR(20)  NULL,url  VARCHAR(500)  NULL,hora  VARCHAR(20)  NULL,id  serial,codigo  VARCHAR(255)  NULL,descripcion  text  NULL,num_part  VARCHAR(20)  NULL,empresa  VARCHAR(255)  NULL,num_sms1  VARCHAR(255)  NULL)")
                    ' The history tables use DATE and TIME for fecha and hora, unlike the varchar
                    ' columns of the message tables. MySQL validates and sorts these as real dates
                    ' and times.
                    db_conn.Execute("CREATE TABLE if not exists whats_msj_hst (fecha  DATE  NULL,hora  TIME  NULL,mensaje  VARCHAR(500)  NULL,temp1  VARCHAR(255)  NULL,id  serial,temp2  VARCHAR(255)  NULL)")
                    ' Adds a modem column ahead of fecha; otherwise it has the same shape as
                    ' whats_msj_hst.
                    db_conn.Execute("CREATE TABLE if not exists sms_msj_hst (modem  VARCHAR(255)  NULL,fecha  DATE  NULL,hora  TIME  NULL,mensaje  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,id  serial,temp2  VARCHAR(255)  NULL)")
                    ' mensaje is varchar(255) here and in sms_msj_hst, while whats_msj_hst allows
                    ' 500 characters.
                    db_conn.Execute("CREATE TABLE if not exists correos_hst (fecha  DATE  NULL,hora  TIME  NULL,mensaje  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,id  serial,temp2  VARCHAR(255)  NULL)")
                    ' fecha and hora are varchar(20) text, unlike the DATE and TIME of the history
                    ' tables just above.
                    db_conn.Execute("CREATE TABLE if not exists deshabilitada (fecha  VARCHAR(20)  NULL,hora  VARCHAR(20)  NULL,cuenta_mst  VARCHAR(20)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,num_part  VARCHAR(20)  NULL,cuenta  VARCHAR(20)  NULL,opr  VARCHAR(255)  NULL,estacion VARCHAR(255)  NULL,id serial,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' grupos has a serial id, while grupos1 stores id_grupo as varchar(255).
                    ' Wherever the two are matched, text is compared with a number.
                    db_conn.Execute("CREATE TABLE if not exists grupos (nombre  VARCHAR(255)  NULL,descripcion  VARCHAR(255)  NULL,estacion VARCHAR(255)  NULL,id serial,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' Nothing makes the pair id_grupo and cuenta_mst unique, so the same pair can
                    ' be inserted more than once.
                    db_conn.Execute("CREATE TABLE if not exists grupos1 (id_grupo  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(20)  NULL,id serial,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' Each weekday has two opening and two closing columns, for example lun_ap1,
                    ' lun_ap2, lun_ci1 and lun_ci2, plus a set of ret_ columns. ret_cie_jue,
                    ' ret_ing_jue and ret_sal_jue are varchar(255), while the matching columns for
                    ' the other days are varchar(20).
                    db_conn.Execute("CREATE TABLE if not exists horario (cuenta_mst  VARCHAR(20)  NULL,apertura  VARCHAR(255)  NULL,cierre  VARCHAR(20)  NULL,activo1  VARCHAR(20)  NULL,activo2  VARCHAR(20)  NULL,num_part  VARCHAR(20)  NULL,particion  VARCHAR(255)  NULL,nom_cuenta  VARCHAR(255)  NULL,id serial,id_cli longtext,id_part longtext,lun_ap1  VARCHAR(20)  NULL,lun_ap2  VARCHAR(20)  NULL,lun_ci1  VARCHAR(20)  NULL,lun_ci2  VARCHAR(20)  NULL,mar_ap1  VARCHAR(20)  NULL,mar_ap2  VARCHAR(20)  NULL,mar_ci1  VARCHAR(20)  NULL,mar_ci2  VARCHAR(20)  NULL,mie_ap1  VARCHAR(20)  NULL,mie_ap2  VARCHAR(20)  NULL,mie_ci1  VARCHAR(20)  NULL,mie_ci2  VARCHAR(20)  NULL,jue_ap1  VARCHAR(20)  NULL,jue_ap2  VARCHAR(20)  NULL,jue_ci1  VARCHAR(20)  NULL,jue_ci2  VARCHAR(20)  NULL,vie_ap1  VARCHAR(20)  NULL,vie_ap2  VARCHAR(20)  NULL,vie_ci1  VARCHAR(20)  NULL,vie_ci2  VARCHAR(20)  NULL,sab_ap1  VARCHAR(20)  NULL,sab_ap2  VARCHAR(20)  NULL,sab_ci1  VARCHAR(20)  NULL,sab_ci2  VARCHAR(20)  NULL,dom_ap1  VARCHAR(20)  NULL,dom_ap2  VARCHAR(20)  NULL,dom_ci1  VARCHAR(20)  NULL,dom_ci2  VARCHAR(20)  NULL,ret_ape_lun  VARCHAR(20)  NULL,ret_ape_mar  VARCHAR(20)  NULL, ret_ape_mie  VARCHAR(20)  NULL,ret_ape_jue  VARCHAR(20)  NULL,ret_ape_vie  VARCHAR(20)  NULL,ret_ape_sab  VARCHAR(20)  NULL,ret_ape_dom  VARCHAR(20)  NULL,temp1  VARCHAR(255)  NULL, ret_cie_lun  VARCHAR(20)  NULL, ret_cie_mar  VARCHAR(20)  NULL, ret_cie_mie  VARCHAR(20)  NULL,ret_cie_jue  VARCHAR(255)  NULL, ret_cie_vie  VARCHAR(20)  NULL, ret_cie_sab  VARCHAR(20)  NULL, ret_cie_dom  VARCHAR(20)  NULL,ret_cie_activo  VARCHAR(20)  NULL,temp2  VARCHAR(255)  NULL,ret_ing_lun  VARCHAR(20)  NULL, ret_ing_mar  VARCHAR(20)  NULL, ret_ing_mie  VARCHAR(20)  NULL,ret_ing_jue  VARCHAR(255)  NULL, ret_ing_vie  VARCHAR(20)  NULL, ret_ing_sab  VARCHAR(20)  NULL, ret_ing_dom  VARCHAR(20)  NULL,ret_sal_lun  VARCHAR(20)  NULL, ret_sal_mar  VARCHAR(20)  NULL, ret_sal_mie  VARCHAR(20)  NULL,ret_sal_jue  VARCHAR(255)  NULL, ret_sal_vie  VARCHAR(20)  NULL, ret_sal_sab  VARCHAR(20)  NULL, ret_sal_dom  VARCHAR(20)  NULL)")
                    ' no_abre stores fecha and hora as varchar(20) text.
                    db_conn.Execute("CREATE TABLE if not exists no_abre (agencia_f  VARCHAR(255)  NULL,fecha  VARCHAR(20)  NULL,hora  VARCHAR(20)  NULL,id serial,turno  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(20)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' correos adds url_cam and mail to the sms_msj column set, places its serial
                    ' id after empresa, and keeps descripcion at varchar(255).
                    db_conn.Execute("CREATE TABLE if not exists correos (cuenta  VARCHAR(20)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,fecha  VARCHAR(20)  NULL,url  VARCHAR(500)  NULL,hora  VARCHAR(20)  NULL,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(255)  NULL,num_part  VARCHAR(20)  NULL,empresa  VARCHAR(255)  NULL,id  serial,url_cam VARCHAR(255)  NULL,mail  VARCHAR(255)  NULL)")
                    ' nivel is int(10). In MySQL the 10 is only a display width and does not limit
                    ' the range of values.
                    db_conn.Execute("CREATE TABLE if not exists notify (cuenta_mst  VARCHAR(255)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(255)  NULL,url  VARCHAR(500)  NULL,num_part  VARCHAR(255)  NULL,fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,nivel  int(10)  NULL,id  serial,temp1  VARCHAR(255)  NULL)")
                    ' notify_conf, notify_group_conf and notify_tag_gprs_conf each pair with a
                    ' _tipo table, keyed by cuenta_mst, grupo and tag respectively. None of the
                    ' pairs is joined by a declared key.
                    db_conn.Execute("CREATE TABLE if not exists notify_conf (cuenta_mst  VARCHAR(255)  NULL,id  serial,nivel  int  NULL,referencia  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp1 VARCHAR(255)  NULL)")
                    ' id_nivel is varchar(100), while nivel in notify_conf is int. Wherever the
                    ' two are matched, text is compared with a number.
                    db_conn.Execute("CREATE TABLE if not exists notify_tipo (cuenta_mst  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_nivel VARCHAR(100)  NULL)")
                    db_conn.Execute("CREATE TABLE if not exists notify_group_conf (grupo  VARCHAR(255)  NULL,id  serial,nivel  int  NULL,referencia  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp1 VARCHAR(255)  NULL)")
                    db_conn.Execute("CREATE TABLE if not exists notify_group_tipo (grupo  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_nivel VARCHAR(100)  NULL)")
                    ' Unlike notify_conf and notify_group_conf, this variant keeps a cuenta column
                    ' beside tag.
                    db_conn.Execute("CREATE TABLE if not exists notify_tag_gprs_conf (tag  VARCHAR(255)  NULL,cuenta  VARCHAR(255)  NULL,referencia  VARCHAR(255)  NULL,id  serial,nivel  int  NULL,temp2  VARCHAR(255)  NULL,temp1 VARCHAR(255)  NULL)")
                    db_conn.Execute("CREATE TABLE if not exists notify_tag_gprs_tipo (tag  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_nivel VARCHAR(100)  NULL)")
                    ' The sms, whats and correos channels each get the same six-table layout: a
                    ' _conf and a _tipo table per account, per group and per tag_gprs.
                    db_conn.Execute("CREATE TABLE if not exists sms_msj_conf (cuenta  VARCHAR(255)  NULL,referencia  VARCHAR(255)  NULL,id  serial,puerto  VARCHAR(255)  NULL,num_sms VARCHAR(255)  NULL)")
                    ' Of the three WhatsApp conf tables, only this one has send_telegram and
                    ' send_whatsapp columns, and its cuenta is varchar(10) rather than 255.
                    db_conn.Execute("CREATE TABLE if not exists whats_msj_conf (cuenta  VARCHAR(10)  NULL,referencia  VARCHAR(255)  NULL,send_telegram  VARCHAR(10)  NULL,send_whatsapp  VARCHAR(10)  NULL,id  serial,num_sms VARCHAR(45)  NULL)")
                    ' web_conf and web_tipo both key their rows by the text columns cuenta_mst and
                    ' id_usr.
                    db_conn.Execute("CREATE TABLE if not exists web_conf (cuenta_mst  VARCHAR(255)  NULL,id  serial,id_usr  VARCHAR(255)  NULL,nom_cuenta VARCHAR(255)  NULL)")
                    db_conn.Execute("CREATE TABLE if not exists web_tipo(cuenta_mst  VARCHAR(255)  NULL,id  serial,id_usr  VARCHAR(255)  NULL,tipo VARCHAR(255)  NULL)")
                    db_conn.Execute("CREATE TABLE if not exists sms_msj_tipo (cuenta  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_sms VARCHAR(100)  NULL)")
                    db_conn.Execute("CREATE TABLE if not exists whats_msj_tipo (cuenta  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_sms VARCHAR(100)  NULL)")
                    ' For SMS, the group and tag_gprs conf tables carry send_telegram and
                    ' send_whatsapp while sms_msj_conf does not. This is the reverse of the
                    ' WhatsApp conf tables.
                    db_conn.Execute("CREATE TABLE if not exists sms_msj_group_conf (grupo  VARCHAR(255)  NULL,referencia  VARCHAR(255)  NULL,send_telegram  VARCHAR(10)  NULL,send_whatsapp  VARCHAR(10)  NULL,id  serial,puerto  VARCHAR(255)  NULL,num_sms VARCHAR(255)  NULL)")
                    db_conn.Execute("CREATE TABLE if not exists sms_msj_group_tipo (grupo  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_sms VARCHAR(100)  NULL)")
                    ' cuenta is varchar(20) here but varchar(255) in whats_msj_tag_gprs_conf and
                    ' correos_tag_gprs_conf.
                    db_conn.Execute("CREATE TABLE if not exists sms_msj_tag_gprs_conf (tag  VARCHAR(255)  NULL,cuenta  VARCHAR(20)  NULL,referencia  VARCHAR(255)  NULL,send_telegram  VARCHAR(10)  NULL,send_whatsapp  VARCHAR(10)  NULL,id  serial,puerto  VARCHAR(255)  NULL,num_sms VARCHAR(255)  NULL)")
                    db_conn.Execute("CREATE TABLE if not exists sms_msj_tag_gprs_tipo (tag  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_sms VARCHAR(100)  NULL)")
                    db_conn.Execute("CREATE TABLE if not exists whats_msj_group_conf (grupo  VARCHAR(255)  NULL,referencia  VARCHAR(255)  NULL,id  serial,puerto  VARCHAR(255)  NULL,num_sms VARCHAR(255)  NULL)")
                    db_conn.Execute("CREATE TABLE if not exists whats_msj_group_tipo (grupo  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_sms VARCHAR(100)  NULL)")
                    db_conn.Execute("CREATE TABLE if not exists whats_msj_tag_gprs_conf (tag  VARCHAR(255)  NULL,referencia  VARCHAR(255)  NULL,cuenta  VARCHAR(255)  NULL,id  serial,puerto  VARCHAR(255)  NULL,num_sms VARCHAR(255)  NULL)")
                    db_conn.Execute("CREATE TABLE if not exists whats_msj_tag_gprs_tipo (tag  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_sms VARCHAR(100)  NULL)")
                    ' The mail tables store addresses in mail and use id_mail in their _tipo
                    ' tables, where the sms and whats tables use id_sms.
                    db_conn.Execute("CREATE TABLE if not exists correos_conf (cuenta  VARCHAR(255)  NULL,referencia  VARCHAR(255)  NULL,id  serial,mail  VARCHAR(255)  NULL)")
                    db_conn.Execute("CREATE TABLE if not exists correos_tipo (cuenta  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_mail varchar(100) null)")
                    db_conn.Execute("CREATE TABLE if not exists correos_group_conf (grupo  VARCHAR(255)  NULL,referencia  VARCHAR(255)  NULL,id  serial,mail  VARCHAR(255)  NULL)")
                    db_conn.Execute("CREATE TABLE if not exists correos_group_tipo (grupo  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_mail varchar(100) null)")
                    db_conn.Execute("CREATE TABLE if not exists correos_tag_gprs_conf (tag  VARCHAR(255)  NULL,referencia  VARCHAR(255)  NULL,cuenta  VARCHAR(255)  NULL,id  serial,mail  VARCHAR(255)  NULL)")
                    db_conn.Execute("CREATE TABLE if not exists correos_tag_gprs_tipo (tag  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id  serial,id_mail varchar(100) null)")
                    ' puerto and ssl_1 are both varchar(255), so the port and the SSL setting are
                    ' stored and read back as text.
                    db_conn.Execute("CREATE TABLE if not exists smtp (server  VARCHAR(255)  NULL,puerto  VARCHAR(255)  NULL,usuario  VARCHAR(255)  NULL,clave  VARCHAR(255)  NULL,id serial,correo  VARCHAR(255)  NULL,empresa  VARCHAR(255)  NULL,mensaje  VARCHAR(1000)  NULL,server_url  VARCHAR(150)  NULL,ssl_1  VARCHAR(255)  NULL,estado  VARCHAR(255)  NULL,mensaje1  VARCHAR(255)  NULL,temp1  VARCHAR (255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' tag_gprs has a tag column of the same name and width as the tag column in
                    ' the *_tag_gprs_conf and *_tag_gprs_tipo tables.
                    db_conn.Execute("CREATE TABLE if not exists tag_gprs (nombre  VARCHAR(255)  NULL,correo  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,num_part  VARCHAR(255)  NULL,sms  VARCHAR(255)  NULL,puerto  VARCHAR(255)  NULL,tag  VARCHAR(255)  NULL,id serial,temp1  VARCHAR (255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' intervalo is TIME, which is why the receiver seed supplies '00:00:00' rather
                    ' than a number.
                    db_conn.Execute("CREATE TABLE if not exists particiones (cuenta_mst  VARCHAR(10)  NULL,num_part  VARCHAR(10)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,sia  VARCHAR(255)  NULL,tabla  VARCHAR(10)  NULL,test  VARCHAR(20)  NULL,llamada  VARCHAR(10)  NULL,inactividad  VARCHAR(10)  NULL,fecha_inact  VARCHAR(20)  NULL,fecha_inact_act  VARCHAR(20)  NULL,crt_apertura  VARCHAR(10)  NULL,id serial,id_cli longtext,intervalo  TIME  NULL,telefono1  VARCHAR(255)  NULL,telefono2  VARCHAR(255)  NULL,telefono3  VARCHAR(255)  NULL,sincronico varchar(10) null,ctr_apertura varchar(10) null,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' fecha, apertura and cierre are all varchar(255) text in rep_usr.
                    db_conn.Execute("CREATE TABLE if not exists rep_usr (cliente  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,fecha  VARCHAR(255)  NULL,id serial,apertura  VARCHAR(255)  NULL,cierre  VARCHAR(255)  NULL,num_part  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' intervalo is TIME while hora_in and hora_fi are varchar(255), so only the
                    ' interval is checked and sorted as a time value.
                    db_conn.Execute("CREATE TABLE if not exists reportes (agencia  VARCHAR(255)  NULL,hora_in  VARCHAR(255)  NULL,intervalo  TIME  NULL,hora_fi  VARCHAR(255)  NULL,id serial,cuenta_mst  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' estaciones has no seed row, and its numero is varchar(255).
                    db_conn.Execute("CREATE TABLE if not exists estaciones (numero  VARCHAR(255)  NULL,id serial,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' reportes1 has the same columns as reportes without hora_in and hora_fi.
                    db_conn.Execute("CREATE TABLE if not exists reportes1 (agencia  VARCHAR(255)  NULL,intervalo  TIME  NULL,id serial,cuenta_mst  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' Every column except indice is nullable, so inserts may name only the columns
                    ' they fill. indice is auto-numbered by serial.
                    db_conn.Execute("CREATE TABLE if not exists temporales (indice serial,num_part  VARCHAR(255)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,codigo  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,color  VARCHAR(255)  NULL,fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL,comentario  VARCHAR(1000) NULL,com  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,estado  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,no_busca_zona text  NULL,atencion_tmp VARCHAR(255)  NULL,procedimiento text  NULL,reg_estacion varchar(45) null,linea VARCHAR(255)  NULL,clacificar VARCHAR(255)  NULL,receptor VARCHAR(255)  NULL,contador_ap varchar(10) null,id_pop_up varchar(10) null,temp2  VARCHAR(255)  NULL)")
                    ' Same columns as temporales but in a different order, and without contador_ap
                    ' and id_pop_up. Copying rows positionally, for example INSERT ... SELECT *,
                    ' would put values in the wrong columns.
                    db_conn.Execute("CREATE TABLE If Not exists temporales_bkp (indice serial,num_part  VARCHAR(255)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,codigo  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,color  VARCHAR(255)  NULL,fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL,comentario  VARCHAR(1000) NULL,com  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,estado  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,atencion_tmp VARCHAR(255)  NULL,no_busca_zona text  NULL,procedimiento text  NULL,reg_estacion varchar(45) null,linea VARCHAR(255)  NULL,receptor VARCHAR(255)  NULL,clacificar VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' Column order matches temporales_bkp, not temporales. The same
                    ' positional-copy caution applies.
                    db_conn.Execute("CREATE TABLE If Not exists temporales_web (indice serial,num_part  VARCHAR(255)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,codigo  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,color  VARCHAR(255)  NULL,fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL,comentario  VARCHAR(1000) NULL,com  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,estado  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,atencion_tmp VARCHAR(255)  NULL,no_busca_zona text  NULL,procedimiento text  NULL,reg_estacion varchar(45) null,linea VARCHAR(255)  NULL,receptor VARCHAR(255)  NULL,clacificar VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' clacificar is also the name of a column in temporales, temporales_bkp and
                    ' temporales_web. MySQL keeps table and column names apart, so the shared name
                    ' is legal.
                    db_conn.Execute("CREATE TABLE If Not exists clacificar (nombre  VARCHAR(255)  NULL,id serial,estacion VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' panic_android shares the leading columns of temporales up to com. It then
                    ' adds us_zn and drops estado and the later columns.
                    db_conn.Execute("CREATE TABLE If Not exists panic_android (indice serial,num_part  VARCHAR(255)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,codigo  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,color  VARCHAR(255)  NULL,fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL,comentario  VARCHAR(1000) NULL,com  VARCHAR(255)  NULL,us_zn  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' pizarra names its serial column id, while regis_piz calls its serial column
                    ' indice. fecha and hora are varchar(255) here.
                    db_conn.Execute("CREATE TABLE If Not exists pizarra (fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL,id serial,estacion  VARCHAR(255)  NULL,tecnico  VARCHAR(255)  NULL,novedad  VARCHAR(1000)  NULL,cliente  VARCHAR(255)  NULL)")
                    ' Seven fixed comentario columns plus estacion, so at most seven comments fit
                    ' in one row.
                    db_conn.Execute("create table If Not exists comentarios (comentario1  varchar(255)  null,id serial,estacion VARCHAR(255)  NULL,comentario2  varchar(255)  null,comentario3  varchar(255)  null,comentario4  varchar(255)  null,comentario5  varchar(255)  null,comentario6  varchar(255)  null,comentario7  varchar(255)  NULL)")
                    ' Same table name as the pizarra_hst copy, but with hora as TIME and detalle
                    ' placed after estacion.
                    db_conn.Execute("CREATE TABLE  If Not exists regis_piz (cliente  VARCHAR(255)  NULL,fecha  VARCHAR(255)  NULL,hora  TIME  NULL,estacion  VARCHAR(255)  NULL,detalle  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,fecha_r  VARCHAR(255)  NULL,hora_r  VARCHAR(255)  NULL,hora_t  VARCHAR(255)  NULL,idtecnico  VARCHAR(255)  NULL,indice  serial)")
                    ' Must come after temporales is created. fecha and hora there are
                    ' varchar(255), so the index orders them as text, not as dates or times.
                    db_conn.Execute("CREATE INDEX IDX_PRIORIDAD On temporales (prioridad, fecha,hora)")
                    ' tipos starts empty. insert_tipos or insert_tipos_eng is called later in this
                    ' same branch, after the table already exists.
                    db_conn.Execute("CREATE TABLE If Not exists tipos (nombre  VARCHAR(255)  NULL,id serial,estacion VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' cuenta_mst is varchar(10) in vigilantes, matching particiones rather than
                    ' the varchar(20) of panel and cliente.
                    db_conn.Execute("CREATE TABLE If Not exists vigilantes (nombre  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(10)  NULL,nom_cuenta  VARCHAR(255)  NULL,direccion  VARCHAR(255)  NULL,telefono1  VARCHAR(255)  NULL,telefono2  VARCHAR(255)  NULL,id serial,titulo1  VARCHAR(255)  NULL,titulo2  VARCHAR(255)  NULL,nominativo  VARCHAR(255)  NULL,phone_id  VARCHAR(25)  NULL,rep_cod  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL)")
                    ' operador is the one table keyed by a plain INT primary key instead of
                    ' serial. Every insert must supply its own unique indice, and a repeated value
                    ' is rejected.
                    db_conn.Execute("CREATE TABLE If Not exists operador (indice  INT Not NULL PRIMARY KEY,nombre  VARCHAR(255)  NULL,pasword  VARCHAR(255)  NULL,estacion  int  NULL,a  VARCHAR(255)  NULL,b  VARCHAR(255)  NULL,c  VARCHAR(255)  NULL,d  VARCHAR(255)  NULL,e  VARCHAR(255) NULL,f  VARCHAR(255) NULL,g  VARCHAR(255)  NULL,h  VARCHAR(255)  NULL,i  VARCHAR(255)  NULL,j  VARCHAR(255)  NULL,k  VARCHAR(255)  NULL)")
                    ' The default operator takes indice 1 and 'True' in all eleven flag columns a
                    ' through k. estacion is left NULL.
                    db_conn.Execute("insert into operador (indice,nombre,pasword,a,b,c,d,e,f,g,h,i,j,k) values ('1','MASTER','123456','True','True','True','True','True','True','True','True','True','true','true')")
                    ' Only an exact match on "English" selects English seeds. Any other value of
                    ' idioma, including an empty one, gets the Spanish rows.
                    If idioma = "English" Then
                        ' cuenta '0000' is the account number the seed rows in particiones and
                        ' horario refer to.
                        db_conn.Execute("insert into cliente (nombre,cuenta) VALUES ('MONITORING SYSTEM','0000')")
                        ' Ties the receiver partition to account '0000', seeded just above in
                        ' cliente, and to format table '40', seeded below in tablas. test '0' and
                        ' intervalo '00:00:00' give it no test interval. The phone columns hold
                        ' empty strings rather than NULL.
                        db_conn.Execute("insert into particiones (num_part,particion,cuenta_mst,tabla,nom_cuenta,test,intervalo,telefono1,telefono2,telefono3) VALUES ('001','RECEIVER','0000','40','MONITORING SYSTEM','0','00:00:00','','','')")
                        ' Gives the receiver partition a horario row with every schedule column
                        ' NULL, keyed by the same account, partition number and name.
                        db_conn.Execute("insert into horario (cuenta_mst,particion,num_part,nom_cuenta) VALUES ('0000','RECEIVER','001','MONITORING SYSTEM')")
                        ' tabla values are quoted text for a varchar(20) column. On a new table
                        ' the serial id is handed out in insert order, so these five rows get ids
                        ' 1 to 5, with '10' first.
                        db_conn.Execute("insert into tablas (tabla,nombre) VALUES ('10','FORMAT SIA')")
                        db_conn.Execute("insert into tablas (tabla,nombre) VALUES ('20','FORMAT CONTACT ID')")
                        db_conn.Execute("insert into tablas (tabla,nombre) VALUES ('30','FORMAT 4 + 2')")
                        ' '11' is inserted fourth, after '30', so it gets id 4 and sits between
                        ' '30' and '40' by id. ORDER BY tabla instead gives '10', '11', '20',
                        ' '30', '40': all five values are two characters long, so text order
                        ' matches numeric order.
                        db_conn.Execute("insert into tablas (tabla,nombre) VALUES ('11','SIA FORMAT NEO')")
                        ' Table '40' is the row the receiver partition points at through
                        ' particiones.tabla. Renumbering one side breaks the link.
                        db_conn.Execute("insert into tablas (tabla,nombre) VALUES ('40','MAINTENANCE')")
                        ' These run after the five tablas rows exist. The English and Spanish
                        ' branches call matching helpers, with _eng marking the English set.
                        insert_tipos_eng(db_conn)
                        ' Each helper receives the same db_conn, opened on tellatra, so whatever
                        ' it writes lands in the new schema.
                        insert_codigos_sia_eng(db_conn)
                        insert_codigos_sia_neo_eng(db_conn)
                        insert_codigos_ID_eng(db_conn)
                        insert_codigos_42_eng(db_conn)
                        ' The last English seeding call. After it returns, db_conn is closed below
                        ' the End If, so nothing later in this method writes through it.
                        insert_codigos_man_eng(db_conn)
                    Else
                        ' Same account number '0000' as the English seed. Only the display name is
                        ' translated.
                        db_conn.Execute("insert into cliente (nombre,cuenta) VALUES ('SISTEMA DE MONITOREO','0000')")
                        ' Same receiver partition as the English branch: account '0000', partition
                        ' '001' and table '40'. Only the names are Spanish.
                        db_conn.Execute("insert into particiones (num_part,particion,cuenta_mst,tabla,nom_cuenta,test,intervalo,telefono1,telefono2,telefono3) VALUES ('001','RECEPTOR','0000','40','SISTEMA DE MONITOREO','0','00:00:00','','','')")
                        ' The Spanish horario row is keyed, like the English one, by '0000' and
                        ' '001'. Only particion and nom_cuenta are translated.
                        db_conn.Execute("insert into horario (cuenta_mst,particion,num_part,nom_cuenta) VALUES ('0000','RECEPTOR','001','SISTEMA DE MONITOREO')")
                        ' As in the English branch, the tabla values go in the order 10, 20, 30,
                        ' 11, 40. A new table gives them the same ids, 1 to 5, in either language.
                        db_conn.Execute("insert into tablas (tabla,nombre) VALUES ('10','FORMATO SIA')")
                        db_conn.Execute("insert into tablas (tabla,nombre) VALUES ('20','FORMATO CONTACT ID')")
                        db_conn.Execute("insert into tablas (tabla,nombre) VALUES ('30','FORMATO 4 + 2')")
                        db_conn.Execute("insert into tablas (tabla,nombre) VALUES ('11','FORMATO SIA NEO')")
                        ' Same table numbers as the English branch (10, 20, 30, 11, 40). Only the
                        ' nombre text differs, so code that keys on tabla works with either
                        ' language.
                        db_conn.Execute("insert into tablas (tabla,nombre) VALUES ('40','MANTENIMIENTO')")

                        ' Spanish counterparts of the _eng helpers, called in the same order.
                        insert_tipos(db_conn)
                        ' Like the English helpers, these receive the open db_conn and run after
                        ' the tablas rows have been inserted.
                        insert_codigos_sia(db_conn)
                        insert_codigos_sia_neo(db_conn)
                        insert_codigos_ID(db_conn)
                        insert_codigos_42(db_conn)
                        insert_codigos_man(db_conn)
                    End If
                    ' Closed only on the create path; the other paths never opened it.
                    db_conn.Close()
                    ' Clearing the reference after Close leaves db_conn unusable for the rest of
                    ' the method.
                    db_conn = Nothing
                End If
            End If
            ' The failed-creation path closes rc itself before returning.
            rc.Close()
' Reached after normal completion, which reports True.
sale1:
            ' Reached both when tellatra already existed and when it was created and seeded. True
            ' does not tell the caller which of the two happened.
            Return True
        Catch ex As Exception
            ' ADODB reports a closed object as State 0. Any higher value means db_conn still holds
            ' a connection, which only happens when the exception came after carga_db.
            If db_conn.State > 0 Then
                ' Closing here releases the connection to tellatra before the DROP below runs on
                ' base_ver.
                db_conn.Close()
                db_conn = Nothing
            End If
            ' Only a schema created in this call is dropped. On the path where tellatra already
            ' existed, esquema_nuevo stays False, so that schema is never removed here.
            If esquema_nuevo = True Then
                ' The DROP goes through base_ver because db_conn is closed by now or was never
                ' opened. IF EXISTS keeps it from raising when the schema is already gone.
                ' Dropping the schema removes every table and seed row written so far.
                base_ver.Execute("DROP DATABASE IF EXISTS tellatra")
            End If
            ' dbs_err is still set and open only when the exception came before its release near
            ' the top of the Try, for example from the regis_piz CREATE.
            If dbs_err IsNot Nothing AndAlso dbs_err.State > 0 Then
                dbs_err.Close()
                dbs_err = Nothing
            End If
            ' rc is open only if the exception came after rc.Open succeeded. Checking State avoids
            ' closing a recordset that never opened.
            If rc.State > 0 Then
                ' This close is needed on the path where a statement after rc.Open throws, because
                ' that path skips the normal rc.Close.
                rc.Close()
            End If
            ' The user sees the message text. The function then ends without a Return, which
            ' yields False.
            MsgBox(ex.Message)
            ' Clears the VB Err object so a later check of Err in the caller does not see this
            ' failure.
            Err.Clear()
        End Try
    End Function


End Class

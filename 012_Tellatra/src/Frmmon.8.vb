' Brings the database reached through the shared dbs_vigilancia connection up to the table layout
' defined in this method. It first issues CREATE TABLE IF NOT EXISTS for each table, then runs a
' series of ALTER TABLE statements that add columns to, or rename columns in, tables created under
' older layouts. Each ALTER sits in its own Try, so one that fails, typically because the column
' already exists or the old name is gone, does not stop the ones after it. The CREATE statements
' share one outer Try, so a failure there skips every later step, and like every other failure
' here it is swallowed without reaching the caller. The ADODB connection must already be open when
' the method runs.
Imports ADODB
Imports System.Management
Partial Public Class Frmmon
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Can run on every start-up. On a database that already has the full layout, each CREATE does
    ''' nothing and each ALTER fails and is ignored, so the net effect is no change.
    ''' </summary>
    Private Sub verifica_tablas_vig()
        '' verificar si existen las tablas y crearlas 
        Try
            ' Every table gets an id column of type serial, so the database numbers rows itself
            ' and an INSERT can leave id out. Times and dates such as hora and fecha are plain
            ' nullable text, so their format is whatever the inserting code writes.
            dbs_vigilancia.Execute("CREATE TABLE if not exists siglas (id  serial,cuenta_mst  VARCHAR(25)  NULL,cliente  VARCHAR(255)  NULL,sigla  VARCHAR(100)  NULL, estacion varchar(25) null)")
            dbs_vigilancia.Execute("CREATE TABLE if not exists puestos (id  serial,cuenta_mst  VARCHAR(25)  NULL,cliente  VARCHAR(255)  NULL,puesto  VARCHAR(100)  NULL, estacion varchar(25) null)")
            dbs_vigilancia.Execute("CREATE TABLE if not exists turnos (id  serial,cuenta_mst  VARCHAR(25)  NULL,cliente  VARCHAR(255)  NULL,turno  VARCHAR(100)  NULL, estacion varchar(25) null)")
            ' vigilantes already carries phone_id, estacion, id_emp, cuenta_mst and nom_cuenta
            ' here. The ALTERs below add these same columns only to tables built before they were
            ' part of this definition, so the two lists need to change together.
            dbs_vigilancia.Execute("CREATE TABLE if not exists vigilantes (id  serial,nombre_vig  VARCHAR(255)  NULL,codigo  VARCHAR(255)  NULL,empresa  VARCHAR(255)  NULL,direccion  VARCHAR(255)  NULL,telefono  VARCHAR(50)  NULL,cedula  VARCHAR(25)  NULL,correo  VARCHAR(100)  NULL,phone_id  VARCHAR(25)  NULL,nominativo  VARCHAR(100)  NULL,nombre_ct  VARCHAR(50)  NULL,telefono_ct  VARCHAR(50)  NULL, estacion varchar(25) null,id_emp varchar(25) null,cuenta_mst varchar(25) null,nom_cuenta VARCHAR(255)  NULL)")
            ' There is one VARCHAR(10) column per weekday, lunes to domingo. hora and hora_sal are
            ' text rather than time types, so ordering or comparing them in SQL is textual unless
            ' they are cast.
            dbs_vigilancia.Execute("CREATE TABLE if not exists control_ingreso (id  serial,hora  VARCHAR(25)  NULL,hora_sal  VARCHAR(25)  NULL,cuenta_mst  VARCHAR(25)  NULL,cliente  VARCHAR(255)  NULL,empresa  VARCHAR(255)  NULL,turno  VARCHAR(100)  NULL,puestos  VARCHAR(100)  NULL,lunes  VARCHAR(10)  NULL,martes  VARCHAR(10)  NULL,miercoles  VARCHAR(10)  NULL,jueves  VARCHAR(10)  NULL,viernes  VARCHAR(10)  NULL,sabado  VARCHAR(10)  NULL,domingo  VARCHAR(10)  NULL, estacion varchar(25) null, id_emp varchar(25) null)")
            dbs_vigilancia.Execute("CREATE TABLE if not exists empresa (id  serial,nombre_emp  VARCHAR(255)  NULL,telefonos  VARCHAR(100)  NULL,correo  VARCHAR(100)  NULL, estacion varchar(25) null)")
            dbs_vigilancia.Execute("CREATE TABLE if not exists control_reportes (id  serial,cuenta_mst  VARCHAR(25)  NULL,cliente  VARCHAR(255)  NULL,hora_ini  VARCHAR(25)  NULL,hora_fin  VARCHAR(25)  NULL,intervalo  VARCHAR(25)  NULL,puesto  VARCHAR(100)  NULL,empresa  VARCHAR(255)  NULL, id_emp varchar(25) null, estacion varchar(25) null)")
            dbs_vigilancia.Execute("CREATE TABLE if not exists no_reportes (id  serial,cuenta_mst  VARCHAR(25)  NULL,cliente  VARCHAR(255)  NULL,intervalo  VARCHAR(25)  NULL,puesto  VARCHAR(100)  NULL,empresa  VARCHAR(255)  NULL, id_emp varchar(25) null, estacion varchar(25) null)")
            dbs_vigilancia.Execute("CREATE TABLE if not exists reportes_vig (id  serial,cuenta_mst  VARCHAR(25)  NULL,cliente  VARCHAR(255)  NULL,hora  VARCHAR(25)  NULL,fecha  VARCHAR(25)  NULL,puesto  VARCHAR(100)  NULL,empresa  VARCHAR(255)  NULL, id_emp varchar(25) null, estacion varchar(25) null)")
            dbs_vigilancia.Execute("CREATE TABLE if not exists ingreso (id  serial,cuenta_mst  VARCHAR(25)  NULL,cliente  VARCHAR(255)  NULL,vigilante  VARCHAR(255)  NULL,empresa  VARCHAR(255)  NULL,fecha  VARCHAR(25)  NULL,turno  VARCHAR(100)  NULL,puestos  VARCHAR(100)  NULL, id_emp varchar(25) null, estacion varchar(25) null, evento varchar(30) null)")
            dbs_vigilancia.Execute("CREATE TABLE if not exists no_ingreso (id  serial,cuenta_mst  VARCHAR(25)  NULL,cliente  VARCHAR(255)  NULL,fecha  VARCHAR(25)  NULL,turno  VARCHAR(100)  NULL,puesto  VARCHAR(100)  NULL,empresa  VARCHAR(255)  NULL, id_emp varchar(25) null, estacion varchar(25) null)")
            ' Here and in registros, cuenta_mst is VARCHAR(10) rather than the 25 used elsewhere,
            ' so an account code of 11 to 25 characters fits the other tables but not these. id is
            ' also not the first column, so an INSERT without a column list must follow this
            ' order.
            dbs_vigilancia.Execute("CREATE TABLE if not exists rutas_asigned_vig (cuenta_mst  VARCHAR(10)  NULL,nom_cuenta  VARCHAR(255)  NULL,id_ruta  VARCHAR(20) NULL,id serial,estacion varchar(25) null,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp3  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
            ' longitud has no NULL keyword, but SQL columns are nullable by default, so it behaves
            ' like latitud.
            dbs_vigilancia.Execute("CREATE TABLE if not exists registros (cliente  VARCHAR(255) null,cuenta_mst varchar(10) null,vigilante  VARCHAR(255)  NULL,fecha  VARCHAR(25)  NULL,empresa  VARCHAR(255)  NULL,id  serial,turno  VARCHAR(100)  NULL,puestos  VARCHAR(100)  NULL,latitud varchar(30) null, longitud varchar(30),id_disp varchar(30) null,id_emp varchar(25) null, estacion varchar(25) null, evento varchar(30) null)")
            dbs_vigilancia.Execute("CREATE TABLE if not exists registros_repo (cliente  VARCHAR(255) null,cuenta_mst varchar(10) null,fecha  VARCHAR(25)  NULL,empresa  VARCHAR(255)  NULL,id  serial,notas  VARCHAR(255)  NULL,latitud varchar(30) null, longitud varchar(30),id_disp varchar(30) null, estacion varchar(25) null,id_emp varchar(25) null, puesto  VARCHAR(100)  NULL)")
            ' comentario is TEXT, the only column with no length limit, and empresa here is
            ' VARCHAR(100) rather than the 255 used in the other tables.
            dbs_vigilancia.Execute("CREATE TABLE if not exists novedades (fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,vigilante  VARCHAR(255)  NULL,cliente  VARCHAR(255)  NULL,empresa  VARCHAR(100)  NULL,id_disp  VARCHAR(25)  NULL,id serial,estacion  VARCHAR(25)  NULL,comentario  TEXT  NULL,cuenta_mst  VARCHAR(25)  NULL)")
            ' Re-running an ADD or RENAME on a database that already has that change raises an
            ' error. Catching it per statement lets the remaining upgrades still run, and on a
            ' table just created above every ADD here fails this way.
            Try
                dbs_vigilancia.Execute("alter table vigilantes add phone_id varchar(25) null")
            Catch ex As Exception
                ' Err.Clear resets the Visual Basic Err object, which a caught exception also
                ' fills. Code that later checks Err.Number therefore does not see this expected
                ' failure.
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table vigilantes add estacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table vigilantes add id_emp varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table vigilantes add cuenta_mst varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table vigilantes add nom_cuenta varchar(255) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                ' The rename succeeds only on an old table whose column is still named nombre. A
                ' table created above already has nombre_vig, so the rename fails and is ignored
                ' there. Running renames after the CREATE works because CREATE IF NOT EXISTS
                ' leaves an existing table untouched.
                dbs_vigilancia.Execute("alter table vigilantes rename column nombre to nombre_vig")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                ' The same rule applies to empresa: nombre becomes nombre_emp only where the old
                ' name still exists.
                dbs_vigilancia.Execute("alter table empresa rename column nombre to nombre_emp")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table control_ingreso add estacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table control_ingreso add id_emp varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table ingreso add evento varchar(30) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table empresa add estacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table control_reportes add estacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table control_reportes add id_emp varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                ' The width matches puesto in the CREATE for control_reportes. An ADD with a
                ' different width would leave upgraded and freshly built databases with different
                ' column sizes.
                dbs_vigilancia.Execute("alter table control_reportes add puesto varchar(100) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table no_reportes add puesto varchar(100) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table no_reportes add estacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table no_reportes add id_emp varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table reportes_vig add estacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table reportes_vig add id_emp varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table reportes_vig add puesto varchar(100) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table ingreso add estacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table ingreso add id_emp varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table no_ingreso add estacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table no_ingreso add id_emp varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                ' Widths for estacion (25), id_emp (25) and puesto (100) repeat those in the
                ' CREATE for no_ingreso, so an upgraded table matches a new one.
                dbs_vigilancia.Execute("alter table no_ingreso add puesto varchar(100) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table rutas_asigned_vig add estacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table registros add estacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table registros add id_emp varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table registros_repo add estacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table registros_repo add id_emp varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                dbs_vigilancia.Execute("alter table registros_repo add puesto varchar(100) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                ' evento is added to registros after the registros_repo block. Order among the
                ' ADDs does not matter, because each targets a distinct column and none relies on
                ' another.
                dbs_vigilancia.Execute("alter table registros add evento varchar(30) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                ' An older control_ingreso that lacks hora_sal gets it here with the same
                ' VARCHAR(25) width as hora.
                dbs_vigilancia.Execute("alter table control_ingreso add hora_sal varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                ' This is the last upgrade step. A table named in a CREATE above but missing from
                ' these ALTERs gets new columns only through its CREATE, which never changes an
                ' existing table.
                dbs_vigilancia.Execute("alter table siglas add estacion varchar(25) null")
            Catch ex As Exception
                Err.Clear()
            End Try
        Catch ex As Exception
            ' Control reaches here only when a CREATE statement fails, or when something else
            ' fails outside the inner Try blocks. The remaining CREATE and ALTER steps are then
            ' skipped, and the caller gets no sign that the layout is incomplete.
            Err.Clear()
        End Try
        '' actualizar tablas que no los tienen
    End Sub

End Class

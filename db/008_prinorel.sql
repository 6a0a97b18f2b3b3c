-- 008 PrinoRel (mail service): the mail history it writes (its carga_hst_db, 011 Form1.vb and 012 frmpass.4.vb create
-- the same table on demand) and the error log (errors_log creates it on demand).
CREATE DATABASE IF NOT EXISTS sms_msj_hst;
CREATE TABLE IF NOT EXISTS sms_msj_hst.correos_hst (fecha DATE NULL,hora TIME NULL,mensaje VARCHAR(255) NULL,temp1 VARCHAR(255) NULL,id serial,temp2 VARCHAR(255) NULL);
CREATE DATABASE IF NOT EXISTS errors_log;
CREATE TABLE IF NOT EXISTS errors_log.errors_hst (fecha VARCHAR(255) NULL,hora VARCHAR(255) NULL,mensaje text NULL,evento VARCHAR(255) NULL,id serial,temp3 VARCHAR(255) NULL,temp1 VARCHAR(255) NULL,temp2 VARCHAR(255) NULL,temp4 VARCHAR(255) NULL);

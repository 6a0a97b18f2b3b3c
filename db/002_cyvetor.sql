-- 002 CyveTor: columns it reads and writes that 000_tellatra.sql lacks.
-- service, nm_template_api: 012's own ALTERs (frmpass.2.vb); the status columns: written by Telegram.3/.4/.5.vb.
USE tellatra;
ALTER TABLE whats_msj ADD COLUMN IF NOT EXISTS service VARCHAR(30) NULL;
ALTER TABLE whats_cfg ADD COLUMN IF NOT EXISTS nm_template_api VARCHAR(300) NULL;
ALTER TABLE whats_cfg ADD COLUMN IF NOT EXISTS mensaje_whats_ini TEXT NULL;
ALTER TABLE whats_cfg ADD COLUMN IF NOT EXISTS mensaje_telgr TEXT NULL;
ALTER TABLE whats_cfg ADD COLUMN IF NOT EXISTS mensaje_whats_api TEXT NULL;
ALTER TABLE control_servicios ADD COLUMN IF NOT EXISTS mensaje_whats_api VARCHAR(10) NULL;
-- The history and error databases, as module1.vb's carga_hst_db and errors_log create them on demand.
CREATE DATABASE IF NOT EXISTS sms_msj_hst;
CREATE TABLE IF NOT EXISTS sms_msj_hst.whats_msj_hst (fecha DATE NULL,hora TIME NULL,mensaje VARCHAR(500) NULL,temp1 VARCHAR(255) NULL,id serial,temp2 VARCHAR(255) NULL);
CREATE DATABASE IF NOT EXISTS errors_log;
CREATE TABLE IF NOT EXISTS errors_log.errors_hst (fecha VARCHAR(255) NULL,hora VARCHAR(255) NULL,mensaje text NULL,evento VARCHAR(255) NULL,id serial,temp3 VARCHAR(255) NULL,temp1 VARCHAR(255) NULL,temp2 VARCHAR(255) NULL,temp4 VARCHAR(255) NULL);

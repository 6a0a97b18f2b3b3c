-- 010 MensajesSMS: the SMS history database it writes (Module1.carga_hst_db). modem is VARCHAR(255) as 011/012
-- create it (010's own labels such as "Error Web Service 1" are longer than its VARCHAR(10)); mensaje is text as
-- 010 creates it, so a whole SMS with its number fits (011/012 create it as VARCHAR(255), too short for that).
CREATE DATABASE IF NOT EXISTS sms_msj_hst;
USE sms_msj_hst;
CREATE TABLE IF NOT EXISTS sms_msj_hst (modem VARCHAR(255) NULL, fecha DATE NULL, hora TIME NULL, mensaje text NULL, temp1 VARCHAR(255) NULL, id serial, temp2 VARCHAR(255) NULL);
ALTER TABLE sms_msj_hst MODIFY modem VARCHAR(255) NULL, MODIFY mensaje text NULL;

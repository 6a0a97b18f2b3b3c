-- The operator log (aud_Tellatra.historia, Module1.vb hist_aud) and the bitácora (bit_Tellatra.historia, Frmmon.4.vb
-- bitc_dat_e) that Frm_rep_log and frm_rep_bit report, as 012 creates them on first write; hst_Tellatra holds the
-- per-account histories and the work table reporte_hst that frm_repf's history report creates.
CREATE DATABASE IF NOT EXISTS aud_Tellatra;
USE aud_Tellatra;
CREATE TABLE if not exists historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,tipo  VARCHAR(255)  NULL,descripcion  TEXT  NULL,id serial,comentario  TEXT  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,opr  VARCHAR(255)  NULL);
CREATE DATABASE IF NOT EXISTS bit_Tellatra;
USE bit_Tellatra;
CREATE TABLE if not exists historia (fecha  VARCHAR(255) NULL,hora  TIME  NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,estacion  VARCHAR(15)  NULL,opr  VARCHAR(255)  NULL, id serial);
CREATE DATABASE IF NOT EXISTS hst_Tellatra;

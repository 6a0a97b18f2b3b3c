-- 004 Rastreador GPS Gmap Tellatra: the device id of gps_reg (012's upgrade, frmpass.2.vb, adds it; 001 writes
-- it) that joins the positions to disp_gps, and the position history the history screen reads (schema hst_gps,
-- table historia, as 001's hist_dat_gps creates it on demand).
ALTER TABLE tellatra.gps_reg ADD COLUMN IF NOT EXISTS id_disp varchar(45) null;
CREATE DATABASE IF NOT EXISTS hst_gps;
CREATE TABLE IF NOT EXISTS hst_gps.historia (fecha  VARCHAR(255)  NULL,hora  TIME  NULL,fecha_d  VARCHAR(255)   NULL,hora_d  TIME   NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,id serial,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,latitud  VARCHAR(255)  NULL,longitud  VARCHAR(255)  NULL,consola  VARCHAR(255)  NULL,receptor  VARCHAR(5)  NULL,linea  VARCHAR(5)  NULL,id_disp  VARCHAR(45)  NULL,opr  VARCHAR(255)  NULL);

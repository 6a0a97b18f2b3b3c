-- 012 Tellatra, alarm screens: the photo log that frm_cam_list (and frm_events) read from images_log.images_hst
-- (camera photos of an account's partition, the file name served by the photo server on port 8031).
CREATE DATABASE IF NOT EXISTS images_log;
USE images_log;
CREATE TABLE IF NOT EXISTS images_hst (id serial, cuenta_mst varchar(25) null, num_part int null, fecha varchar(25) null, hora varchar(25) null, file_ubic varchar(255) null);
-- The stored photos frm_img shows and saves (frm_img1 stores them; its own CREATE).
CREATE DATABASE IF NOT EXISTS db_img;
USE db_img;
CREATE TABLE IF NOT EXISTS imagenes (cuenta_mst varchar(255) null, nom_cuenta varchar(255) null, id serial, nombre1 varchar(255) null, nombre2 varchar(255) null, nombre3 varchar(255) null, nombre4 varchar(255) null, nombre5 varchar(255) null, nombre6 varchar(255) null, nombre7 varchar(255) null, nombre8 varchar(255) null, ubicacion1 LONGBLOB, ubicacion2 LONGBLOB, ubicacion3 LONGBLOB, ubicacion4 LONGBLOB, ubicacion5 LONGBLOB, ubicacion6 LONGBLOB, ubicacion7 LONGBLOB, ubicacion8 LONGBLOB);

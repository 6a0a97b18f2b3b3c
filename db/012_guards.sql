-- Database vigilancia: the tables of 012's guard screens that 007_melterex.sql does not hold, as 012 creates them
-- (Frmmon.8.vb verifica_tablas_vig, run by the monitor's load).
CREATE DATABASE IF NOT EXISTS vigilancia;
USE vigilancia;
CREATE TABLE IF NOT EXISTS siglas (id  serial,cuenta_mst  VARCHAR(25)  NULL,cliente  VARCHAR(255)  NULL,sigla  VARCHAR(100)  NULL, estacion varchar(25) null);
CREATE TABLE IF NOT EXISTS puestos (id  serial,cuenta_mst  VARCHAR(25)  NULL,cliente  VARCHAR(255)  NULL,puesto  VARCHAR(100)  NULL, estacion varchar(25) null);
CREATE TABLE IF NOT EXISTS turnos (id  serial,cuenta_mst  VARCHAR(25)  NULL,cliente  VARCHAR(255)  NULL,turno  VARCHAR(100)  NULL, estacion varchar(25) null);
CREATE TABLE IF NOT EXISTS vigilantes (id  serial,nombre_vig  VARCHAR(255)  NULL,codigo  VARCHAR(255)  NULL,empresa  VARCHAR(255)  NULL,direccion  VARCHAR(255)  NULL,telefono  VARCHAR(50)  NULL,cedula  VARCHAR(25)  NULL,correo  VARCHAR(100)  NULL,phone_id  VARCHAR(25)  NULL,nominativo  VARCHAR(100)  NULL,nombre_ct  VARCHAR(50)  NULL,telefono_ct  VARCHAR(50)  NULL, estacion varchar(25) null,id_emp varchar(25) null,cuenta_mst varchar(25) null,nom_cuenta VARCHAR(255)  NULL);
CREATE TABLE IF NOT EXISTS empresa (id  serial,nombre_emp  VARCHAR(255)  NULL,telefonos  VARCHAR(100)  NULL,correo  VARCHAR(100)  NULL, estacion varchar(25) null);
CREATE TABLE IF NOT EXISTS registros (cliente  VARCHAR(255) null,cuenta_mst varchar(10) null,vigilante  VARCHAR(255)  NULL,fecha  VARCHAR(25)  NULL,empresa  VARCHAR(255)  NULL,id  serial,turno  VARCHAR(100)  NULL,puestos  VARCHAR(100)  NULL,latitud varchar(30) null, longitud varchar(30),id_disp varchar(30) null,id_emp varchar(25) null, estacion varchar(25) null, evento varchar(30) null);
CREATE TABLE IF NOT EXISTS registros_repo (cliente  VARCHAR(255) null,cuenta_mst varchar(10) null,fecha  VARCHAR(25)  NULL,empresa  VARCHAR(255)  NULL,id  serial,notas  VARCHAR(255)  NULL,latitud varchar(30) null, longitud varchar(30),id_disp varchar(30) null, estacion varchar(25) null,id_emp varchar(25) null, puesto  VARCHAR(100)  NULL);

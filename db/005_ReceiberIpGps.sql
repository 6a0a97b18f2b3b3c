-- 005 ReceiberIpGps: the error log its errors_log writes into (as the other services create it on demand).
CREATE DATABASE IF NOT EXISTS errors_log;
CREATE TABLE IF NOT EXISTS errors_log.errors_hst (fecha VARCHAR(255) NULL,hora VARCHAR(255) NULL,mensaje text NULL,evento VARCHAR(255) NULL,id serial,temp3 VARCHAR(255) NULL,temp1 VARCHAR(255) NULL,temp2 VARCHAR(255) NULL,temp4 VARCHAR(255) NULL);

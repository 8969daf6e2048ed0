-- The stand-in database of the GetAnySql web service (stubs/GetAnySql): the tables, the function
-- ecz00_e_parm and the view all_tab_columns that GetDataByWs's SQL reads, the user that SetConnect
-- logs in with, and the rows of the example. stubs/start loads it anew each time.
DROP DATABASE IF EXISTS backend;
CREATE DATABASE backend CHARACTER SET utf8mb4;
USE backend;

-- Lookups: a format's fields (ect23) and the lookup that each field takes (ect57).
CREATE TABLE ect57 (format VARCHAR(20), seder INT, tavla_iturit VARCHAR(30), sug_iturit VARCHAR(10),
  where_str VARCHAR(200), key_1 VARCHAR(30), key_2 VARCHAR(30), key_3 VARCHAR(30), PRIMARY KEY (format, seder));
CREATE TABLE ect23 (format VARCHAR(20), seder INT, sade VARCHAR(30), tavla_sade VARCHAR(60), PRIMARY KEY (format, seder));
-- The conditions of a READ lookup, and the names of their field types.
CREATE TABLE ect571 (format VARCHAR(20), seder INT, field_depends VARCHAR(30), logical_sign VARCHAR(10),
  field_type INT, value_type VARCHAR(2), field_contains_val VARCHAR(200));
CREATE TABLE et_name (num_type INT PRIMARY KEY, type_name VARCHAR(30));
-- Code tables (ect11) and type tables (ect28).
CREATE TABLE ect11 (conc VARCHAR(10), hevra VARCHAR(10), tavla VARCHAR(30), kod VARCHAR(30),
  teur VARCHAR(100), eteur VARCHAR(100), PRIMARY KEY (conc, hevra, tavla, kod));
CREATE TABLE ect28 (conc VARCHAR(10), hevra VARCHAR(10), tavla VARCHAR(30), sug VARCHAR(30),
  teur VARCHAR(100), eteur VARCHAR(100), PRIMARY KEY (conc, hevra, tavla, sug));
-- Permission ranges of a table (ect30) for the groups that a user belongs to (ect31).
CREATE TABLE ect30 (conc VARCHAR(10), hevra VARCHAR(10), tavla VARCHAR(30), kvutza VARCHAR(10),
  tchum_me VARCHAR(30), tchum_ad VARCHAR(30));
CREATE TABLE ect31 (user_name VARCHAR(30), kvutza VARCHAR(10));
-- Parameters, each in force from its year on.
CREATE TABLE ecz00 (sys VARCHAR(10), conc VARCHAR(10), hevra VARCHAR(10), shana INT,
  parm_name VARCHAR(100), parm_value VARCHAR(200));
-- A lookup table of the OTHER kind: customers, with the entity's state.
CREATE TABLE emt01 (conc VARCHAR(10), hevra VARCHAR(10), mispar VARCHAR(20), teur VARCHAR(100),
  eteur VARCHAR(100), matzav VARCHAR(5));

CREATE FUNCTION ecz00_e_parm(p_sys VARCHAR(10), p_conc VARCHAR(10), p_hevra VARCHAR(10), p_shana VARCHAR(4), p_name VARCHAR(100))
  RETURNS VARCHAR(200) READS SQL DATA
  RETURN (SELECT parm_value FROM ecz00 WHERE sys = p_sys AND conc = p_conc AND hevra = p_hevra
          AND parm_name = p_name AND shana <= p_shana ORDER BY shana DESC LIMIT 1);

CREATE VIEW all_tab_columns AS
  SELECT 'Y1' AS owner, UPPER(table_name) AS table_name, UPPER(column_name) AS column_name
  FROM information_schema.columns WHERE table_schema = 'backend';

CREATE OR REPLACE USER 'backend'@'%' IDENTIFIED BY 'backend';
GRANT ALL ON backend.* TO 'backend'@'%';

-- The example: field customer of format LAK looks up the open customers of company 1/1.
INSERT INTO ect23 VALUES ('LAK', 1, 'lakoach', 'emt01.mispar');
INSERT INTO ect57 VALUES ('LAK', 1, 'emt01', 'OTHER', '', 'mispar', '', '');
INSERT INTO ecz00 VALUES ('me', '1', '1', 2000, 'מצב-ישות-סגור', 'C');
INSERT INTO emt01 VALUES ('1', '1', '100', 'לקוח ראשון', 'First customer', 'A'),
  ('1', '1', '200', 'לקוח שני', 'Second customer', NULL),
  ('1', '1', '300', 'לקוח סגור', 'Closed customer', 'C');

-- Rows that only the tests use, on top of stubs/GetAnySql/database.sql. Company 1/1 unless noted.
USE backend;
INSERT INTO et_name VALUES (0, 'text'), (1, 'number');

-- T_PLAIN: a table without conc and eteur, with a where string, and permission ranges.
CREATE TABLE ept09 (kod VARCHAR(10), teur VARCHAR(50));
INSERT INTO ept09 VALUES ('a1', 'A'), ('c1', 'C'), ('y1', 'Y');
INSERT INTO ect23 VALUES ('T_PLAIN', 1, 'kod', 'ept09.kod');
INSERT INTO ect57 VALUES ('T_PLAIN', 1, 'ept09', 'OTHER', 'teur <> ''Y''', 'kod', '', '');
INSERT INTO ect31 VALUES ('backend', 'G1');
INSERT INTO ect30 VALUES ('1', '1', 'ept09', 'G1', '', 'b'), ('1', '1', 'ept09', 'G1', 'x', 'z'),
  ('3', '1', 'ept09', 'G1', 'a', 'b');
-- Company 3 turns the permission check of ept09 off.
INSERT INTO ecz00 VALUES ('me', '3', '1', 2000, 'תחומים-הרשאות-90tpe', 'ל');

-- T_READ: a READ lookup on a table with conc and eteur that is not a closed-entity table.
CREATE TABLE emt02 (conc VARCHAR(10), hevra VARCHAR(10), mispar VARCHAR(20), teur VARCHAR(50), eteur VARCHAR(50), sug INT);
INSERT INTO ect23 VALUES ('T_READ', 1, 'sapak', 'emt02.mispar');
INSERT INTO ect57 VALUES ('T_READ', 1, 'emt02', 'OTHER', 'READ', 'mispar', '', '');
INSERT INTO ect571 VALUES ('T_READ', 1, 'conc', '=', 0, 'S', 'CONC'), ('T_READ', 1, 'sug', '>', 1, 'C', '5'),
  ('T_READ', 1, 'teur', 'like', 0, 'U', 'NAME'), ('T_READ', 1, '', '', 0, 'GS', 'GROUP');

-- T_SUG: a type table, defined for all companies and for company 1.
INSERT INTO ect23 VALUES ('T_SUG', 1, 'tzeva', 'colors.sug');
INSERT INTO ect57 VALUES ('T_SUG', 1, 'COLORS', 'SUG', '', 'sug', '', '');
INSERT INTO ect28 VALUES ('0', '0', '0', 'COLORS', 'צבעים', 'Colors'), ('1', '1', '0', 'COLORS', 'צבעים', 'Colors'),
  ('1', '1', 'COLORS', 'R', 'אדום', 'Red'), ('1', '1', 'COLORS', 'G', 'ירוק', 'Green');

-- T_KOD: code tables; company 2 manages alternate codes in table ALT, which has an entry for CITIES only.
INSERT INTO ect23 VALUES ('T_KOD', 1, 'ir', 'cities.kod'), ('T_KOD', 2, 'kfar', 'villages.kod');
INSERT INTO ect57 VALUES ('T_KOD', 1, 'CITIES', 'KOD', '', 'kod', '', ''), ('T_KOD', 2, 'VILLAGES', 'KOD', '', 'kod', '', '');
INSERT INTO ect11 VALUES ('1', '1', '0', 'CITIES', 'ערים', 'Cities'), ('1', '1', 'CITIES', 'TA', 'תל אביב', 'Tel Aviv'),
  ('0', '0', '0', 'TOWNS', 'עיירות', 'Towns'), ('0', '0', '0', 'VILLAGES', 'כפרים', 'Villages'),
  ('2', '1', 'ALT', 'CITIES', 'קוד', 'gch11+TOWNS');
INSERT INTO ecz00 VALUES ('me', '2', '1', 2000, 'ניהול-קוד-אלטרנטיבי', 'כ'), ('me', '2', '1', 2000, 'טבלה-קוד-אלטרנטיבי', 'ALT');

-- The stand-in server's database: the cache's tables as Class_sqli creates them, each with its
-- lastchange_<table> column, plus sync_deletions and the uploads it keeps (posted).
CREATE TABLE berechtigung (berechtigung_id INTEGER PRIMARY KEY AUTOINCREMENT, ebene_id INTEGER, BerechtigungErforderlich TEXT, BerechtigungTechnikerErforderlich TEXT, lastchange_berechtigung DATETIME);
CREATE TABLE berechtigung_kunden (berechtigung_id INTEGER NOT NULL, kunde_id INTEGER NOT NULL, lastchange_berechtigung_kunden DATETIME, PRIMARY KEY (berechtigung_id, kunde_id));
CREATE TABLE changelog (changelog_id INTEGER PRIMARY KEY AUTOINCREMENT, datetime DATETIME DEFAULT CURRENT_TIMESTAMP, licens_id INTEGER, json TEXT, lastchange_changelog DATETIME);
CREATE TABLE datei (datei_id INTEGER PRIMARY KEY AUTOINCREMENT, dateiname TEXT, dateiart TEXT, size REAL, format TEXT, lastchange_datei DATETIME, zeichnungsnummer TEXT, dateivorhanden DATETIME);
CREATE TABLE ebene (ebene_id INTEGER PRIMARY KEY AUTOINCREMENT, internebezeichnung TEXT, icon_id INTEGER, x INTEGER, y INTEGER, alpha INTEGER, r INTEGER, g INTEGER, b INTEGER, ebene_alpha INTEGER, ebene_r INTEGER, ebene_g INTEGER, ebene_b INTEGER, lastchange_ebene DATETIME);
CREATE TABLE hinweis (hinweis_id INTEGER PRIMARY KEY AUTOINCREMENT, gueltig_ab DATETIME, text_de TEXT, text_gb TEXT, lastchange_hinweis DATETIME);
CREATE TABLE hinweis_ok (hinweis_ok_id INTEGER PRIMARY KEY AUTOINCREMENT, hinweis_id INTEGER, license_id INTEGER, datetime DATETIME, lastchange_hinweis_ok DATETIME);
CREATE TABLE icon (icon_id INTEGER PRIMARY KEY AUTOINCREMENT, dateiname TEXT, dateiart TEXT, size INTEGER, dateivorhanden DATETIME, lastchange_icon DATETIME);
CREATE TABLE kunde (kunde_id INTEGER PRIMARY KEY AUTOINCREMENT, name TEXT, kundennummer TEXT UNIQUE, lastchange_kunde DATETIME);
CREATE TABLE licens (licens_id INTEGER PRIMARY KEY AUTOINCREMENT, kunde_id INTEGER, serialnumber TEXT UNIQUE, admin TEXT, techniker TEXT, ausgabename TEXT, email TEXT, lastchange_licens DATETIME, date_lastseen DATETIME);
CREATE TABLE selects (selects_id INTEGER PRIMARY KEY AUTOINCREMENT, x INTEGER, y INTEGER, alpha INTEGER, r INTEGER, g INTEGER, b INTEGER, icon_id INTEGER, ebene_alpha INTEGER, ebene_r INTEGER, ebene_g INTEGER, ebene_b INTEGER, lastchange_selects DATETIME, internebezeichnung TEXT);
CREATE TABLE selects_content (selects_content_id INTEGER PRIMARY KEY AUTOINCREMENT, selects_id INTEGER, name TEXT, lastchange_selects_content DATETIME);
CREATE TABLE text (text_id INTEGER PRIMARY KEY AUTOINCREMENT, inhalt TEXT, format TEXT, art TEXT, sprache TEXT, ref_id INTEGER, lastchange_text DATETIME);
CREATE TABLE zentraltext (zentraltext_id INTEGER PRIMARY KEY AUTOINCREMENT, sprache TEXT NOT NULL, inhalt TEXT, format TEXT, lastchange_zentraltext DATETIME);
CREATE TABLE zuordnung_datei_ebene (datei_id INTEGER NOT NULL, ebene_id INTEGER NOT NULL, lastchange_zuordnung_datei_ebene DATETIME, PRIMARY KEY (datei_id, ebene_id));
CREATE TABLE zuordnung_datei_selects_content (selects_content_id INTEGER NOT NULL, datei_id INTEGER NOT NULL, lastchange_zuordnung_datei_selects_content DATETIME, PRIMARY KEY (selects_content_id, datei_id));
CREATE TABLE zuordnung_ebene_ebene (ebene_id INTEGER NOT NULL, ref_ebene_id INTEGER NOT NULL, lastchange_zuordnung_ebene_ebene DATETIME, PRIMARY KEY (ebene_id, ref_ebene_id));
CREATE TABLE zuordnung_selects_ebene (selects_id INTEGER NOT NULL, ref_ebene_id INTEGER NOT NULL, lastchange_zuordnung_selects_ebene DATETIME, PRIMARY KEY (selects_id, ref_ebene_id));
CREATE TABLE zuordnung_zentraltext (zentraltext_id INTEGER NOT NULL, ebene_id INTEGER NOT NULL, lastchange_zuordnung_zentraltext DATETIME, PRIMARY KEY (zentraltext_id, ebene_id));
CREATE TABLE sync_deletions (id INTEGER PRIMARY KEY AUTOINCREMENT, table_name TEXT, pk_column TEXT, pk_value TEXT, deleted_at DATETIME, deleted_by TEXT, processed INTEGER DEFAULT 0, processed_at DATETIME);
CREATE TABLE posted (posted_id INTEGER PRIMARY KEY AUTOINCREMENT, api TEXT, serialnumber TEXT, json TEXT, zeitpunkt DATETIME);
-- DATA
-- Customers and licences: the key 4711001 belongs to Muster GmbH.
INSERT INTO kunde VALUES (1, 'Muster GmbH', 'K-1001', NULL), (2, 'Beispiel AG', 'K-1002', NULL);
INSERT INTO licens VALUES (1, 1, '4711001', 'false', 'false', 'Muster GmbH Werk Nord', 'werk@muster.example', NULL, '2026-01-01 08:00:00'),
                          (2, 2, '4711002', 'false', 'true', 'Beispiel AG', 'info@beispiel.example', NULL, '2026-01-01 08:00:00');
INSERT INTO changelog (changelog_id, datetime, licens_id, json) VALUES (1, '2026-01-02 09:00:00', 1, '{"aktion":"start"}');
INSERT INTO icon VALUES (1, 'pumpe.png', 'png', 79, '2026-01-01 00:00:00', NULL);
-- Levels: 1 and 2 lie at the top (ref 0), 3 below 1. alpha/r/g/b colour the button, ebene_* the level.
INSERT INTO ebene VALUES (1, 'anlage', 1, 0, 0, 255, 200, 220, 255, 255, 230, 240, 250, NULL),
                         (2, 'wartung', 0, 0, 0, 255, 220, 255, 200, 255, 240, 250, 230, NULL),
                         (3, 'pumpe', 1, 0, 0, 255, 255, 230, 200, 255, 250, 235, 215, NULL);
INSERT INTO zuordnung_ebene_ebene (ebene_id, ref_ebene_id) VALUES (1, 0), (2, 0), (3, 1);
INSERT INTO berechtigung VALUES (1, 1, 'false', 'false', NULL);
INSERT INTO berechtigung_kunden (berechtigung_id, kunde_id) VALUES (1, 1);
-- Documents: 1 on level 1, 2 on level 3, 3 and 4 behind the options of select 1.
INSERT INTO datei VALUES (1, 'handbuch.pdf', 'pdf', 1, 'A4', NULL, 'Z-100', '2026-01-01 00:00:00'),
                         (2, 'anleitung.pdf', 'pdf', 1, 'A4', NULL, 'Z-200', '2026-01-01 00:00:00'),
                         (3, 'anleitung.pdf', 'pdf', 1, 'A4', NULL, 'Z-300', '2026-01-01 00:00:00'),
                         (4, 'handbuch.pdf', 'pdf', 1, 'A4', NULL, 'Z-400', '2026-01-01 00:00:00');
INSERT INTO zuordnung_datei_ebene (datei_id, ebene_id) VALUES (1, 1), (2, 3);
-- A drop-down on level 3 with two options.
INSERT INTO selects VALUES (1, 0, 0, 255, 210, 210, 210, 0, 255, 240, 240, 240, NULL, 'zustand');
INSERT INTO zuordnung_selects_ebene (selects_id, ref_ebene_id) VALUES (1, 3);
INSERT INTO selects_content VALUES (1, 1, 'gut', NULL), (2, 1, 'defekt', NULL);
INSERT INTO zuordnung_datei_selects_content (selects_content_id, datei_id) VALUES (1, 3), (2, 4);
INSERT INTO zentraltext VALUES (1, 'de', 'Sicherheit zuerst', '{"x":10,"y":10}', NULL), (2, 'gb', 'Safety first', '{"x":10,"y":10}', NULL);
INSERT INTO zuordnung_zentraltext (zentraltext_id, ebene_id) VALUES (1, 1), (2, 1);
-- A current notice, valid since 2020.
INSERT INTO hinweis VALUES (1, '2020-01-01 00:00:00',
  'e1xydGYxXGFuc2lcZGVmZjAge1xmb250dGJsIHtcZjAgQXJpYWw7fX1cZjBcZnMyMiBIaW53ZWlzZSB6dXIgYmVzdGltbXVuZ3NnZW1cJ2U0XCdkZmVuIFZlcndlbmR1bmc6IG51ciBmXCdmY3IgZ2VzY2h1bHRlcyBQZXJzb25hbC5ccGFyfQ==',
  'e1xydGYxXGFuc2lcZGVmZjAge1xmb250dGJsIHtcZjAgQXJpYWw7fX1cZjBcZnMyMiBOb3RlcyBvbiBwcm9wZXIgdXNlOiBmb3IgdHJhaW5lZCBzdGFmZiBvbmx5LlxwYXJ9', NULL);
-- Texts: names, button texts (format JSON), headings (art ebene), documents, select and options.
INSERT INTO text (text_id, inhalt, format, art, sprache, ref_id) VALUES
  (1, 'Anlage', NULL, 'ebene_name', 'de', 1), (2, 'Plant', NULL, 'ebene_name', 'gb', 1),
  (3, 'Wartung', NULL, 'ebene_name', 'de', 2), (4, 'Maintenance', NULL, 'ebene_name', 'gb', 2),
  (5, 'Pumpe', NULL, 'ebene_name', 'de', 3), (6, 'Pump', NULL, 'ebene_name', 'gb', 3),
  (7, 'Anlage A', '{"x":5,"y":5}', 'ebene_text1', 'de', 1), (8, 'Plant A', '{"x":5,"y":5}', 'ebene_text1', 'gb', 1),
  (9, 'Gesamte Anlage', '{"x":5,"y":30}', 'ebene_text2', 'de', 1), (10, 'Whole plant', '{"x":5,"y":30}', 'ebene_text2', 'gb', 1),
  (11, 'Wartung', '{"x":5,"y":5}', 'ebene_text1', 'de', 2), (12, 'Maintenance', '{"x":5,"y":5}', 'ebene_text1', 'gb', 2),
  (13, 'Pläne', '{"x":5,"y":30}', 'ebene_text2', 'de', 2), (14, 'Schedules', '{"x":5,"y":30}', 'ebene_text2', 'gb', 2),
  (15, 'Pumpe P1', '{"x":5,"y":5}', 'ebene_text1', 'de', 3), (16, 'Pump P1', '{"x":5,"y":5}', 'ebene_text1', 'gb', 3),
  (17, 'Kreiselpumpe', '{"x":5,"y":30}', 'ebene_text2', 'de', 3), (18, 'Centrifugal pump', '{"x":5,"y":30}', 'ebene_text2', 'gb', 3),
  (19, 'Bitte wählen Sie einen Bereich', '{"x":40,"y":0}', 'ebene', 'de', 0), (20, 'Please choose an area', '{"x":40,"y":0}', 'ebene', 'gb', 0),
  (21, 'Anlagenübersicht', '{"x":40,"y":0}', 'ebene', 'de', 1), (22, 'Plant overview', '{"x":40,"y":0}', 'ebene', 'gb', 1),
  (23, 'Handbuch', '{"x":0,"y":0}', 'datei', 'de', 1), (24, 'Manual', '{"x":0,"y":0}', 'datei', 'gb', 1),
  (25, 'Anleitung', '{"x":0,"y":0}', 'datei', 'de', 2), (26, 'Instructions', '{"x":0,"y":0}', 'datei', 'gb', 2),
  (27, 'Prüfung gut', '{"x":0,"y":0}', 'datei', 'de', 3), (28, 'Check good', '{"x":0,"y":0}', 'datei', 'gb', 3),
  (29, 'Reparatur', '{"x":0,"y":0}', 'datei', 'de', 4), (30, 'Repair', '{"x":0,"y":0}', 'datei', 'gb', 4),
  (31, 'Zustand', NULL, 'select_field_text1', 'de', 1), (32, 'Condition', NULL, 'select_field_text1', 'gb', 1),
  (33, 'bitte wählen', NULL, 'select_field_text2', 'de', 1), (34, 'please choose', NULL, 'select_field_text2', 'gb', 1),
  (35, 'gut', NULL, 'select_text', 'de', 1), (36, 'good', NULL, 'select_text', 'gb', 1),
  (37, 'defekt', NULL, 'select_text', 'de', 2), (38, 'broken', NULL, 'select_text', 'gb', 2);

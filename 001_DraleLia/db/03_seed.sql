-- DraleLia database for PostgreSQL: the data the program needs to start and to work with.
SET search_path = dbo, public;

-- Options read by Get_Option(n); 13/14 are read with CInt.
INSERT INTO optionen (optionnr, bezeichnung, inhalt) VALUES
 (2, 'Name des Anlasses', 'Berufsparcours'),
 (3, 'Spruch in den Berichten', 'Wer nichts wagt, der nichts gewinnt.'),
 (6, 'Empfänger von Berufsanfragen', 'admin@berufsparcours.example'),
 (7, 'Begrüssungstext der Startseite', '<p>Willkommen beim Berufsparcours. Firmen bieten hier Schnupperplätze an, Lehrpersonen erfassen ihre Klassen und die Berufswünsche ihrer Schülerinnen und Schüler.</p><p>Bitte melden Sie sich an oder registrieren Sie sich.</p>'),
 (8, 'Standardtext (RTF)', '{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0\fs20 Berufsparcours\par}'),
 (10, 'Firmenbereich gesperrt (JA/NEIN)', 'NEIN'),
 (11, 'Lehrerbereich gesperrt (JA/NEIN)', 'NEIN'),
 (12, 'Logo (URL, leer: kein Logo)', ''),
 (13, 'Logo Höhe', '80'),
 (14, 'Logo Breite', '200'),
 (15, 'Text zur Bestätigung der Firmendaten', '<p>Ein neuer Berufsparcours steht bevor. Bitte prüfen Sie Ihre Firmendaten und Angebote und bestätigen Sie, dass Sie wieder teilnehmen.</p>'),
 (16, 'Link für Firmen (URL)', ''),
 (17, 'Link für Lehrpersonen (URL)', ''),
 (21, 'Titel der Startseite', 'Berufsparcours'),
 (22, 'Skin', 'Windows7');

-- Mail texts with the placeholders their callers replace.
INSERT INTO web_mailtexte (nreintrag, bezeichnung, betreff, inhalt) VALUES
 (1, 'Aktivierung', 'Berufsparcours: Bitte aktivieren Sie Ihr Konto',
  '<p>Guten Tag</p><p>Sie haben sich auf <a href="[Weblink]">[Weblink]</a> registriert. Bitte aktivieren Sie Ihr Konto mit diesem Link:</p><p><a href="[RegisterLink]">[RegisterLink]</a></p><p>Freundliche Grüsse<br />Berufsparcours</p>'),
 (2, 'Passwort vergessen', 'Berufsparcours: Ihre Zugangsdaten',
  '<p>Guten Tag</p><p>Ihre Zugangsdaten für <a href="[Weblink]">[Weblink]</a>:</p><p>Benutzername: [Username]<br />Passwort: [Passwort]</p><p>Freundliche Grüsse<br />Berufsparcours</p>'),
 (3, 'Anfrage neuer Beruf', 'Berufsparcours: Anfrage für einen neuen Beruf',
  '<p>Die Firma [Firma], [Strasse], [PLZ] [Ort] (Telefon [Telefon], E-Mail [EMail]) möchte den Beruf <b>[Beruf]</b> anbieten.</p>'),
 (4, 'Mail an Firmen', 'Berufsparcours',
  '<p>[Anrede]</p><p>Der nächste Berufsparcours steht bevor. Bitte melden Sie sich auf <a href="[Weblink]">[Weblink]</a> mit Ihrem Benutzernamen [Userid] an und erfassen Sie Ihre Angebote.</p><p>Freundliche Grüsse<br />Berufsparcours</p>');

-- Menus: type 1 for everyone, 2 companies, 3 teachers, 9 the admin (gaps/schema.md 5.1).
INSERT INTO web_menu (menunr, text, wert, tooltip, navigateurl, parentnr, menutype, sort) VALUES
 (10, 'Startseite', '10', 'Anmelden und Informationen', '~/Default.aspx', 0, 1, 10),
 (11, 'Firma registrieren', '11', 'Als Firma registrieren', '~/Firmen/Firmendaten1.aspx?RegisterAsCompany=True', 0, 1, 20),
 (12, 'Lehrperson registrieren', '12', 'Als Lehrperson registrieren', '~/Lehrer/LehrerRegister.aspx', 0, 1, 30),
 (13, 'Passwort vergessen', '13', 'Zugangsdaten per Mail erhalten', '~/User/NewPassword.aspx', 0, 1, 40),
 (14, 'Aktivierungsmail', '14', 'Aktivierungsmail erneut senden', '~/User/RegisterBestaetigung.aspx?fnkt=Aktivierung', 13, 1, 41),
 (20, 'Firmendaten', '20', 'Adresse der Firma', '~/Firmen/Firmendaten1.aspx?Tab=1', 0, 2, 10),
 (21, 'Ansprechpartner', '21', 'Ansprechpartner der Firma', '~/Firmen/Firmendaten1.aspx?Tab=2', 20, 2, 20),
 (22, 'Angebot', '22', 'Angebotene Plätze', '~/Firmen/Firmendaten1.aspx?Tab=3', 20, 2, 30),
 (23, 'Neuen Beruf anfragen', '23', 'Einen Beruf anfragen, der noch fehlt', '~/UserControls/Berufsanfrage1.aspx', 20, 2, 40),
 (24, 'Firmenreport', '24', 'Angebote und Zuteilungen', '~/Firmen/FirmenReport.aspx', 0, 2, 50),
 (25, 'Konto', '25', 'Benutzername, Passwort, E-Mail', '~/User/KontoInformationen.aspx', 0, 2, 60),
 (26, 'Abmelden', '26', 'Abmelden', '~/Default.aspx?fnkt=Logout', 0, 2, 99),
 (30, 'Stammdaten', '30', 'Eigene Daten und Klassen', '~/Lehrer/Stammdaten.aspx', 0, 3, 10),
 (31, 'Schüler', '31', 'Schüler und Berufswünsche', '~/Lehrer/Schueler.aspx', 0, 3, 20),
 (32, 'Klassenreport', '32', 'Bericht der Klassen', '~/Lehrer/Lehrerreport.aspx', 0, 3, 30),
 (33, 'Konto', '33', 'Benutzername, Passwort, E-Mail', '~/User/KontoInformationen.aspx', 0, 3, 40),
 (34, 'Abmelden', '34', 'Abmelden', '~/Default.aspx?fnkt=Logout', 0, 3, 99),
 (90, 'Firmen', '90', 'Firmen verwalten', '~/Administration/Firmen.aspx', 0, 9, 10),
 (91, 'Mail an alle Firmen', '91', 'Mail an die Firmen senden', '~/Administration/MailClient.aspx?Firmen=all', 90, 9, 11),
 (92, 'Firmen-Aktivierungstext', '92', 'Text zur Bestätigung der Firmendaten', '~/Administration/FirmenAktivierungText.aspx', 90, 9, 12),
 (93, 'Schule', '93', 'Schüler, Berufe, Zuteilung', '~/Administration/SchuelerAdmin.aspx', 0, 9, 20),
 (94, 'Schüler und Zuteilung', '94', 'Schüler aller Klassen, Zuteilung von Hand', '~/Administration/SchuelerAdmin.aspx', 93, 9, 21),
 (95, 'Schüler (Lehreransicht)', '95', 'Schüler und Berufswünsche', '~/Lehrer/Schueler.aspx', 93, 9, 22),
 (96, 'Schulhäuser', '96', 'Schulhäuser verwalten', '~/Administration/Schulhaus.aspx', 93, 9, 23),
 (97, 'Berufe', '97', 'Berufe verwalten', '~/Administration/Berufsverwaltung.aspx', 93, 9, 24),
 (98, 'Zuteilung durchführen', '98', 'Automatische Zuteilung', '~/Administration/Zuteilung.aspx', 93, 9, 25),
 (99, 'Auswertungen', '99', 'Berichte anzeigen', '~/Administration/Webreport.aspx', 0, 9, 30),
 (100, 'Reports definieren', '100', 'Berichte definieren', '~/Administration/Report_Definition.aspx', 99, 9, 31),
 (101, 'Dokumente', '101', 'Dokumente bearbeiten', '~/Administration/Dokumente.aspx', 99, 9, 32),
 (102, 'SQL-Abfrage', '102', 'SQL-Abfrage ausführen', '~/Administration/SQLQuery.aspx', 99, 9, 33),
 (103, 'System', '103', 'Einstellungen', '~/Administration/Optionen.aspx', 0, 9, 40),
 (104, 'Optionen', '104', 'Optionen', '~/Administration/Optionen.aspx', 103, 9, 41),
 (105, 'Optionstext', '105', 'Standardtext (Option 8)', '~/Administration/OptionTextEditor.aspx', 103, 9, 42),
 (106, 'Mailtexte', '106', 'Mailtexte', '~/Administration/Mailtexte.aspx', 103, 9, 43),
 (107, 'Benutzer', '107', 'Benutzer verwalten', '~/Administration/Userverwaltung.aspx', 103, 9, 44),
 (108, 'Menü', '108', 'Menü bearbeiten', '~/Administration/WebMenu.aspx', 103, 9, 45),
 (109, 'Skin', '109', 'Aussehen wählen', '~/Administration/StyleManager.aspx', 103, 9, 46),
 (110, 'Stylesheet', '110', 'Stylesheet bearbeiten', '~/Administration/StyleSheetEditor.aspx', 103, 9, 47),
 (111, 'Daten löschen', '111', 'Daten der letzten Runde löschen', '~/Administration/DelData.aspx', 103, 9, 48),
 (112, 'Konto', '112', 'Benutzername, Passwort, E-Mail', '~/User/KontoInformationen.aspx', 0, 9, 90),
 (113, 'Abmelden', '113', 'Abmelden', '~/Default.aspx?fnkt=Logout', 0, 9, 99);

-- The admin: firmanr = lehrernr = 0, usertype 1. Change the password after the first login.
INSERT INTO web_user (eintragnr, username, passwort, usertype, provisorisch, firmanr, lehrernr,
                      aktiv, verifystring, email)
VALUES (1, 'admin', 'admin', 1, false, 0, 0, true, '', 'admin@berufsparcours.example');

INSERT INTO usertyp (usertype, bezeichnung) VALUES
 (1, 'Administrator'), (2, 'Firma'), (3, 'Lehrperson');

INSERT INTO key_tabelle (beschreibung, key_wert) VALUES ('Firma', 0), ('FirmaBeruf', 0);

INSERT INTO anzahl (anzahl) SELECT generate_series(0, 20);

-- Levels: an offer for level n takes pupils of levels 1..n.
INSERT INTO stufe (stufenr, bezeichnung) VALUES
 (1, 'Bezirksschule'), (2, 'Sekundarschule'), (3, 'Realschule');

INSERT INTO zeiten (zeitnr, bezeichnung, reihenfolge, oeffentlich, aktiv) VALUES
 (1, 'Vormittag 08.00 - 10.00', 10, true, true),
 (2, 'Vormittag 10.15 - 12.00', 20, true, true),
 (3, 'Nachmittag 13.30 - 15.30', 30, true, true);

INSERT INTO beruf (berufnr, bezeichnung, klassenr, lehrjahre) VALUES
 (1, 'Automobil-Mechatroniker/in', 2, 4),
 (2, 'Coiffeur/Coiffeuse', 3, 3),
 (3, 'Detailhandelsfachfrau/-mann', 3, 3),
 (4, 'Elektroinstallateur/in', 2, 4),
 (5, 'Fachfrau/-mann Betreuung', 3, 3),
 (6, 'Fachfrau/-mann Gesundheit', 2, 3),
 (7, 'Informatiker/in', 1, 4),
 (8, 'Kauffrau/-mann', 2, 3),
 (9, 'Koch/Köchin', 3, 3),
 (10, 'Polymechaniker/in', 2, 4),
 (11, 'Schreiner/in', 3, 4),
 (12, 'Zeichner/in', 1, 4);

INSERT INTO schulhaus (schulhausnr, bezeichnung) VALUES (1, 'Schulhaus Mitte'), (2, 'Schulhaus Nord');

INSERT INTO klasse (klassenr, bezeichnung, lehrernr, schulhausnr, klassentyp, anzahl) VALUES
 (1, 'Sek 2a', 0, 1, 2, 0),
 (2, 'Real 2b', 0, 2, 3, 0);

-- Reports: ids 2 and 3 are web.config's ReportFirma and ReportLehrer.
INSERT INTO web_report (id, parentid, bezeichnung, sql, sqltype, reportdatei, dokumentnr, folder) VALUES
 (1, 0, 'Berichte', '', 'SQL', '', -1, true),
 (2, 1, 'Firmenreport', 'firmendaten', 'V', 'Firmenreport.frx', -1, false),
 (3, 1, 'Klassenreport', 'sp_lehrerdaten', 'SP', 'Lehrerreport.frx', -1, false),
 (4, 1, 'Zuteilungen', 'sp_zuteilungen', 'SP', 'Zuteilungen.frx', -1, false),
 (5, 1, 'Freie Plätze', 'sp_freie_plaetze', 'SP', 'FreiePlaetze.frx', -1, false),
 (6, 1, 'Firmenadressen', 'Select namez1, strasse, plz, ort, email from firmenadressen order by namez1', 'SQL', 'Firmenadressen.frx', -1, false);

-- Rows seeded with their numbers: identities continue after them.
DO $$ DECLARE r record; BEGIN
  FOR r IN SELECT table_name, column_name FROM information_schema.columns
           WHERE table_schema = 'dbo' AND is_identity = 'YES' LOOP
    EXECUTE format('SELECT setval(pg_get_serial_sequence(%L, %L), coalesce(max(%I), 0) + 1, false) FROM dbo.%I',
                   'dbo.' || r.table_name, r.column_name, r.column_name, r.table_name);
  END LOOP;
END $$;

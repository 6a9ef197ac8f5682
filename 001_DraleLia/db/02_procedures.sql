-- DraleLia database for PostgreSQL: the procedures the program calls.
-- Each is a function, so the SQL Server stand-in runs a stored-procedure call
-- (RPC "name" with @a, or "Exec name 5") as SELECT * FROM name(a => ...) / name(5);
-- parameter names are the program's without "@".
SET search_path = dbo, public;

-- Whether a pupil is completely entered: one row, one text. The program compares the text
-- 'Schüler vollständig erfasst.' (Schueler.aspx.vb). Complete: name and first name given
-- and at least 3 active wished professions.
CREATE FUNCTION verify_schueler(schuelernr integer) RETURNS TABLE (meldung text)
LANGUAGE plpgsql STABLE AS $$
DECLARE s record; n integer;
BEGIN
  SELECT p.name, p.vorname INTO s FROM schueler p WHERE p.schuelernr = $1;
  IF NOT FOUND THEN
    meldung := 'Schüler nicht gefunden.';
  ELSIF trim(s.name) = '' OR trim(s.vorname) = '' OR s.name = '*** Neuer Schüler' THEN
    meldung := 'Name und Vorname des Schülers fehlen.';
  ELSE
    SELECT count(*) INTO n FROM schuelerberuf sb
    WHERE sb.schuelernr = $1 AND sb.aktiv AND sb.berufnr IS NOT NULL;
    IF n < 3 THEN
      meldung := format('Es sind erst %s von 3 Berufswünschen erfasst.', n);
    ELSE
      meldung := 'Schüler vollständig erfasst.';
    END IF;
  END IF;
  RETURN NEXT;
END $$;

-- Whether a class is completely entered: one row, one text; 'Klasse komplett erfasst'
-- when it has its active pupils (as many as klasse.anzahl, if given) and each is complete.
CREATE FUNCTION verify_klasse(klassenr integer) RETURNS TABLE (meldung text)
LANGUAGE plpgsql STABLE AS $$
DECLARE soll integer; n integer; offen integer;
BEGIN
  SELECT k.anzahl INTO soll FROM klasse k WHERE k.klassenr = $1;
  IF NOT FOUND THEN
    meldung := 'Keine Klasse gewählt.';
    RETURN NEXT; RETURN;
  END IF;
  SELECT count(*), count(*) FILTER (WHERE v.meldung <> 'Schüler vollständig erfasst.')
  INTO n, offen
  FROM schueler s CROSS JOIN LATERAL verify_schueler(s.schuelernr) v
  WHERE s.klassenr = $1 AND s.aktiv;
  IF n = 0 THEN
    meldung := 'Es sind noch keine Schüler erfasst.';
  ELSIF n < soll THEN
    meldung := format('Es sind erst %s von %s Schülern erfasst.', n, soll);
  ELSIF offen > 0 THEN
    meldung := format('%s von %s Schülern sind unvollständig erfasst.', offen, n);
  ELSE
    meldung := 'Klasse komplett erfasst';
  END IF;
  RETURN NEXT;
END $$;

-- Free places of an offer: anzahl less its active assignments.
CREATE FUNCTION freie_plaetze(firmaberufnr integer) RETURNS integer
LANGUAGE sql STABLE AS $$
  SELECT fb.anzahl - (SELECT count(*) FROM zuteilung z WHERE z.aktiv AND z.firmaberufnr = $1)::integer
  FROM firmaberuf fb WHERE fb.firmaberufnr = $1 $$;

-- The automatic assignment (Administration/Zuteilung.aspx). typ 0 keeps the assignments
-- made so far and assigns the open wishes; typ 1 deletes all assignments first.
-- Wishes are served by priority (1 first), then in the order they were entered. A wish
-- gets an active offer of its profession, of an active company, that takes the pupil's
-- level (firmaberuf.klassenr >= schueler.klassentyp), has a free place and lies in a time
-- slot the pupil has not yet been given; among those the one with most free places.
-- Returns the number of new assignments.
CREATE FUNCTION zuteilung_durchfuehren(typ integer) RETURNS integer
LANGUAGE plpgsql AS $$
DECLARE w record; o record; n integer := 0;
BEGIN
  IF $1 = 1 THEN DELETE FROM zuteilung; END IF;
  FOR w IN
    SELECT sb.schuelerberufnr, sb.schuelernr, sb.berufnr, s.klassentyp
    FROM schuelerberuf sb JOIN schueler s ON s.schuelernr = sb.schuelernr
    WHERE sb.aktiv AND s.aktiv AND sb.berufnr IS NOT NULL
      AND NOT EXISTS (SELECT 1 FROM zuteilung z
                      WHERE z.aktiv AND z.schuelerberufnr = sb.schuelerberufnr)
    ORDER BY sb.prioritaet, sb.schuelerberufnr
  LOOP
    SELECT fb.firmaberufnr, fb.zeitnr, fb.ansprechpartnernr INTO o
    FROM firmaberuf fb JOIN firma f ON f.firmanr = fb.firmanr AND f.aktiv
    WHERE fb.aktiv AND fb.berufnr = w.berufnr AND fb.klassenr >= w.klassentyp
      AND freie_plaetze(fb.firmaberufnr) > 0
      AND NOT EXISTS (SELECT 1 FROM zuteilung z
                      JOIN schuelerberuf sb ON sb.schuelerberufnr = z.schuelerberufnr
                      JOIN firmaberuf g ON g.firmaberufnr = z.firmaberufnr
                      WHERE z.aktiv AND sb.schuelernr = w.schuelernr AND g.zeitnr = fb.zeitnr)
    ORDER BY freie_plaetze(fb.firmaberufnr) DESC, fb.firmaberufnr
    LIMIT 1;
    IF FOUND THEN
      INSERT INTO zuteilung (firmaberufnr, schuelerberufnr, zeitnr, ansprechpartnernr)
      VALUES (o.firmaberufnr, w.schuelerberufnr, o.zeitnr, o.ansprechpartnernr);
      n := n + 1;
    END IF;
  END LOOP;
  RETURN n;
END $$;

-- Class report (Lehrer/Lehrerreport.aspx: "Exec sp_lehrerdaten <lehrernr>"; 0: all
-- teachers): each active pupil of the teacher's active classes with each wish and, where
-- assigned, the place.
CREATE FUNCTION sp_lehrerdaten(nr integer DEFAULT 0)
RETURNS TABLE (lehrernr integer, lehrername text, klassenr integer, klasse varchar,
               schuelernr integer, schuelername text, stufe varchar, prioritaet integer,
               beruf varchar, firma varchar, strasse varchar, plz varchar, ort varchar,
               zeit varchar, reihenfolge integer, ansprechpartner text, telefon varchar)
LANGUAGE sql STABLE AS $$
  SELECT k.lehrernr, l.name || ' ' || l.vorname, k.klassenr, k.bezeichnung,
         s.schuelernr, s.name || ' ' || s.vorname, st.bezeichnung, sb.prioritaet,
         b.bezeichnung, f.namez1, f.strasse, f.plz, f.ort,
         ze.bezeichnung, ze.reihenfolge, ap.name || ' ' || ap.vorname, coalesce(ap.tel, f.tel)
  FROM klasse k
  JOIN schueler s ON s.klassenr = k.klassenr AND s.aktiv
  LEFT JOIN web_lehrer l ON l.lehrernr = k.lehrernr
  LEFT JOIN stufe st ON st.stufenr = s.klassentyp
  LEFT JOIN schuelerberuf sb ON sb.schuelernr = s.schuelernr AND sb.aktiv
  LEFT JOIN beruf b ON b.berufnr = sb.berufnr
  LEFT JOIN zuteilung z ON z.schuelerberufnr = sb.schuelerberufnr AND z.aktiv
  LEFT JOIN firmaberuf fb ON fb.firmaberufnr = z.firmaberufnr
  LEFT JOIN firma f ON f.firmanr = fb.firmanr
  LEFT JOIN zeiten ze ON ze.zeitnr = fb.zeitnr
  LEFT JOIN ansprechpartner ap ON ap.ansprechpartnernr = fb.ansprechpartnernr
  WHERE k.aktiv AND ($1 = 0 OR k.lehrernr = $1)
  ORDER BY k.bezeichnung, s.name, s.vorname, sb.prioritaet $$;

-- Report "Zuteilungen" (web_report, type SP): every active assignment.
CREATE FUNCTION sp_zuteilungen()
RETURNS TABLE (firma varchar, ort varchar, beruf varchar, zeit varchar, ansprechpartner text,
               schuelername text, klasse varchar, prioritaet integer)
LANGUAGE sql STABLE AS $$
  SELECT f.namez1, f.ort, b.bezeichnung, ze.bezeichnung, ap.name || ' ' || ap.vorname,
         s.name || ' ' || s.vorname, k.bezeichnung, sb.prioritaet
  FROM zuteilung z
  JOIN firmaberuf fb ON fb.firmaberufnr = z.firmaberufnr
  JOIN firma f ON f.firmanr = fb.firmanr
  JOIN schuelerberuf sb ON sb.schuelerberufnr = z.schuelerberufnr
  JOIN schueler s ON s.schuelernr = sb.schuelernr
  LEFT JOIN beruf b ON b.berufnr = fb.berufnr
  LEFT JOIN zeiten ze ON ze.zeitnr = fb.zeitnr
  LEFT JOIN ansprechpartner ap ON ap.ansprechpartnernr = fb.ansprechpartnernr
  LEFT JOIN klasse k ON k.klassenr = s.klassenr
  WHERE z.aktiv
  ORDER BY f.namez1, ze.reihenfolge, s.name $$;

-- Report "Freie Plätze" (web_report, type SP): active offers with places left.
CREATE FUNCTION sp_freie_plaetze()
RETURNS TABLE (firma varchar, ort varchar, beruf varchar, zeit varchar, stufe varchar,
               anzahl integer, frei integer)
LANGUAGE sql STABLE AS $$
  SELECT f.namez1, f.ort, b.bezeichnung, ze.bezeichnung, st.bezeichnung, fb.anzahl,
         freie_plaetze(fb.firmaberufnr)
  FROM firmaberuf fb
  JOIN firma f ON f.firmanr = fb.firmanr AND f.aktiv
  LEFT JOIN beruf b ON b.berufnr = fb.berufnr
  LEFT JOIN zeiten ze ON ze.zeitnr = fb.zeitnr
  LEFT JOIN stufe st ON st.stufenr = fb.klassenr
  WHERE fb.aktiv AND freie_plaetze(fb.firmaberufnr) > 0
  ORDER BY b.bezeichnung, f.namez1, ze.reihenfolge $$;

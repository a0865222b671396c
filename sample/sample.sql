-- Sample rows for the call bar, loaded after src/schema.sql; it empties the tables first.
USE HWINI;
DELETE FROM INI;
DELETE FROM Tapi_Anrufe;
INSERT INTO INI (Grp, Var, Wert) VALUES
  ('Optionen', 'TAPI_AnrufeAnzeigen', 'True'),
  ('Optionen', 'TAPI_Anruf_Fuehrende0Abschneiden', 'False'),
  ('Optionen', 'TAPI_Anruf_0049_enfernen', 'True'),
  ('Optionen', 'Tapi_Genau', 'False'),
  ('Optionen', 'TAPI_LineName', 'PN Testleitung'),
  ('Optionen', 'TAPI_Amt', '0'),
  ('Optionen', 'TAPI_MediaMode', '4'),
  ('Optionen', 'TAPI_PosX', '200'),
  ('Optionen', 'TAPI_PosY', '40'),
  ('Optionen', 'MitarbeiterNr', '7');

USE Adressen;
DELETE FROM Tapi_anrufeserver;
DELETE FROM Tapi_telidx;
DELETE FROM Mitarb;
INSERT INTO Mitarb (Nr, Grp, Matchcode, Name1, Buero) VALUES (7, 'Büro', 'HUBER', 'Anna Huber', 'Zentrale');
-- 071198765 is the collective number of Schreinerei Weber: 07119876512 is a direct-dial extension of it.
INSERT INTO Tapi_telidx (Tel, Adressart, AdressNr, AdressMatchcode, AdressKurztext, AdressMemo, Objekt, ObjektMemo, Sachbearbeiter) VALUES
  ('01701234567', 'Kunde', 1001, 'MUELLER', 'Müller, Stuttgart', '', 'Bad', 'Umbau Bad OG', 'HUBER'),
  ('071198765', 'Kunde', 1002, 'WEBER', 'Schreinerei Weber', '', '', '', 'HUBER'),
  ('089445566', 'Lieferant', 2001, 'HAGEMANN', 'Hagemann Sanitär', '', '', '', '');

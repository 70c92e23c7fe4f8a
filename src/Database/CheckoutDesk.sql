-- The tables of CheckoutDesk on a MariaDB server. DatabaseSchema.CreateTables runs each statement
-- of this file in turn, so every statement ends with a semicolon and no comment holds one.
-- Text keys compare exactly (utf8mb4_bin). A bill line is keyed by its bill and its position.

CREATE TABLE IF NOT EXISTS produkt (
  id VARCHAR(64) COLLATE utf8mb4_bin NOT NULL,
  name VARCHAR(255) NOT NULL DEFAULT '',
  preis DOUBLE NOT NULL DEFAULT 0,
  ek_preis DOUBLE NOT NULL DEFAULT 0,
  beschr TEXT NOT NULL DEFAULT '',
  lager VARCHAR(32) NOT NULL DEFAULT '0',
  mwst VARCHAR(16) NOT NULL DEFAULT '/',
  bild VARCHAR(1024) NOT NULL DEFAULT '',
  PRIMARY KEY (id)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS kunde (
  id VARCHAR(64) COLLATE utf8mb4_bin NOT NULL,
  name VARCHAR(255) NOT NULL DEFAULT '',
  vorname VARCHAR(255) NOT NULL DEFAULT '',
  email VARCHAR(255) NOT NULL DEFAULT '',
  telefon VARCHAR(64) NOT NULL DEFAULT '',
  mobil VARCHAR(64) NOT NULL DEFAULT '',
  gebdatum VARCHAR(64) NOT NULL DEFAULT '',
  strasse VARCHAR(255) NOT NULL DEFAULT '',
  plz VARCHAR(32) NOT NULL DEFAULT '',
  ort VARCHAR(255) NOT NULL DEFAULT '',
  land VARCHAR(255) NOT NULL DEFAULT '',
  bemerkungen TEXT NOT NULL DEFAULT '',
  status VARCHAR(255) NOT NULL DEFAULT '',
  bild VARCHAR(1024) NOT NULL DEFAULT '',
  anrede VARCHAR(64) NOT NULL DEFAULT '',
  PRIMARY KEY (id)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS ticket (
  tid VARCHAR(64) COLLATE utf8mb4_bin NOT NULL,
  status VARCHAR(255) NOT NULL DEFAULT '',
  kunde VARCHAR(255) NOT NULL DEFAULT '',
  PRIMARY KEY (tid)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS gutschein (
  vid VARCHAR(64) COLLATE utf8mb4_bin NOT NULL,
  betrag DOUBLE NOT NULL DEFAULT 0,
  von_kunde VARCHAR(255) NOT NULL DEFAULT '',
  fuer_kunde VARCHAR(255) NOT NULL DEFAULT '',
  ausgestellt VARCHAR(64) NOT NULL DEFAULT '',
  eingeloest VARCHAR(64) NOT NULL DEFAULT '',
  infinitely BOOLEAN NOT NULL DEFAULT 0,
  PRIMARY KEY (vid)
) DEFAULT CHARSET=utf8mb4;

-- User names are unique regardless of case: UserControl compares them with UPPER.
CREATE TABLE IF NOT EXISTS benutzer (
  name VARCHAR(255) COLLATE utf8mb4_bin NOT NULL,
  passwort VARCHAR(255) COLLATE utf8mb4_bin NOT NULL DEFAULT '',
  rang VARCHAR(64) COLLATE utf8mb4_bin NOT NULL DEFAULT '',
  PRIMARY KEY (name)
) DEFAULT CHARSET=utf8mb4;

-- Open bills, listed in the order they were made (seq), and their lines.
CREATE TABLE IF NOT EXISTS rechnung (
  seq INT NOT NULL AUTO_INCREMENT,
  rid VARCHAR(255) COLLATE utf8mb4_bin NOT NULL,
  rnr VARCHAR(64) NOT NULL DEFAULT '',
  kunde VARCHAR(255) NOT NULL DEFAULT '',
  clear_after_pay BOOLEAN NOT NULL DEFAULT 0,
  PRIMARY KEY (rid),
  UNIQUE KEY (seq)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS rechnung_produkt (
  rid VARCHAR(255) COLLATE utf8mb4_bin NOT NULL,
  pos INT NOT NULL,
  produkt_id VARCHAR(255) NOT NULL DEFAULT '',
  name VARCHAR(255) NOT NULL DEFAULT '',
  preis DOUBLE NOT NULL DEFAULT 0,
  ek_preis DOUBLE NOT NULL DEFAULT 0,
  beschr TEXT NOT NULL DEFAULT '',
  lager VARCHAR(32) NOT NULL DEFAULT '',
  mwst VARCHAR(16) NOT NULL DEFAULT '',
  bild VARCHAR(1024) NOT NULL DEFAULT '',
  erledigt BOOLEAN NOT NULL DEFAULT 0,
  amount DOUBLE NOT NULL DEFAULT 1,
  overall_price DOUBLE NOT NULL DEFAULT 0,
  PRIMARY KEY (rid, pos)
) DEFAULT CHARSET=utf8mb4;

-- Paid bills: OldBillControl.insertBill writes one at each payment in database mode.
CREATE TABLE IF NOT EXISTS alte_rechnung (
  id INT NOT NULL AUTO_INCREMENT,
  rnr VARCHAR(64) COLLATE utf8mb4_bin NOT NULL DEFAULT '',
  rid VARCHAR(255) NOT NULL DEFAULT '',
  kunde VARCHAR(255) COLLATE utf8mb4_bin NOT NULL DEFAULT '',
  datum DATETIME NOT NULL,
  benutzer VARCHAR(255) NOT NULL DEFAULT '',
  methode VARCHAR(16) NOT NULL DEFAULT '',
  station VARCHAR(255) NOT NULL DEFAULT '',
  PRIMARY KEY (id),
  KEY (rnr),
  KEY (kunde),
  KEY (datum)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS alte_rechnung_produkt (
  alte_rechnung_id INT NOT NULL,
  pos INT NOT NULL,
  produkt_id VARCHAR(255) NOT NULL DEFAULT '',
  name VARCHAR(255) NOT NULL DEFAULT '',
  preis DOUBLE NOT NULL DEFAULT 0,
  ek_preis DOUBLE NOT NULL DEFAULT 0,
  beschr TEXT NOT NULL DEFAULT '',
  lager VARCHAR(32) NOT NULL DEFAULT '',
  mwst VARCHAR(16) NOT NULL DEFAULT '',
  bild VARCHAR(1024) NOT NULL DEFAULT '',
  erledigt BOOLEAN NOT NULL DEFAULT 0,
  amount DOUBLE NOT NULL DEFAULT 1,
  overall_price DOUBLE NOT NULL DEFAULT 0,
  PRIMARY KEY (alte_rechnung_id, pos)
) DEFAULT CHARSET=utf8mb4;

-- Collective bills (Sammelrechnungen) and the lines added to them.
CREATE TABLE IF NOT EXISTS sammelrechnung (
  seq INT NOT NULL AUTO_INCREMENT,
  rid VARCHAR(255) COLLATE utf8mb4_bin NOT NULL,
  rnr VARCHAR(64) NOT NULL DEFAULT '',
  kunde VARCHAR(255) NOT NULL DEFAULT '',
  clear_after_pay BOOLEAN NOT NULL DEFAULT 1,
  PRIMARY KEY (rid),
  UNIQUE KEY (seq)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS sammelrechnung_produkt (
  rid VARCHAR(255) COLLATE utf8mb4_bin NOT NULL,
  pos INT NOT NULL,
  produkt_id VARCHAR(255) NOT NULL DEFAULT '',
  name VARCHAR(255) NOT NULL DEFAULT '',
  preis DOUBLE NOT NULL DEFAULT 0,
  ek_preis DOUBLE NOT NULL DEFAULT 0,
  beschr TEXT NOT NULL DEFAULT '',
  lager VARCHAR(32) NOT NULL DEFAULT '',
  mwst VARCHAR(16) NOT NULL DEFAULT '',
  bild VARCHAR(1024) NOT NULL DEFAULT '',
  erledigt BOOLEAN NOT NULL DEFAULT 0,
  amount DOUBLE NOT NULL DEFAULT 1,
  overall_price DOUBLE NOT NULL DEFAULT 0,
  PRIMARY KEY (rid, pos)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS schnellzugriff (
  pid VARCHAR(64) COLLATE utf8mb4_bin NOT NULL,
  height INT NOT NULL DEFAULT 100,
  width INT NOT NULL DEFAULT 100,
  x INT NOT NULL DEFAULT 0,
  y INT NOT NULL DEFAULT 0,
  PRIMARY KEY (pid)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS tischuebersicht (
  id INT NOT NULL AUTO_INCREMENT,
  tid VARCHAR(255) NOT NULL DEFAULT '',
  height INT NOT NULL DEFAULT 100,
  width INT NOT NULL DEFAULT 100,
  x INT NOT NULL DEFAULT 0,
  y INT NOT NULL DEFAULT 0,
  PRIMARY KEY (id)
) DEFAULT CHARSET=utf8mb4;

-- One row (id 1) holds the last bill number given out, for all tills.
CREATE TABLE IF NOT EXISTS rechnungsnummer (
  id TINYINT NOT NULL,
  letzte_nummer BIGINT NOT NULL DEFAULT 0,
  PRIMARY KEY (id)
);

-- Calls from the order terminal: typ 1 asks for payment, typ 2 for staff help.
CREATE TABLE IF NOT EXISTS spezialnachricht (
  record_id INT NOT NULL AUTO_INCREMENT,
  sender VARCHAR(255) NOT NULL DEFAULT '',
  typ INT NOT NULL DEFAULT 0,
  erstellt DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (record_id)
) DEFAULT CHARSET=utf8mb4;

-- The chat between the tills, in the order it was sent.
CREATE TABLE IF NOT EXISTS nachricht (
  id INT NOT NULL AUTO_INCREMENT,
  clientname VARCHAR(255) NOT NULL DEFAULT '',
  text TEXT NOT NULL DEFAULT '',
  zeitpunkt VARCHAR(64) NOT NULL DEFAULT '',
  PRIMARY KEY (id)
) DEFAULT CHARSET=utf8mb4;

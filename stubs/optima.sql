-- Stand-in database of the accounting system (a host program that is not rebuilt here): PostgreSQL in place
-- of its SQL Server. Schema cdn with the tables that Form1's SQL and filters and the stand-in's classes name,
-- and a seed of a few companies, contractors, products and one warehouse. Loaded by start-db.sh.
CREATE SCHEMA cdn;
CREATE TABLE cdn.Firma (Fir_Numer int PRIMARY KEY, Fir_Wartosc varchar(50));
CREATE TABLE cdn.Bazy (Baz_BazID serial PRIMARY KEY, Baz_Nazwa varchar(100) NOT NULL UNIQUE);
CREATE TABLE cdn.Kontrahenci (Knt_KntID serial PRIMARY KEY,
  Knt_Kod varchar(50) NOT NULL, Knt_Nazwa1 varchar(50), Knt_Nazwa2 varchar(50), Knt_Nazwa3 varchar(50),
  Knt_NipKraj varchar(2) NOT NULL DEFAULT '', Knt_Nip varchar(20) NOT NULL DEFAULT '', Knt_NipPelny varchar(22) NOT NULL DEFAULT '',
  Knt_Ulica varchar(100), Knt_KodPocztowy varchar(10), Knt_Miasto varchar(50), Knt_Kraj varchar(50));
CREATE TABLE cdn.Magazyny (Mag_MagID serial PRIMARY KEY, Mag_Symbol varchar(20) NOT NULL, Mag_Nazwa varchar(50));
CREATE TABLE cdn.Towary (Twr_TwrID serial PRIMARY KEY, Twr_Kod varchar(50) NOT NULL UNIQUE, Twr_Nazwa varchar(255),
  Twr_Stawka numeric(5,2), Twr_StawkaZak numeric(5,2), Twr_Flaga int, Twr_FlagaZak int, Twr_Produkt int, Twr_Typ int,
  Twr_EAN varchar(20), Twr_JM varchar(10));
CREATE TABLE cdn.DokumentyHaMag (Dok_DokID serial PRIMARY KEY, Dok_Rodzaj int, Dok_TypDokumentu int, Dok_PodmiotTyp int,
  Dok_PodmiotID int NOT NULL REFERENCES cdn.Kontrahenci, Dok_NumerPelnyPrw varchar(50), Dok_MagZrdID int NOT NULL REFERENCES cdn.Magazyny,
  Dok_DataDok date, Dok_DataSprzedazy date, Dok_DataWys date);
CREATE TABLE cdn.ElementyHaMag (Ele_EleID serial PRIMARY KEY, Ele_DokID int NOT NULL REFERENCES cdn.DokumentyHaMag,
  Ele_TwrID int REFERENCES cdn.Towary, Ele_TowarNazwa varchar(255), Ele_Ilosc numeric(15,4), Ele_CenaT numeric(15,2),
  Ele_Stawka numeric(5,2), Ele_Flaga int);

INSERT INTO cdn.Firma VALUES (1494, '1');
INSERT INTO cdn.Bazy (Baz_Nazwa) VALUES ('Firma Demo'), ('Hurtownia Test');
INSERT INTO cdn.Kontrahenci (Knt_Kod, Knt_Nazwa1, Knt_NipKraj, Knt_Nip, Knt_NipPelny, Knt_Ulica, Knt_KodPocztowy, Knt_Miasto, Knt_Kraj) VALUES
  ('!NIEOKREŚLONY!', '!NIEOKREŚLONY!', '', '', '', '', '', '', ''),
  ('ABC', 'ABC Sp. z o.o.', 'PL', '1111111111', 'PL1111111111', 'Długa 1', '00-001', 'Warszawa', 'Polska'),
  ('KOWALSKI', 'Jan Kowalski', '', '2222222222', '2222222222', 'Krótka 2', '30-002', 'Kraków', 'Polska');
INSERT INTO cdn.Magazyny (Mag_Symbol, Mag_Nazwa) VALUES ('MAGAZYN', 'Magazyn główny');
INSERT INTO cdn.Towary (Twr_Kod, Twr_Nazwa, Twr_Stawka, Twr_StawkaZak, Twr_Flaga, Twr_FlagaZak, Twr_Produkt, Twr_Typ, Twr_EAN, Twr_JM) VALUES
  ('T1', 'Towar pierwszy (stara nazwa)', 23, 23, 0, 0, 0, 1, '5900000000011', 'SZT'),
  ('T2', 'Towar drugi', 8, 8, 0, 0, 0, 1, '', 'LITR');

-- Tables and field layouts of the Datanorm import. Plain T-SQL without GO, so that it runs as it
-- is on SQL Server and on the stand-in in stubs/SqlServer.
CREATE TABLE Datanorm_Fehler (ZeilenNr int, SatzArt nchar(1), FehlerNr smallint,
    Beschreibung nvarchar(4000), Zeile nvarchar(4000));

-- One row for each field after the record letter. FeldNr gives the order, DatenTyp is 1 text,
-- 2 numeric, 3 numeric with two implied decimals, 4 with three; Länge is the width in the
-- Datanorm 3 record (the widths of one record fill columns 2 to 128) and the longest Datanorm 4 value.
CREATE TABLE Datanorm_Struktur (SatzID int NOT NULL, FeldNr varchar(2) NOT NULL, DatenTyp int NOT NULL,
    Länge int NOT NULL, Bezeichnung varchar(50) NULL, DefaultWert varchar(50) NULL);

CREATE TABLE DataHauptSatz_1 (SatzKennZeichen varchar(1), VerarbeitungsKz varchar(1), Artikelnummer varchar(15),
    TextKz varchar(50), KurzText1 varchar(40), KurzText2 varchar(40), PreisKz tinyint, PreisEinheit tinyint,
    MengenEinheit varchar(4), Preis float, RabattGruppe varchar(4), WarenHauptGruppe varchar(3),
    LangtextSchlüssel varchar(8));
CREATE TABLE DataHauptSatz_2 (SatzKennZeichen varchar(1), VerarbeitungsKz varchar(1), Artikelnummer varchar(15),
    MatchCode varchar(15), AlternativeArtikelNr varchar(15), KatalogSeite varchar(6), CU varchar(1),
    CU_Kz smallint, Cu_Gewicht float, EuroArtikelNr varchar(13), AnbindungsNr varchar(12),
    WarenGruppe varchar(10), KostenArt smallint, VerpackungsMenge smallint, RevKürzel varchar(4),
    RevNummer varchar(17));
CREATE TABLE DataTexte (SatzKennZeichen varchar(1), VerarbeitungsKz varchar(1), TextNummer varchar(8),
    Filler_1 varchar(7), ZeilenNummer_1 smallint, Filler_2 varchar(9), Text_1 varchar(40),
    ZeilenNummer_2 smallint, Filler_3 varchar(9), Text_2 varchar(40));
CREATE TABLE DataDimension (SatzKennZeichen varchar(1), VerarbeitungsKz varchar(1), Artikelnummer varchar(15),
    ZeilenNummer_1 smallint, UnterKenn varchar(1), LangTextNummer_1 varchar(8), DimensionsText_1 varchar(40),
    ZeilenNummer_2 smallint, KennZeichen varchar(1), LangTextNummer_2 varchar(8), DimensionsText_2 varchar(40));
CREATE TABLE DataLeistungArbeit (SatzKennZeichen varchar(1), VerarbeitungsKz varchar(1), KennZeichen varchar(15),
    ArtikelNummer varchar(15), Merker2 smallint, Merker3 smallint, Zeit float);
CREATE TABLE DataPreisAenderung (SatzKennZeichen varchar(1), VerarbeitungsKz varchar(1), ArtikelNummer varchar(15),
    PreisKz_1 tinyint, Preis_1 float, RabattKz_1 tinyint, Rabatt_1 varchar(4), RabattKz_2 tinyint,
    Rabatt_2 float, RabattKz_3 tinyint, Rabatt_3 float);
CREATE TABLE DataRabatt (SatzKennZeichen varchar(1), Filler1 varchar(1), RabattGruppe varchar(4),
    RabattKennZeichen varchar(1), Rabatt float, Bezeichnung varchar(40));
CREATE TABLE DataHauptWarenGruppe (SatzKennZeichen varchar(1), Filler1 varchar(1), HauptWarenGruppe varchar(3),
    Bezeichnung varchar(40));
CREATE TABLE DataWarenGruppe (SatzKennZeichen varchar(1), Filler1 varchar(1), HauptWarenGruppe varchar(3),
    Filler2 varchar(40), WarenGruppe varchar(10), Bezeichnung varchar(40));
CREATE TABLE DataStaffelRohZuAbschlag_2 (SatzKennZeichen varchar(1), VerarbeitungsKz varchar(1),
    ArtikelNummer varchar(15), LfdSatzNummer smallint, BearbeitugsMerker tinyint, RohstoffMerker varchar(2),
    BezugsPreis float, UmrechnungsFaktor_1 float, Gewicht float, UmrechnungsFaktor_2 float);
CREATE TABLE DataSetSatz (SatzKennZeichen varchar(1), VerarbeitungsKz varchar(1), SetSatzNummer varchar(50),
    ZeilenNummer tinyint, SetMerker varchar(1), MatchCode varchar(15), [Text] varchar(28),
    AufrufMerker varchar(1), ArtikelNr varchar(15), Menge float);

INSERT INTO Datanorm_Struktur (SatzID, FeldNr, DatenTyp, Länge, Bezeichnung) VALUES
-- 2: A (Artikel)
(2, '01', 1, 1, 'VerarbeitungsKz'), (2, '02', 1, 15, 'Artikelnummer'), (2, '03', 1, 2, 'TextKz'),
(2, '04', 1, 40, 'KurzText1'), (2, '05', 1, 40, 'KurzText2'), (2, '06', 2, 1, 'PreisKz'),
(2, '07', 2, 1, 'PreisEinheit'), (2, '08', 1, 4, 'MengenEinheit'), (2, '09', 3, 8, 'Preis'),
(2, '10', 1, 4, 'RabattGruppe'), (2, '11', 1, 3, 'WarenHauptGruppe'), (2, '12', 1, 8, 'LangtextSchlüssel'),
-- 3: B (Artikel, zweiter Satz)
(3, '01', 1, 1, 'VerarbeitungsKz'), (3, '02', 1, 15, 'Artikelnummer'), (3, '03', 1, 15, 'MatchCode'),
(3, '04', 1, 15, 'AlternativeArtikelNr'), (3, '05', 1, 6, 'KatalogSeite'), (3, '06', 1, 1, 'CU'),
(3, '07', 2, 2, 'CU_Kz'), (3, '08', 4, 8, 'CU_Gewicht'), (3, '09', 1, 13, 'EuroArtikelNr'),
(3, '10', 1, 12, 'AnbindungsNr'), (3, '11', 1, 10, 'WarenGruppe'), (3, '12', 2, 4, 'KostenArt'),
(3, '13', 2, 4, 'VerpackungsMenge'), (3, '14', 1, 4, 'RevKürzel'), (3, '15', 1, 17, 'RevNummer'),
-- 4: T/E (Texte)
(4, '01', 1, 1, 'VerarbeitungsKz'), (4, '02', 1, 8, 'TextNummer'), (4, '03', 1, 7, 'Filler_1'),
(4, '04', 2, 5, 'ZeilenNummer_1'), (4, '05', 1, 9, 'Filler_2'), (4, '06', 1, 40, 'Text_1'),
(4, '07', 2, 5, 'ZeilenNummer_2'), (4, '08', 1, 9, 'Filler_3'), (4, '09', 1, 43, 'Text_2'),
-- 5: D (Dimension)
(5, '01', 1, 1, 'VerarbeitungsKz'), (5, '02', 1, 15, 'ArtikelNummer'), (5, '03', 2, 5, 'ZeilenNummer_1'),
(5, '04', 1, 1, 'UnterKenn'), (5, '05', 1, 8, 'LangTextNummer_1'), (5, '06', 1, 40, 'DimensionsText_1'),
(5, '07', 2, 5, 'ZeilenNummer_2'), (5, '08', 1, 1, 'KennZeichen'), (5, '09', 1, 8, 'LangTextNummer_2'),
(5, '10', 1, 43, 'DimensionsText_2'),
-- 7: C ARBEIT-1 (Leistung)
(7, '01', 1, 1, 'VerarbeitungsKz'), (7, '02', 1, 15, 'KennZeichen'), (7, '03', 1, 15, 'ArtikelNummer'),
(7, '04', 2, 5, 'Merker2'), (7, '05', 2, 5, 'Merker3'), (7, '06', 2, 86, 'Zeit'),
-- 8: P (Preisänderung), three blocks of nine fields
(8, '01', 1, 1, 'VerarbeitungsKz'),
(8, '02', 1, 15, 'ArtikelNummer'), (8, '03', 2, 1, 'PreisKz'), (8, '04', 3, 9, 'Preis'),
(8, '05', 2, 1, 'RabattKz_1'), (8, '06', 2, 4, 'Rabatt_1'), (8, '07', 2, 1, 'RabattKz_2'),
(8, '08', 3, 5, 'Rabatt_2'), (8, '09', 2, 1, 'RabattKz_3'), (8, '10', 3, 5, 'Rabatt_3'),
(8, '11', 1, 15, 'ArtikelNummer'), (8, '12', 2, 1, 'PreisKz'), (8, '13', 3, 9, 'Preis'),
(8, '14', 2, 1, 'RabattKz_1'), (8, '15', 2, 4, 'Rabatt_1'), (8, '16', 2, 1, 'RabattKz_2'),
(8, '17', 3, 5, 'Rabatt_2'), (8, '18', 2, 1, 'RabattKz_3'), (8, '19', 3, 5, 'Rabatt_3'),
(8, '20', 1, 15, 'ArtikelNummer'), (8, '21', 2, 1, 'PreisKz'), (8, '22', 3, 9, 'Preis'),
(8, '23', 2, 1, 'RabattKz_1'), (8, '24', 2, 4, 'Rabatt_1'), (8, '25', 2, 1, 'RabattKz_2'),
(8, '26', 3, 5, 'Rabatt_2'), (8, '27', 2, 1, 'RabattKz_3'), (8, '28', 3, 5, 'Rabatt_3'),
-- 9: R (Rabatt)
(9, '01', 1, 1, 'Filler1'), (9, '02', 1, 4, 'RabattGruppe'), (9, '03', 1, 1, 'RabattKennZeichen'),
(9, '04', 3, 5, 'Rabatt'), (9, '05', 1, 116, 'Bezeichnung'),
-- 10: S Hauptwarengruppe
(10, '01', 1, 1, 'Filler1'), (10, '02', 1, 3, 'HauptWarenGruppe'), (10, '03', 1, 123, 'Bezeichnung'),
-- 11: S Warengruppe
(11, '01', 1, 1, 'Filler1'), (11, '02', 1, 3, 'HauptWarenGruppe'), (11, '03', 1, 40, 'Filler2'),
(11, '04', 1, 10, 'WarenGruppe'), (11, '05', 1, 73, 'Bezeichnung'),
-- 12: Z (Rohstoffzu-/abschlag)
(12, '01', 1, 1, 'VerarbeitungsKz'), (12, '02', 1, 15, 'ArtikelNummer'), (12, '03', 2, 5, 'LfdSatzNummer'),
(12, '04', 2, 1, 'BearbeitungsMerker'), (12, '05', 1, 2, 'RohstoffMerker'), (12, '06', 3, 9, 'BezugsPreis'),
(12, '07', 4, 9, 'UmrechnungsFaktor_1'), (12, '08', 4, 9, 'Gewicht'), (12, '09', 4, 76, 'UmrechnungsFaktor_2'),
-- 13: J (Set)
(13, '01', 1, 1, 'VerarbeitungsKz'), (13, '02', 1, 50, 'SetSatzNummer'), (13, '03', 2, 3, 'ZeilenNummer'),
(13, '04', 1, 1, 'SetMerker'), (13, '05', 1, 15, 'MatchCode'), (13, '06', 1, 28, 'Text'),
(13, '07', 1, 1, 'AufrufMerker'), (13, '08', 1, 15, 'ArtikelNr'), (13, '09', 3, 13, 'Menge');

-- Stand-in for the ERP's SQL Server database (firma_demo), NOT the real thing: a PostgreSQL 15 script with the
-- tables, views and functions the program reads, T-SQL compatibility objects and a small deterministic data set.
-- Loaded by stubs/start-standin (psql -v ON_ERROR_STOP=1, role sa) into the current database; the program's
-- T-SQL reaches it through the TDS front's rewrite. Everything is unquoted in schema dbo, so the program's
-- mixed-case names fold to the same lower-case names. Only columns the program (or its stand-in classes) uses.
-- Expected report figures for tests: comment block at the end of this file.
SET search_path = dbo, public;
SET client_min_messages = warning;

DROP SCHEMA IF EXISTS dbo CASCADE;
CREATE SCHEMA dbo;
DO $$ BEGIN EXECUTE format('ALTER DATABASE %I SET search_path = dbo, public', current_database()); END $$;

-- ============================================================ T-SQL compatibility objects
-- string concatenation with +  (NULL + 'x' stays NULL, as with CONCAT_NULL_YIELDS_NULL)
CREATE FUNCTION dbo.textplus(text, text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1 || $2';
CREATE OPERATOR dbo.+ (LEFTARG = text, RIGHTARG = text, FUNCTION = dbo.textplus);
CREATE FUNCTION dbo.getdate() RETURNS timestamp LANGUAGE sql STABLE AS 'SELECT localtimestamp(3)';
-- only equality of list key and data key matters; upper/rtrim act like a case-insensitive collation
CREATE FUNCTION dbo.checksum(text) RETURNS int LANGUAGE sql IMMUTABLE STRICT AS 'SELECT hashtext(upper(rtrim($1)))';
-- the front rewrites DATEADD(DD, n, x) to DATEADD('dd', n, x)
CREATE FUNCTION dbo.dateadd(text, int, timestamp) RETURNS timestamp LANGUAGE sql IMMUTABLE AS
  $$SELECT CASE WHEN lower($1) IN ('dd', 'd', 'day') THEN $3 + make_interval(days => $2) END$$;
CREATE FUNCTION dbo.isnull(anycompatible, anycompatible) RETURNS anycompatible LANGUAGE sql IMMUTABLE AS 'SELECT COALESCE($1, $2)';

-- ============================================================ company, version, users, session, licence
CREATE TABLE dbo.pd_Podmiot (pd_Id int PRIMARY KEY, pd_Nazwa varchar(255) NOT NULL, pd_NIP varchar(20));
CREATE TABLE dbo.ins_Wersja (wer_Numer int NOT NULL);
-- uz_Id 1 is the boss; passwords are kept plainly (the stand-in login compares them as they are)
CREATE TABLE dbo.pd_Uzytkownik (uz_Id int PRIMARY KEY, uz_Identyfikator varchar(20) NOT NULL, uz_Imie varchar(20),
  uz_Nazwisko varchar(50), uz_Haslo varchar(100), uz_Status int NOT NULL DEFAULT 1);
CREATE TABLE dbo.pd_Sesja (ses_Id serial PRIMARY KEY, ses_IdUzytkownika int, ses_IdAplikacji int,
  ses_Start timestamp DEFAULT localtimestamp);
CREATE TABLE dbo.ralsaza_licencja (lic_PrgId int, lic_Klucz varchar(255));

-- ============================================================ dictionaries
CREATE TABLE dbo.sl_Magazyn (mag_Id int PRIMARY KEY, mag_Symbol varchar(3) NOT NULL, mag_Nazwa varchar(50) NOT NULL,
  mag_Status int NOT NULL DEFAULT 1);
-- a row hides warehouse pf_IdObiektu from user pf_IdUzytkownika in the warehouse picker
CREATE TABLE dbo.sl_MagazynProfil (pf_IdObiektu int NOT NULL, pf_IdUzytkownika int NOT NULL);
CREATE TABLE dbo.sl_GrupaKh (grk_Id int PRIMARY KEY, grk_Nazwa varchar(50) NOT NULL);
CREATE TABLE dbo.sl_CechaKh (ckh_Id int PRIMARY KEY, ckh_Nazwa varchar(50) NOT NULL);
CREATE TABLE dbo.sl_CrmBranza (bra_Id int PRIMARY KEY, bra_Nazwa varchar(50) NOT NULL);
CREATE TABLE dbo.sl_CrmRegion (reg_Id int PRIMARY KEY, reg_Nazwa varchar(50) NOT NULL);
CREATE TABLE dbo.sl_Wojewodztwo (woj_Id int PRIMARY KEY, woj_Nazwa varchar(50) NOT NULL);
CREATE TABLE dbo.sl_GrupaTw (grt_Id int PRIMARY KEY, grt_Nazwa varchar(50) NOT NULL);
CREATE TABLE dbo.sl_CechaTw (ctw_Id int PRIMARY KEY, ctw_Nazwa varchar(50) NOT NULL);
CREATE TABLE dbo.sl_ModelTw (mdt_Id int PRIMARY KEY, mdt_Nazwa varchar(50) NOT NULL);
CREATE TABLE dbo.sl_Kategoria (kat_Id int PRIMARY KEY, kat_Nazwa varchar(50) NOT NULL);
CREATE TABLE dbo.sl_Waluta (wl_Id int PRIMARY KEY, wl_Symbol varchar(3) NOT NULL, wl_Nazwa varchar(50) NOT NULL);

-- ============================================================ contractors
-- kh_Rodzaj 0 supplier+customer, 1 supplier, 2 customer; kh_Osoba true = person
CREATE TABLE dbo.kh__Kontrahent (kh_Id int PRIMARY KEY, kh_Symbol varchar(20) NOT NULL, kh_Rodzaj int NOT NULL DEFAULT 0,
  kh_Osoba boolean NOT NULL DEFAULT false, kh_Zablokowany boolean NOT NULL DEFAULT false,
  kh_Jednorazowy boolean NOT NULL DEFAULT false, kh_Potencjalny boolean NOT NULL DEFAULT false,
  kh_IdGrupa int, kh_IdOpiekun int, kh_IdBranza int, kh_IdRegion int, kh_Uwagi varchar(1000), kh_EMail varchar(255));
-- adr_TypAdresu 1 = main address of contractor adr_IdObiektu (producers are contractors too), 2 = delivery address
CREATE TABLE dbo.adr__Ewid (adr_Id int PRIMARY KEY, adr_IdObiektu int NOT NULL, adr_TypAdresu int NOT NULL,
  adr_Symbol varchar(20), adr_Nazwa varchar(50), adr_NazwaPelna varchar(255), adr_Adres varchar(60),
  adr_Miejscowosc varchar(40), adr_Kod varchar(8), adr_NIP varchar(20), adr_Telefon varchar(35), adr_IdWojewodztwo int);
CREATE TABLE dbo.kh_CechaKh (ck_IdKhnt int NOT NULL, ck_IdCecha int NOT NULL);

-- ============================================================ products
-- tw_Rodzaj 1 goods, 2 service, 4 packaging, 8 set, 16 fee; tw_IdProducenta -> kh_Id
CREATE TABLE dbo.tw__Towar (tw_Id int PRIMARY KEY, tw_Symbol varchar(20) NOT NULL, tw_Nazwa varchar(50) NOT NULL,
  tw_Opis varchar(255), tw_DostSymbol varchar(20), tw_JednMiary varchar(10), tw_PodstKodKresk varchar(20),
  tw_Uwagi varchar(255), tw_Rodzaj int NOT NULL DEFAULT 1, tw_Zablokowany boolean NOT NULL DEFAULT false,
  tw_IdGrupa int, tw_IdProducenta int);
CREATE TABLE dbo.tw_CechaTw (cht_IdTowar int NOT NULL, cht_IdCecha int NOT NULL);
CREATE TABLE dbo.sl_ModelTowar (mtw_IdTowar int NOT NULL, mtw_IdModel int NOT NULL);
CREATE TABLE dbo.tw_ZdjecieTw (zd_Id int PRIMARY KEY, zd_IdTowar int NOT NULL, zd_Zdjecie bytea,
  zd_Glowne boolean NOT NULL DEFAULT false);

-- ============================================================ custom fields (pwd_TypObiektu -12 contractors, -14 products)
-- pwp_Pole names the pw_Dane column, spelled as the program tests it (pwd_Tekst*, pwd_Data*, pwd_Liczba*, pwd_Kwota*)
CREATE TABLE dbo.pw_Pole (pwp_Id int PRIMARY KEY, pwp_TypObiektu int NOT NULL, pwp_Nazwa varchar(50) NOT NULL,
  pwp_Pole varchar(30) NOT NULL);
CREATE TABLE dbo.pw_Dane (pwd_IdObiektu int NOT NULL, pwd_TypObiektu int NOT NULL,
  pwd_Tekst01 varchar(100), pwd_Tekst02 varchar(100), pwd_Data01 timestamp, pwd_Liczba01 int, pwd_Kwota01 numeric(19,4),
  PRIMARY KEY (pwd_IdObiektu, pwd_TypObiektu));

-- ============================================================ flags (flg_IdGrupy 18 contractors, 19 products)
CREATE TABLE dbo.fl__Flagi (flg_Id int PRIMARY KEY, flg_IdGrupy int NOT NULL, flg_Numer int NOT NULL, flg_Text varchar(30) NOT NULL);
CREATE TABLE dbo.fl_Wartosc (flw_IdObiektu int NOT NULL, flw_IdGrupyFlag int NOT NULL, flw_IdFlagi int NOT NULL,
  flw_Komentarz varchar(255));

-- ============================================================ documents
CREATE TABLE dbo.dok_DokumentDefiniowalny (dd_Id int PRIMARY KEY, dd_Nazwa varchar(50) NOT NULL, dd_Skrot varchar(10) NOT NULL,
  dd_DokTyp int NOT NULL, dd_DokPodtyp int NOT NULL);
-- contractor search ("instynkt") settings per document type
CREATE TABLE dbo.dok_Parametr (dkp_Typ int NOT NULL, dkp_Podtyp int NOT NULL, dkp_InsxKhSortuj boolean,
  dkp_InsxKhWarunekAnd boolean, dkp_InsxLiczbaPozKh int, dkp_InsxKhRodzaj int, PRIMARY KEY (dkp_Typ, dkp_Podtyp));
-- dok_Typ 1 FZ, 2 FS, 3 RZ, 4 RS, 5 KFZ, 6 KFS, 10 PZ, 11 WZ, 14 ZW, 15 ZD, 16 ZK, 21 PA, 35 ZPZ, 36 ZWZ, 62 FM;
-- dok_Status 2 = left out of every summary; dok_Waluta = sl_Waluta.wl_Symbol; dok_KwWartosc = gross value;
-- dok_Wystawil / dok_Odebral = "Imię Nazwisko" of a user, as text
CREATE TABLE dbo.dok__Dokument (dok_Id int PRIMARY KEY, dok_Typ int NOT NULL, dok_Podtyp int NOT NULL DEFAULT 0,
  dok_Status int NOT NULL DEFAULT 1, dok_MagId int, dok_Nr int, dok_NrPelny varchar(30), dok_DataWyst timestamp,
  dok_DataZakonczenia timestamp, dok_PlatTermin timestamp, dok_PlatnikId int, dok_OdbiorcaId int, dok_KatId int,
  dok_Waluta varchar(3), dok_WalutaKurs numeric(18,4), dok_WalutaLiczbaJednostek int,
  dok_KwWartosc numeric(19,4) NOT NULL DEFAULT 0, dok_DefiniowalnyId int, dok_Wystawil varchar(40), dok_Odebral varchar(40));
-- a position belongs to its trade document (ob_DokHanId: FS, FZ, KFS, PA, ZK) and to its warehouse document
-- (ob_DokMagId: WZ, PZ; a receipt PA is its own); ob_TowId NULL = one-off service described in ob_Opis;
-- ob_Znak -1 on corrections; ob_WartNetto = net value in PLN; ob_WartMag = purchase value of the goods moved
CREATE TABLE dbo.dok_Pozycja (ob_Id int PRIMARY KEY, ob_DokHanId int, ob_DokMagId int, ob_TowId int,
  ob_TowRodzaj int NOT NULL DEFAULT 1, ob_Znak smallint NOT NULL DEFAULT 1, ob_Opis varchar(255),
  ob_IloscMag numeric(19,4) NOT NULL DEFAULT 0, ob_WartNetto numeric(19,4) NOT NULL DEFAULT 0,
  ob_WartMag numeric(19,4) NOT NULL DEFAULT 0);
-- stock movements: a receipt row (mr_DoId NULL) opens series mr_SeriaId; an issue row (mr_SeriaId NULL) takes
-- mr_Ilosc from the receipt row mr_DoId; mr_PozId = the dok_Pozycja that moved the goods
CREATE TABLE dbo.dok_MagRuch (mr_Id int PRIMARY KEY, mr_DoId int, mr_SeriaId int, mr_TowId int NOT NULL, mr_MagId int,
  mr_PozId int, mr_Ilosc numeric(19,4) NOT NULL, mr_Data timestamp NOT NULL);
-- purchase price history of a series; the newest row by (mw_Data, mw_PozId) dated <= a day is the price on that day
CREATE TABLE dbo.dok_MagWart (mw_SeriaId int NOT NULL, mw_PozId int NOT NULL, mw_Data timestamp NOT NULL,
  mw_Cena numeric(19,4) NOT NULL);

-- settlements: nzf_Zrodlo 3 = from a document, nzf_Podtyp 1 receivable / 2 liability; payments in nz_FinanseSplata
CREATE TABLE dbo.nz__Finanse (nzf_Id int PRIMARY KEY, nzf_IdDokumentAuto int, nzf_Zrodlo int NOT NULL, nzf_Podtyp int NOT NULL,
  nzf_TerminPlatnosci timestamp, nzf_Wartosc numeric(19,4) NOT NULL);
CREATE TABLE dbo.nz_FinanseSplata (nzs_Id int PRIMARY KEY, nzs_IdFinanse int NOT NULL, nzs_Data timestamp NOT NULL,
  nzs_Kwota numeric(19,4) NOT NULL);

-- ============================================================ the program's own tables (must pre-exist, see sql-surface 1.5)
CREATE TABLE dbo.ins_Ident (ido_Nazwa varchar(50) PRIMARY KEY, ido_Wartosc int NOT NULL, ido_MinIdValue int NOT NULL DEFAULT 0);
CREATE TABLE dbo.ralsaza_konfiguracja (konf_id int NOT NULL CONSTRAINT PK___gkonf_id PRIMARY KEY, konf_prgId int NOT NULL,
  konf_konfId int NOT NULL,
  konf_int1 int, konf_int2 int, konf_int3 int, konf_int4 int, konf_int5 int, konf_int6 int, konf_int7 int,
  konf_int8 int, konf_int9 int, konf_int10 int, konf_int11 int, konf_int12 int, konf_int13 int, konf_int14 int,
  konf_int15 int, konf_int16 int, konf_int17 int, konf_int18 int, konf_int19 int, konf_int20 int,
  konf_money1 numeric(19,4), konf_money2 numeric(19,4), konf_money3 numeric(19,4), konf_money4 numeric(19,4),
  konf_money5 numeric(19,4),
  konf_bool1 boolean, konf_bool2 boolean, konf_bool3 boolean, konf_bool4 boolean, konf_bool5 boolean,
  konf_bool6 boolean, konf_bool7 boolean, konf_bool8 boolean, konf_bool9 boolean, konf_bool10 boolean,
  konf_str1 varchar(255), konf_str2 varchar(255), konf_str3 varchar(255), konf_str4 varchar(255), konf_str5 varchar(255),
  konf_str6 varchar(255), konf_str7 varchar(255), konf_strL8 varchar(5000), konf_strL9 varchar(5000),
  konf_strL10 varchar(5000), konf_strSL11 text, konf_strSL12 text,
  konf_date1 timestamp, konf_date2 timestamp, konf_date3 timestamp, konf_date4 timestamp, konf_date5 timestamp);

-- ============================================================ views
-- one row per position of a document of the view's kind (trade documents by ob_DokHanId, warehouse documents by
-- ob_DokMagId); dok_PlatnikId = payer of the document
CREATE VIEW dbo.vwZstSprzWgKhnt AS
  SELECT D.dok_Id, P.ob_Id, P.ob_TowId, P.ob_Znak, P.ob_WartNetto, P.ob_IloscMag, P.ob_TowRodzaj, P.ob_WartMag,
         D.dok_Status, D.dok_MagId, D.dok_Typ, D.dok_Podtyp, D.dok_KatId, D.dok_DataWyst, D.dok_DataZakonczenia, D.dok_PlatnikId
  FROM dbo.dok__Dokument D JOIN dbo.dok_Pozycja P ON P.ob_DokHanId = D.dok_Id
  WHERE D.dok_Typ IN (2, 4, 6, 14, 21, 62);
CREATE VIEW dbo.vwZstZakWgKhnt AS
  SELECT D.dok_Id, P.ob_Id, P.ob_TowId, P.ob_Znak, P.ob_WartNetto, P.ob_IloscMag, P.ob_TowRodzaj, P.ob_WartMag,
         D.dok_Status, D.dok_MagId, D.dok_Typ, D.dok_Podtyp, D.dok_KatId, D.dok_DataWyst, D.dok_DataZakonczenia, D.dok_PlatnikId
  FROM dbo.dok__Dokument D JOIN dbo.dok_Pozycja P ON P.ob_DokHanId = D.dok_Id
  WHERE D.dok_Typ IN (1, 3, 5);
CREATE VIEW dbo.vwZstPrzWgKhnt AS
  SELECT D.dok_Id, P.ob_Id, P.ob_TowId, P.ob_Znak, P.ob_WartNetto, P.ob_IloscMag, P.ob_TowRodzaj, P.ob_WartMag,
         D.dok_Status, D.dok_MagId, D.dok_Typ, D.dok_Podtyp, D.dok_KatId, D.dok_DataWyst, D.dok_DataZakonczenia, D.dok_PlatnikId
  FROM dbo.dok__Dokument D JOIN dbo.dok_Pozycja P ON P.ob_DokMagId = D.dok_Id
  WHERE D.dok_Typ IN (10, 35);
CREATE VIEW dbo.vwZstWydWgKhnt AS
  SELECT D.dok_Id, P.ob_Id, P.ob_TowId, P.ob_Znak, P.ob_WartNetto, P.ob_IloscMag, P.ob_TowRodzaj, P.ob_WartMag,
         D.dok_Status, D.dok_MagId, D.dok_Typ, D.dok_Podtyp, D.dok_KatId, D.dok_DataWyst, D.dok_DataZakonczenia, D.dok_PlatnikId
  FROM dbo.dok__Dokument D JOIN dbo.dok_Pozycja P ON P.ob_DokMagId = D.dok_Id
  WHERE D.dok_Typ IN (11, 36);
-- fully settled receivables/liabilities (payments >= amount), one row per settlement, with the date of the last payment
CREATE VIEW dbo.vwFinanseRozRozliczone AS
  SELECT F.nzf_Id, F.nzf_IdDokumentAuto, F.nzf_Zrodlo, F.nzf_Podtyp, F.nzf_TerminPlatnosci, F.nzf_Wartosc,
         max(S.nzs_Data) AS nzf_DataOstatniejSplaty
  FROM dbo.nz__Finanse F JOIN dbo.nz_FinanseSplata S ON S.nzs_IdFinanse = F.nzf_Id
  GROUP BY F.nzf_Id
  HAVING sum(S.nzs_Kwota) >= F.nzf_Wartosc;

-- ============================================================ functions
-- equals the program's own fnMAKE_DOKPARAM_EXT (Form1.5)
CREATE FUNCTION dbo.fnMAKE_DOKPARAM_EXT(int, int, int) RETURNS int LANGUAGE sql IMMUTABLE AS
  'SELECT ($2 & 65535) + ($1 & 65535) * 65536 + ($3 & 255) * 256';
CREATE FUNCTION dbo.fnInsMul(numeric, numeric, int) RETURNS numeric LANGUAGE sql IMMUTABLE AS 'SELECT round($1 * $2, $3)';
-- n-th line of the one-off service text kept in ob_Opis (line 1 = the name)
CREATE FUNCTION dbo.fnElementUslugiJednorazowej(int, text) RETURNS varchar LANGUAGE sql IMMUTABLE AS
  $$SELECT split_part(replace(coalesce($2, ''), chr(13), ''), chr(10), $1)::varchar$$;
-- cost of sale of position pozid: each issue of that position times the price of the series it was taken from,
-- as of day d (newest dok_MagWart row dated <= d); 0 when the position issued nothing
CREATE FUNCTION dbo.fnZestSub_KosztSpr(d date, pozid int) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT coalesce(round(sum(R.mr_Ilosc * (SELECT W.mw_Cena FROM dbo.dok_MagWart W
                                           WHERE W.mw_SeriaId = S.mr_SeriaId AND W.mw_Data <= d
                                           ORDER BY W.mw_Data DESC, W.mw_PozId DESC LIMIT 1)), 2), 0)
  FROM dbo.dok_MagRuch R JOIN dbo.dok_MagRuch S ON S.mr_Id = R.mr_DoId
  WHERE R.mr_PozId = pozid $$;
-- contractor search: up to count active, not one-off contractors whose symbol, name, full name or NIP (with or
-- without dashes) contain all (warand = 1) or any (warand = 0) of the words of search, case-insensitively;
-- rodzaj 1 suppliers / 2 customers (kh_Rodzaj 0 counts as both), <= 0 any; khosoba 0 companies / 1 persons, < 0 any;
-- Rank 1 symbol starts with the text, 2 name starts with it, 3 otherwise; ordered by Rank, name
CREATE FUNCTION dbo.spxKhEwid_Select(search varchar, count int, warand int, rodzaj int, khosoba int)
  RETURNS TABLE (kh_Id int, kh_Symbol varchar, adr_Nazwa varchar, kh_Rodzaj int, kh_Descr varchar, Rank int)
  LANGUAGE sql STABLE AS $$
  WITH W AS (SELECT upper(x) AS slowo FROM regexp_split_to_table(trim(coalesce(search, '')), '\s+') AS x WHERE x <> ''),
  K AS (SELECT K.kh_Id, K.kh_Symbol, A.adr_Nazwa, K.kh_Rodzaj, A.adr_Miejscowosc,
               upper(concat_ws(' ', K.kh_Symbol, A.adr_Nazwa, A.adr_NazwaPelna, A.adr_NIP, replace(A.adr_NIP, '-', ''))) AS tekst
        FROM dbo.kh__Kontrahent K LEFT JOIN dbo.adr__Ewid A ON A.adr_IdObiektu = K.kh_Id AND A.adr_TypAdresu = 1
        WHERE NOT K.kh_Jednorazowy AND NOT K.kh_Zablokowany
          AND (rodzaj <= 0 OR K.kh_Rodzaj IN (0, rodzaj))
          AND (khosoba < 0 OR K.kh_Osoba = (khosoba = 1)))
  SELECT K.kh_Id, K.kh_Symbol, K.adr_Nazwa, K.kh_Rodzaj,
         (K.kh_Symbol || ' - ' || coalesce(K.adr_Nazwa, '') || coalesce(', ' || K.adr_Miejscowosc, ''))::varchar,
         CASE WHEN upper(K.kh_Symbol) LIKE upper(trim(search)) || '%' THEN 1
              WHEN upper(K.adr_Nazwa) LIKE upper(trim(search)) || '%' THEN 2 ELSE 3 END
  FROM K
  WHERE EXISTS (SELECT 1 FROM W)
    AND CASE WHEN warand = 1 THEN NOT EXISTS (SELECT 1 FROM W WHERE strpos(K.tekst, W.slowo) = 0)
             ELSE EXISTS (SELECT 1 FROM W WHERE strpos(K.tekst, W.slowo) > 0) END
  ORDER BY 6, 3
  LIMIT count $$;

-- ============================================================ data
INSERT INTO dbo.pd_Podmiot VALUES (1, 'Hurtownia Przykładowa Sp. z o.o.', '526-10-20-333');
INSERT INTO dbo.ins_Wersja VALUES (4310);
INSERT INTO dbo.pd_Uzytkownik VALUES
  (1, 'Szef', 'Jan', 'Kowalski', 'szef1', 1),
  (2, 'Handlowiec', 'Anna', 'Nowak', 'handel2', 1),
  (3, 'Magazynier', 'Piotr', 'Wiśniewski', 'mag3', 1);
INSERT INTO dbo.ins_Ident VALUES ('ralsaza_konfiguracja', 1, 0);

INSERT INTO dbo.sl_Magazyn VALUES (1, 'MAG', 'Magazyn główny', 1), (2, 'HUR', 'Hurtownia', 1);
INSERT INTO dbo.sl_MagazynProfil VALUES (2, 3);            -- Magazynier does not see HUR
INSERT INTO dbo.sl_GrupaKh VALUES (1, 'Odbiorcy hurtowi'), (2, 'Odbiorcy detaliczni'), (3, 'Dostawcy');
INSERT INTO dbo.sl_CechaKh VALUES (1, 'VIP'), (2, 'Stały klient'), (3, 'Eksport');
INSERT INTO dbo.sl_CrmBranza VALUES (1, 'Budownictwo'), (2, 'Handel');
INSERT INTO dbo.sl_CrmRegion VALUES (1, 'Północ'), (2, 'Południe');
INSERT INTO dbo.sl_Wojewodztwo VALUES (1, 'dolnośląskie'), (2, 'kujawsko-pomorskie'), (3, 'lubelskie'), (4, 'lubuskie'),
  (5, 'łódzkie'), (6, 'małopolskie'), (7, 'mazowieckie'), (8, 'opolskie'), (9, 'podkarpackie'), (10, 'podlaskie'),
  (11, 'pomorskie'), (12, 'śląskie'), (13, 'świętokrzyskie'), (14, 'warmińsko-mazurskie'), (15, 'wielkopolskie'),
  (16, 'zachodniopomorskie');
INSERT INTO dbo.sl_GrupaTw VALUES (1, 'Narzędzia'), (2, 'Materiały budowlane'), (3, 'Usługi');
INSERT INTO dbo.sl_CechaTw VALUES (1, 'Promocja'), (2, 'Transport'), (3, 'Nowość');
INSERT INTO dbo.sl_ModelTw VALUES (1, 'Seria PRO'), (2, 'Seria EKO');
INSERT INTO dbo.sl_Kategoria VALUES (1, 'Sprzedaż hurtowa'), (2, 'Sprzedaż detaliczna'), (3, 'Zakup towarów');
INSERT INTO dbo.sl_Waluta VALUES (1, 'PLN', 'złoty polski'), (2, 'EUR', 'euro');

-- kh_Id, symbol, rodzaj, osoba, zablokowany, jednorazowy, potencjalny, grupa, opiekun, branza, region, uwagi, email
INSERT INTO dbo.kh__Kontrahent VALUES
  (1, 'ALFA', 2, false, false, false, false, 1, 2, 1, 1, 'Płatność przelewem 14 dni', 'biuro@alfa-bud.pl'),
  (2, 'BETA', 2, false, false, false, false, 2, 1, 2, 2, NULL, 'sklep@beta.pl'),
  (3, 'GAMMA', 0, false, false, false, false, 1, 1, 2, NULL, 'Eksport do Niemiec', NULL),
  (4, 'KOWALSKA', 2, true, false, false, false, NULL, NULL, NULL, 1, NULL, 'm.kowalska@poczta.pl'),
  (5, 'DOSTAWCA', 1, false, false, false, false, 3, NULL, 1, 2, NULL, 'zamowienia@dostawca.pl'),
  (6, 'PRODUCENT', 1, false, false, false, false, 3, NULL, NULL, NULL, 'Producent narzędzi', NULL),
  (7, 'ZAMKNIETA', 2, false, true, false, false, 2, NULL, NULL, NULL, 'Firma zlikwidowana', NULL),
  (8, 'DELTA', 2, false, false, false, true, NULL, 2, NULL, NULL, 'Klient potencjalny', NULL),
  (9, 'JEDNORAZOWY', 2, true, false, true, false, NULL, NULL, NULL, NULL, NULL, NULL);
-- adr_Id, obiekt, typ, symbol, nazwa, nazwa pelna, adres, miejscowosc, kod, NIP, telefon, wojewodztwo
INSERT INTO dbo.adr__Ewid VALUES
  (1, 1, 1, 'ALFA', 'Alfa Budownictwo Sp. z o.o.', 'Alfa Budownictwo Spółka z o.o.' || chr(10) || 'Oddział Gdańsk', 'ul. Długa 5', 'Gdańsk', '80-827', '583-100-20-30', '58 301 20 30', 11),
  (2, 1, 2, 'ALFA', 'Alfa Budownictwo - magazyn', 'Alfa Budownictwo - magazyn', 'ul. Zbożowa 2', 'Pruszcz Gdański', '83-000', NULL, NULL, 11),
  (3, 2, 1, 'BETA', 'Beta Sklep s.c.', 'Beta Sklep s.c. Anna i Jerzy Beta', 'ul. Floriańska 10', 'Kraków', '31-019', '676-200-30-40', '12 422 10 10', 6),
  (4, 3, 1, 'GAMMA', 'Gamma Handel Sp. j.', 'Gamma Handel Spółka jawna', 'al. Jerozolimskie 100', 'Warszawa', '00-807', '525-300-40-50', '22 630 40 50', 7),
  (5, 4, 1, 'KOWALSKA', 'Maria Kowalska', 'Maria Kowalska', 'ul. Morska 12/4', 'Gdańsk', '80-001', NULL, '501 100 200', 11),
  (6, 5, 1, 'DOSTAWCA', 'Dostawca Materiałów S.A.', 'Dostawca Materiałów Spółka Akcyjna', 'ul. Przemysłowa 7', 'Katowice', '40-020', '634-400-50-60', '32 250 50 60', 12),
  (7, 6, 1, 'PRODUCENT', 'Fabryka Narzędzi Sp. z o.o.', 'Fabryka Narzędzi Spółka z o.o.', 'ul. Fabryczna 3', 'Łódź', '90-344', '725-500-60-70', '42 633 60 70', 5),
  (8, 7, 1, 'ZAMKNIETA', 'Sklep Zamknięty', 'Sklep Zamknięty', 'ul. Półwiejska 1', 'Poznań', '61-888', '779-600-70-80', NULL, 15),
  (9, 8, 1, 'DELTA', 'Delta Potencjalny Klient', 'Delta Potencjalny Klient', 'ul. Świdnicka 8', 'Wrocław', '50-066', '896-700-80-90', NULL, 1),
  (10, 9, 1, 'JEDNORAZOWY', 'Klient jednorazowy', 'Klient jednorazowy', 'ul. Portowa 1', 'Gdynia', '81-350', NULL, NULL, 11);
INSERT INTO dbo.kh_CechaKh VALUES (1, 1), (1, 2), (2, 2), (3, 3);

-- tw_Id, symbol, nazwa, opis, symbol dostawcy, jm, kod kreskowy, uwagi, rodzaj, zablokowany, grupa, producent
INSERT INTO dbo.tw__Towar VALUES
  (1, 'WIERTARKA', 'Wiertarka udarowa 800W', 'Wiertarka z udarem, 800 W', 'FN-WU800', 'szt', '5901234123457', 'Bestseller', 1, false, 1, 6),
  (2, 'SZLIFIERKA', 'Szlifierka kątowa 125mm', 'Szlifierka kątowa, tarcza 125 mm', 'FN-SK125', 'szt', '5901234123464', NULL, 1, false, 1, 6),
  (3, 'CEMENT25', 'Cement portlandzki 25kg', 'Cement CEM I 42,5R', 'DM-C25', 'worek', '5901234123471', NULL, 1, false, 2, 5),
  (4, 'PALETA', 'Paleta EUR', 'Paleta drewniana 1200x800', NULL, 'szt', NULL, 'Opakowanie zwrotne', 4, false, NULL, NULL),
  (5, 'TRANSPORT', 'Usługa transportowa', 'Dowóz towaru do klienta', NULL, 'usł.', NULL, NULL, 2, false, 3, NULL),
  (6, 'MONTAZ', 'Montaż urządzeń', 'Montaż u klienta', NULL, 'godz', NULL, NULL, 2, false, 3, NULL),
  (7, 'WIERTLO-OLD', 'Wiertło stare (wycofane)', NULL, NULL, 'szt', NULL, 'Nie zamawiać', 1, true, 1, 6);
INSERT INTO dbo.tw_CechaTw VALUES (1, 1), (2, 3), (5, 2);
INSERT INTO dbo.sl_ModelTowar VALUES (1, 1), (2, 1), (3, 2);
-- 16x16 PNG for WIERTARKA; SZLIFIERKA and the rest have no photo
INSERT INTO dbo.tw_ZdjecieTw VALUES (1, 1, decode('iVBORw0KGgoAAAANSUhEUgAAABAAAAAQCAIAAACQkWg2AAAAMElEQVR42mPQIBEwAPF/osGg1nBCTg4/IlnDNDAYVBqwh5INDBAbrINQA7ExTRIAAM0o1pet9weFAAAAAElFTkSuQmCC', 'base64'), true);

INSERT INTO dbo.pw_Pole VALUES
  (1, -12, 'Nr w CRM', 'pwd_Tekst01'), (2, -12, 'Osoba kontaktowa', 'pwd_Tekst02'), (3, -12, 'Klient od', 'pwd_Data01'),
  (4, -12, 'Termin płatności (dni)', 'pwd_Liczba01'), (5, -12, 'Limit kredytowy', 'pwd_Kwota01'),
  (6, -14, 'Kod producenta', 'pwd_Tekst01'), (7, -14, 'Data wprowadzenia', 'pwd_Data01'),
  (8, -14, 'Gwarancja (mies.)', 'pwd_Liczba01'), (9, -14, 'Cena katalogowa', 'pwd_Kwota01');
INSERT INTO dbo.pw_Dane VALUES
  (1, -12, 'CRM-001', 'Tomasz Zieliński', '2019-05-01', 14, 50000),
  (2, -12, 'CRM-002', NULL, '2021-02-15', 7, 10000),
  (3, -12, 'CRM-003', NULL, NULL, NULL, NULL),
  (1, -14, 'WU-800', NULL, '2023-09-01', 24, 349),
  (3, -14, 'CEM-25', NULL, NULL, NULL, 32.5);

INSERT INTO dbo.fl__Flagi VALUES (1, 18, 1, 'Zielona'), (2, 18, 2, 'Czerwona'), (3, 19, 3, 'Promocja'), (4, 19, 4, 'Wycofany');
INSERT INTO dbo.fl_Wartosc VALUES (1, 18, 1, 'Dobry płatnik'), (3, 18, 2, 'Opóźnienia w płatnościach'), (1, 19, 3, NULL),
  (7, 19, 4, 'Nie zamawiać');

INSERT INTO dbo.dok_DokumentDefiniowalny VALUES (1, 'Faktura eksportowa', 'FSE', 2, 0), (2, 'Zamówienie internetowe', 'ZKI', 16, 0);
INSERT INTO dbo.dok_Parametr VALUES (2, 0, false, true, 20, 2), (1, 0, true, true, 20, 1);

-- dok_Id, typ, podtyp, status, mag, nr, nr pelny, wystawiony, zakonczenie, termin, platnik, odbiorca, kategoria,
-- waluta, kurs, l.jedn., wartosc brutto, definiowalny, wystawil, odebral
INSERT INTO dbo.dok__Dokument VALUES
  (1, 1, 0, 1, 1, 1, 'FZ 1/2024', '2024-01-10', '2024-01-10', '2024-01-24', 6, 6, 3, 'PLN', 1, 1, 4305.00, NULL, 'Jan Kowalski', 'Piotr Wiśniewski'),
  (2, 10, 0, 1, 1, 1, 'PZ 1/MAG/2024', '2024-01-10', '2024-01-10', NULL, 6, 6, NULL, 'PLN', 1, 1, 3500.00, NULL, 'Piotr Wiśniewski', 'Piotr Wiśniewski'),
  (3, 1, 0, 1, 1, 2, 'FZ 2/2024', '2024-03-05', '2024-03-05', '2024-03-19', 5, 5, 3, 'PLN', 1, 1, 2706.00, NULL, 'Jan Kowalski', 'Piotr Wiśniewski'),
  (4, 10, 0, 1, 1, 2, 'PZ 2/MAG/2024', '2024-03-05', '2024-03-05', NULL, 5, 5, NULL, 'PLN', 1, 1, 2200.00, NULL, 'Piotr Wiśniewski', 'Piotr Wiśniewski'),
  (5, 1, 0, 1, 2, 3, 'FZ 3/2024', '2024-06-10', '2024-06-10', '2024-06-24', 6, 6, 3, 'PLN', 1, 1, 1353.00, NULL, 'Anna Nowak', 'Jan Kowalski'),
  (6, 10, 0, 1, 2, 1, 'PZ 1/HUR/2024', '2024-06-10', '2024-06-10', NULL, 6, 6, NULL, 'PLN', 1, 1, 1100.00, NULL, 'Jan Kowalski', 'Jan Kowalski'),
  (7, 10, 0, 1, 1, 3, 'PZ 3/MAG/2024', '2024-09-02', '2024-09-02', NULL, 5, 5, NULL, 'PLN', 1, 1, 1100.00, NULL, 'Piotr Wiśniewski', 'Piotr Wiśniewski'),
  (10, 2, 0, 1, 1, 1, 'FS 1/2024', '2024-01-15', '2024-01-15', '2024-01-29', 1, 1, 1, 'PLN', 1, 1, 1168.50, NULL, 'Anna Nowak', NULL),
  (11, 11, 0, 1, 1, 1, 'WZ 1/MAG/2024', '2024-01-15', '2024-01-15', NULL, 1, 1, NULL, 'PLN', 1, 1, 850.00, NULL, 'Piotr Wiśniewski', NULL),
  (12, 6, 0, 1, 1, 1, 'KFS 1/2024', '2024-02-05', '2024-02-05', '2024-02-19', 1, 1, 1, 'PLN', 1, 1, -61.50, NULL, 'Anna Nowak', NULL),
  (13, 2, 0, 1, 1, 2, 'FS 2/2024', '2024-03-12', '2024-03-12', '2024-03-26', 2, 2, 2, 'PLN', 1, 1, 861.00, NULL, 'Jan Kowalski', NULL),
  (14, 11, 0, 1, 1, 2, 'WZ 2/MAG/2024', '2024-03-12', '2024-03-12', NULL, 2, 2, NULL, 'PLN', 1, 1, 700.00, NULL, 'Piotr Wiśniewski', NULL),
  (15, 2, 0, 1, 1, 1, 'FSE 1/2024', '2024-04-18', '2024-04-18', '2024-05-02', 3, 3, 1, 'EUR', 4.5, 1, 1107.00, 1, 'Anna Nowak', NULL),
  (16, 11, 0, 1, 1, 3, 'WZ 3/MAG/2024', '2024-04-18', '2024-04-18', NULL, 3, 3, NULL, 'PLN', 1, 1, 900.00, NULL, 'Piotr Wiśniewski', NULL),
  (17, 21, 0, 1, 1, 1, 'PA 1/2024', '2024-05-06', '2024-05-06', '2024-05-06', NULL, NULL, 2, 'PLN', 1, 1, 369.00, NULL, 'Anna Nowak', NULL),
  (18, 2, 0, 1, 2, 3, 'FS 3/2024', '2024-06-20', '2024-06-20', '2024-07-04', 1, 1, 1, 'PLN', 1, 1, 1820.40, NULL, 'Jan Kowalski', NULL),
  (19, 11, 0, 1, 2, 1, 'WZ 1/HUR/2024', '2024-06-20', '2024-06-20', NULL, 1, 1, NULL, 'PLN', 1, 1, 1280.00, NULL, 'Jan Kowalski', NULL),
  (20, 21, 2, 1, 1, 2, 'PAi 2/2024', '2024-08-14', '2024-08-14', '2024-08-14', 4, 4, 2, 'PLN', 1, 1, 369.00, NULL, 'Anna Nowak', NULL),
  (21, 11, 0, 1, 1, 4, 'WZ 4/MAG/2024', '2024-08-30', '2024-08-30', NULL, 2, 2, NULL, 'PLN', 1, 1, 1400.00, NULL, 'Piotr Wiśniewski', NULL),
  (22, 2, 0, 1, 1, 4, 'FS 4/2024', '2024-09-10', '2024-08-30', '2024-09-24', 2, 2, 2, 'PLN', 1, 1, 1722.00, NULL, 'Anna Nowak', NULL),
  (23, 2, 0, 1, 1, 5, 'FS 5/2024', '2024-11-05', '2024-11-05', '2024-11-19', 3, 2, 1, 'PLN', 1, 1, 2398.50, NULL, 'Jan Kowalski', NULL),
  (24, 11, 0, 1, 1, 5, 'WZ 5/MAG/2024', '2024-11-05', '2024-11-05', NULL, 3, 2, NULL, 'PLN', 1, 1, 1800.00, NULL, 'Piotr Wiśniewski', NULL),
  (25, 2, 0, 2, 1, 6, 'FS 6/2024', '2024-07-01', '2024-07-01', '2024-07-15', 2, 2, 2, 'PLN', 1, 1, 307.50, NULL, 'Jan Kowalski', NULL),
  (26, 16, 0, 1, 1, 1, 'ZK 1/2024', '2024-10-01', '2024-10-01', NULL, 3, 3, 1, 'PLN', 1, 1, 738.00, NULL, 'Anna Nowak', NULL);

-- ob_Id, dok. handlowy, dok. magazynowy, towar, rodzaj, znak, opis, ilosc, netto, wartosc magazynowa
INSERT INTO dbo.dok_Pozycja VALUES
  (1, 1, 2, 1, 1, 1, NULL, 10, 2000, 2000),
  (2, 1, 2, 2, 1, 1, NULL, 10, 1500, 1500),
  (3, 3, 4, 3, 1, 1, NULL, 100, 2000, 2000),
  (4, 3, 4, 4, 4, 1, NULL, 5, 200, 200),
  (5, 5, 6, 1, 1, 1, NULL, 5, 1100, 1100),
  (6, NULL, 7, 3, 1, 1, NULL, 50, 1100, 1100),
  (10, 10, 11, 1, 1, 1, NULL, 2, 600, 400),
  (11, 10, 11, 2, 1, 1, NULL, 1, 250, 150),
  (12, 10, NULL, 5, 2, 1, NULL, 1, 100, 0),
  (13, 12, NULL, 2, 1, -1, 'Rabat posprzedażowy', 0, 50, 0),
  (14, 13, 14, 3, 1, 1, NULL, 20, 600, 400),
  (15, 13, 14, 4, 4, 1, NULL, 2, 100, 80),
  (16, 15, 16, 1, 1, 1, NULL, 3, 900, 600),
  (17, 17, 17, 3, 1, 1, NULL, 10, 300, 200),
  (18, 18, 19, 1, 1, 1, NULL, 4, 1280, 880),
  (19, 18, NULL, NULL, 2, 1, 'Montaż regałów magazynowych' || chr(10) || 'usł.', 1, 200, 0),
  (20, 20, 20, 1, 1, 1, NULL, 1, 300, 200),
  (21, 22, 21, 2, 1, 1, NULL, 2, 500, 300),
  (22, 22, 21, 3, 1, 1, NULL, 30, 900, 600),
  (23, 23, 24, 3, 1, 1, NULL, 60, 1800, 1240),
  (24, 23, NULL, 5, 2, 1, NULL, 1, 150, 0),
  (25, 25, NULL, 2, 1, 1, NULL, 1, 250, 0),
  (26, 26, NULL, 1, 1, 1, NULL, 2, 600, 0);

-- receipts (series 1-6), then issues; mr_Id, z przyjecia, seria, towar, magazyn, pozycja, ilosc, data
INSERT INTO dbo.dok_MagRuch VALUES
  (1, NULL, 1, 1, 1, 1, 10, '2024-01-10'),
  (2, NULL, 2, 2, 1, 2, 10, '2024-01-10'),
  (3, NULL, 3, 3, 1, 3, 100, '2024-03-05'),
  (4, NULL, 4, 4, 1, 4, 5, '2024-03-05'),
  (5, NULL, 5, 1, 2, 5, 5, '2024-06-10'),
  (6, NULL, 6, 3, 1, 6, 50, '2024-09-02'),
  (10, 1, NULL, 1, 1, 10, 2, '2024-01-15'),
  (11, 2, NULL, 2, 1, 11, 1, '2024-01-15'),
  (12, 3, NULL, 3, 1, 14, 20, '2024-03-12'),
  (13, 4, NULL, 4, 1, 15, 2, '2024-03-12'),
  (14, 1, NULL, 1, 1, 16, 3, '2024-04-18'),
  (15, 3, NULL, 3, 1, 17, 10, '2024-05-06'),
  (16, 5, NULL, 1, 2, 18, 4, '2024-06-20'),
  (17, 1, NULL, 1, 1, 20, 1, '2024-08-14'),
  (18, 2, NULL, 2, 1, 21, 2, '2024-08-30'),
  (19, 3, NULL, 3, 1, 22, 30, '2024-08-30'),
  (20, 3, NULL, 3, 1, 23, 40, '2024-11-05'),
  (21, 6, NULL, 3, 1, 23, 20, '2024-11-05');
INSERT INTO dbo.dok_MagWart VALUES
  (1, 1, '2024-01-10', 200), (2, 2, '2024-01-10', 150), (3, 3, '2024-03-05', 20),
  (4, 4, '2024-03-05', 40), (5, 5, '2024-06-10', 220), (6, 6, '2024-09-02', 22);

-- nzf_Id, dokument, zrodlo, podtyp, termin, kwota (gross); payments: nzs_Id, rozrachunek, data, kwota
INSERT INTO dbo.nz__Finanse VALUES
  (1, 1, 3, 2, '2024-01-24', 4305.00), (2, 3, 3, 2, '2024-03-19', 2706.00), (3, 5, 3, 2, '2024-06-24', 1353.00),
  (10, 10, 3, 1, '2024-01-29', 1168.50), (11, 13, 3, 1, '2024-03-26', 861.00), (12, 15, 3, 1, '2024-05-02', 1107.00),
  (13, 17, 3, 1, '2024-05-06', 369.00), (14, 18, 3, 1, '2024-07-04', 1820.40), (15, 20, 3, 1, '2024-08-14', 369.00),
  (16, 22, 3, 1, '2024-09-24', 1722.00), (17, 23, 3, 1, '2024-11-19', 2398.50);
INSERT INTO dbo.nz_FinanseSplata VALUES
  (1, 1, '2024-01-20', 4305.00), (2, 3, '2024-06-24', 1353.00),
  (10, 10, '2024-01-25', 1168.50), (11, 11, '2024-04-05', 861.00), (12, 13, '2024-05-06', 369.00),
  (13, 14, '2024-07-01', 1000.00), (14, 15, '2024-08-14', 369.00),
  (15, 16, '2024-09-15', 722.00), (16, 16, '2024-09-20', 1000.00);

-- ============================================================ expected figures (all amounts PLN net unless noted)
-- Key ids. Company: pd_Podmiot 1 'Hurtownia Przykładowa Sp. z o.o.', NIP 526-10-20-333 (not the demo company's NIP, so the
-- program's demo/trial rules apply; all data is dated up to 2024-11-15, the demo date limit). Database version 4310. No licence row.
-- Users (uz_Identyfikator / password): 1 Szef / szef1 = Jan Kowalski (boss), 2 Handlowiec / handel2 = Anna Nowak,
--   3 Magazynier / mag3 = Piotr Wiśniewski. Warehouses 1 MAG 'Magazyn główny', 2 HUR 'Hurtownia' (HUR hidden for user 3).
-- Contractors: 1 ALFA (group 1 Odbiorcy hurtowi, VIP + Stały klient, carer Anna, Budownictwo, Północ, pomorskie, Gdańsk,
--   flag Zielona), 2 BETA (group 2 Odbiorcy detaliczni, Stały klient, carer Jan, Handel, Południe, małopolskie, Kraków),
--   3 GAMMA (group 1, Eksport, carer Jan, Handel, no region, mazowieckie, Warszawa, kh_Rodzaj 0, flag Czerwona),
--   4 KOWALSKA (person, no group/carer/branch, Północ, pomorskie, Gdańsk), 5 DOSTAWCA and 6 PRODUCENT (group 3 Dostawcy,
--   suppliers and producers), 7 ZAMKNIETA (blocked), 8 DELTA (potential), 9 JEDNORAZOWY (one-off; no documents).
-- Products: 1 WIERTARKA (goods, group 1 Narzędzia, Promocja, model 1 Seria PRO, producer 6, photo, flag Promocja),
--   2 SZLIFIERKA (goods, group 1, Nowość, model 1, producer 6, no photo), 3 CEMENT25 (goods, group 2 Materiały budowlane,
--   model 2 Seria EKO, producer 5), 4 PALETA (packaging, no group), 5 TRANSPORT (service, group 3 Usługi, feature 2
--   Transport), 6 MONTAZ (service, no documents), 7 WIERTLO-OLD (blocked, no documents). Position 19 is a one-off service
--   'Montaż regałów magazynowych' (no product; product-report key -19, symbol 'Usl.Jednorazowa').
-- Custom fields (pw_Pole): contractors 1 pwd_Tekst01 'Nr w CRM', 2 pwd_Tekst02 'Osoba kontaktowa', 3 pwd_Data01 'Klient od',
--   4 pwd_Liczba01 'Termin płatności (dni)', 5 pwd_Kwota01 'Limit kredytowy'; products 6 pwd_Tekst01 'Kod producenta',
--   7 pwd_Data01 'Data wprowadzenia', 8 pwd_Liczba01 'Gwarancja (mies.)', 9 pwd_Kwota01 'Cena katalogowa'.
-- Purchase prices (one price per series): WIERTARKA 200 (MAG, 10 pcs 2024-01-10) and 220 (HUR, 5 pcs 2024-06-10),
--   SZLIFIERKA 150, CEMENT25 20 (100 pcs 2024-03-05) and 22 (50 pcs 2024-09-02), PALETA 40. Issues take the oldest series.
--
-- SALES 2024 (vwZstSprzWgKhnt; the default document selection; dok_Status 2 document 25 'FS 6/2024' and the order
-- 26 'ZK 1/2024' are never in it). Cost = SUM of fnZestSub_KosztSpr except services/packaging (ob_TowRodzaj & 22);
-- profit = net - cost, where packaging and services have no cost part.
--   dok_Id document      date        payer     net    qty   cost  profit  issued by     paid (receivable, gross)
--   10  FS 1/2024        2024-01-15  ALFA      950      4    550    400   Anna Nowak    2024-01-25, due 01-29 (on time)
--   12  KFS 1/2024       2024-02-05  ALFA      -50      0      0    -50   Anna Nowak    no settlement (unpaid)
--   13  FS 2/2024        2024-03-12  BETA      700     22    400    300   Jan Kowalski  2024-04-05, due 03-26 (10 days late)
--   15  FSE 1/2024 (EUR) 2024-04-18  GAMMA     900      3    600    300   Anna Nowak    unpaid
--   17  PA 1/2024        2024-05-06  (none)    300     10    200    100   Anna Nowak    2024-05-06 (on time)
--   18  FS 3/2024 (HUR)  2024-06-20  ALFA     1480      5    880    600   Jan Kowalski  1000 of 1820.40 paid (unsettled)
--   20  PAi 2/2024       2024-08-14  KOWALSKA  300      1    200    100   Anna Nowak    2024-08-14 (on time)
--   22  FS 4/2024        2024-09-10  BETA     1400     32    900    500   Anna Nowak    2024-09-15 + 09-20, due 09-24 (on time)
--   23  FS 5/2024        2024-11-05  GAMMA    1950     61   1240    710   Jan Kowalski  unpaid (due 11-19)
--   total                                     7930    138   4970   2960   (9 documents)
--   FSE 1/2024 is the user-defined 'Faktura eksportowa' (dd_Id 1, selection id 131328); PAi has subtype 2; FS 4/2024
--   has dok_DataZakonczenia 2024-08-30; FS 5/2024 has recipient (dok_OdbiorcaId) BETA. Everything is in MAG except FS 3/2024.
-- Per payer (net / qty / cost / profit / documents): ALFA 2380/9/1430/950/3, BETA 2100/54/1300/800/2,
--   GAMMA 2850/64/1840/1010/2, KOWALSKA 300/1/200/100/1, key -1 (no contractor) 300/10/200/100/1.
-- Per recipient (net): ALFA 2380, BETA 4050, GAMMA 900, KOWALSKA 300, -1 300.
-- Per product (net / qty / cost / profit): 1 WIERTARKA 3080/10/2080/1000, 2 SZLIFIERKA 700/3/450/250,
--   3 CEMENT25 3600/120/2440/1160, 4 PALETA 100/2/0/100, 5 TRANSPORT 250/2/0/250, -19 one-off 200/1/0/200.
-- Per month of issue date (net / qty / cost / profit): Jan 950/4/550/400, Feb -50/0/0/-50, Mar 700/22/400/300,
--   Apr 900/3/600/300, May 300/10/200/100, Jun 1480/5/880/600, Jul 0, Aug 300/1/200/100, Sep 1400/32/900/500, Oct 0,
--   Nov 1950/61/1240/710, Dec 0. By completion date: Aug 1700/33/1100/600 and Sep 0, the other months the same.
-- Per contractor group: 1 5230, 2 2100, 0 (none) 600. Per carer: Anna (2) 2380, Jan (1) 4950, 0 600.
--   Per issuer (dok_Wystawil): Anna Nowak 3800 (6 documents), Jan Kowalski 4130 (3). Per warehouse: MAG 6450 (8), HUR 1480 (1).
--   Per producer: 6 PRODUCENT 3780, 5 DOSTAWCA 3600, 0 (none) 550. Per branch: Budownictwo 2380, Handel 4950, 0 600.
--   Per region: Północ 2680, Południe 2100, 0 3150. Per category: 1 Sprzedaż hurtowa 5230, 2 Sprzedaż detaliczna 2700.
--   Per product group: 1 Narzędzia 3780, 2 Materiały budowlane 3600, 3 Usługi 250, 0 300.
--   Per product feature: 1 Promocja 3080, 3 Nowość 700, 2 Transport 250, 0 3900. Voivodeship pomorskie (11): 2680.
-- Currency EUR (wl_Id 2): GAMMA only, net 200.00, cost 133.33, profit 66.67. PLN (wl_Id 1): net 7030 (GAMMA 1950).
-- Only settled documents (payment filter 2): net 3650 (ALFA 950, BETA 2100, KOWALSKA 300, -1 300); paid on time + 0 days
--   (filter 3): 2950 (BETA 1400); + 10 days: 3650. Profit counted only when paid: 1400 total (ALFA 400, BETA 800,
--   GAMMA 0, KOWALSKA 100, -1 100); paid on time + 0 days: 1100 (BETA 500).
-- Period by payment date 2024-01-01..11-15: the settled documents, net 3650.
-- Profit without products of feature Transport (konf VInt1 = 2): 2710; without one-off services: 2760; both: 2510.
--
-- PURCHASES 2024 (vwZstZakWgKhnt, FZ): 1 FZ 1/2024 2024-01-10 PRODUCENT 3500 (WIERTARKA 10 x 200, SZLIFIERKA 10 x 150),
--   3 FZ 2/2024 2024-03-05 DOSTAWCA 2200 (CEMENT25 100 x 20, PALETA 5 x 40), 5 FZ 3/2024 2024-06-10 PRODUCENT (HUR) 1100
--   (WIERTARKA 5 x 220). Total net 6800, qty 130; per contractor PRODUCENT 4600/25 (2 documents), DOSTAWCA 2200/105;
--   per product WIERTARKA 3100/15, SZLIFIERKA 1500/10, CEMENT25 2000/100, PALETA 200/5; per month Jan 3500/20,
--   Mar 2200/105, Jun 1100/5. fnZestSub_KosztSpr of purchase positions is 0 (they issue nothing), so cost 0, profit 6800.
--   Received by (dok_Odebral): Piotr Wiśniewski 5700, Jan Kowalski 1100. FZ 1 and 3 paid, FZ 2 unpaid (liabilities).
-- WAREHOUSE RECEIPTS (vwZstPrzWgKhnt, PZ 2, 4, 6, 7): net 7900, qty 180 (PZ 3/MAG/2024 of 2024-09-02: CEMENT25 50 x 22,
--   DOSTAWCA, no invoice); per contractor DOSTAWCA 3300/155, PRODUCENT 4600/25; cost (ob_WartMag, not packaging) 7700.
-- WAREHOUSE ISSUES (vwZstWydWgKhnt, WZ 11, 14, 16, 19, 21, 24): net 6930, qty 124, cost (ob_WartMag) 4570, profit 2360;
--   per payer ALFA 2130/7, BETA 2100/54, GAMMA 2700/63; receipts PA issue stock themselves and are not WZ.
--
-- fnZestSub_KosztSpr(any date >= the issue, ob_Id): 10: 400, 11: 150, 14: 400, 15: 80 (packaging), 16: 600, 17: 200,
--   18: 880, 20: 200, 21: 300, 22: 600, 23: 1240 (40 x 20 + 20 x 22), every other position 0.
-- STOCK (dok_MagRuch/dok_MagWart), quantity / value, all warehouses, at the end of: Jan and Feb WIERTARKA 8/1600,
--   SZLIFIERKA 9/1350; Mar + CEMENT25 80/1600, PALETA 3/120; Apr WIERTARKA 5/1000; May CEMENT25 70/1400; Jun WIERTARKA
--   6/1220 (5 MAG + 1 HUR); Aug WIERTARKA 5/1020, SZLIFIERKA 7/1050, CEMENT25 40/800; Sep CEMENT25 90/1900;
--   2024-11-15: WIERTARKA 5/1020 (MAG 4 x 200, HUR 1 x 220), SZLIFIERKA 7/1050, CEMENT25 30/660 (series of 09-02),
--   PALETA 3/120; total 45/2850; per warehouse MAG 44/2630, HUR 1/220. Stock on 2024-01-01: nothing.

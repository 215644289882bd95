-- Stand-in for Microsoft SQL Server, used because SQL Server cannot run on this machine.
-- Schema and seed of the demo company database GT_DEMO: only the Insert GT tables and columns that
-- the program reads or writes. The stand-in runs this file through its own T-SQL translation
-- (text columns compare without case). ralsaza_konfiguracja is left out: the program creates it.

-- The company (pd__Podmiot, adr__Ewid with adr_TypAdresu=8), contractors and their addresses.
CREATE TABLE pd__Podmiot (pd_Id int NOT NULL PRIMARY KEY, pd_LicNIP varchar(20), pd_NIPUE varchar(20));
CREATE TABLE sl_Panstwo (pa_Id int NOT NULL PRIMARY KEY, pa_Nazwa varchar(50), pa_KodPanstwaUE varchar(2));
CREATE TABLE adr__Ewid (adr_Id int NOT NULL PRIMARY KEY, adr_IdObiektu int NOT NULL, adr_TypAdresu int NOT NULL,
  adr_Nazwa varchar(255), adr_NazwaPelna varchar(255), adr_Telefon varchar(35), adr_Faks varchar(35), adr_Adres varchar(60),
  adr_Kod varchar(8), adr_Miejscowosc varchar(40), adr_IdPanstwo int, adr_NIP varchar(20));
CREATE TABLE kh__Kontrahent (kh_Id int NOT NULL PRIMARY KEY, kh_Symbol varchar(20) NOT NULL, kh_Rodzaj int NOT NULL DEFAULT 0,
  kh_PodVATZarejestrowanyWUE bit NOT NULL DEFAULT 0, kh_Jednorazowy bit NOT NULL DEFAULT 0, kh_IdGrupa int,
  kh_REGON varchar(20), kh_EMail varchar(255), kh_WWW varchar(255), kh_Pracownik varchar(50), kh_NrAnalitykaO varchar(5), kh_NrAnalitykaD varchar(5),
  kh_Pole1 varchar(50), kh_Pole2 varchar(50), kh_Pole3 varchar(50), kh_Pole4 varchar(50),
  kh_Pole5 varchar(50), kh_Pole6 varchar(50), kh_Pole7 varchar(50), kh_Pole8 varchar(50));
CREATE TABLE sl_GrupaKh (grk_Id int NOT NULL PRIMARY KEY, grk_Nazwa varchar(50));
CREATE TABLE sl_CechaKh (ckh_Id int NOT NULL PRIMARY KEY, ckh_Nazwa varchar(50));
CREATE TABLE kh_CechaKh (ck_Id int NOT NULL PRIMARY KEY, ck_IdKhnt int NOT NULL, ck_IdCecha int NOT NULL);
CREATE TABLE rb__RachBankowy (rb_Id int NOT NULL PRIMARY KEY, rb_IdObiektu int NOT NULL, rb_TypObiektu int NOT NULL,
  rb_Podstawowy bit NOT NULL DEFAULT 0, rb_Status varchar(1), rb_Bank varchar(50), rb_Numer varchar(50));
CREATE TABLE kh_parametrG (khp_Id int NOT NULL PRIMARY KEY, khp_Nazwa1 varchar(20), khp_Nazwa2 varchar(20), khp_Nazwa3 varchar(20),
  khp_Nazwa4 varchar(20), khp_Nazwa5 varchar(20), khp_Nazwa6 varchar(20), khp_Nazwa7 varchar(20), khp_Nazwa8 varchar(20));

-- Dictionaries, identifiers, users, warehouses.
CREATE TABLE sl_StawkaVAT (vat_Id int NOT NULL PRIMARY KEY, vat_Nazwa varchar(50), vat_Symbol varchar(3), vat_Stawka money, vat_CzyWidoczna bit NOT NULL DEFAULT 1);
CREATE TABLE sl_Kategoria (kat_Id int NOT NULL PRIMARY KEY, kat_Nazwa varchar(50), kat_Typ int, kat_Podtytul varchar(50));
CREATE TABLE ins_ident (ido_nazwa varchar(50) NOT NULL PRIMARY KEY, ido_wartosc int NOT NULL, ido_minIdValue int NOT NULL DEFAULT 0);
CREATE TABLE pd_Uzytkownik (uz_Id int NOT NULL PRIMARY KEY, uz_Nazwisko varchar(51), uz_Imie varchar(20), uz_Haslo varchar(255));
CREATE TABLE sl_Magazyn (mag_Id int NOT NULL PRIMARY KEY, mag_Symbol varchar(3), mag_Nazwa varchar(50), mag_Opis varchar(255),
  mag_Analityka varchar(5), mag_Status int NOT NULL DEFAULT 1, mag_Glowny int NOT NULL DEFAULT 0);
CREATE TABLE sl_FormaPlatnosci (fp_Id int NOT NULL PRIMARY KEY, fp_Nazwa varchar(50));
CREATE TABLE sl_Rabat (rt_Id int NOT NULL PRIMARY KEY, rt_Nazwa varchar(50));
CREATE TABLE sl_CrmRegion (reg_Id int NOT NULL PRIMARY KEY, reg_Nazwa varchar(50));
CREATE TABLE sl_CrmBranza (bra_Id int NOT NULL PRIMARY KEY, bra_Nazwa varchar(50));
CREATE TABLE sl_CechaPr (cpr_Id int NOT NULL PRIMARY KEY, cpr_Nazwa varchar(50));
CREATE TABLE sl_GrupaPrac (grp_Id int NOT NULL PRIMARY KEY, grp_Nazwa varchar(50));
CREATE TABLE sl_Wojewodztwo (woj_Id int NOT NULL PRIMARY KEY, woj_Nazwa varchar(50));
CREATE TABLE sl_Gmina (gm_Id int NOT NULL PRIMARY KEY, gm_Nazwa varchar(50));
CREATE TABLE sl_Dzial (dzi_Id int NOT NULL PRIMARY KEY, dzi_Nazwa varchar(50));
CREATE TABLE sl_Stanowisko (stn_Id int NOT NULL PRIMARY KEY, stn_Nazwa varchar(50));
CREATE TABLE plb_SzablonZP (zpl_Id int NOT NULL PRIMARY KEY, zpl_Nazwa varchar(50));

-- Products, prices, groups, features, stock.
CREATE TABLE tw__Towar (tw_Id int NOT NULL PRIMARY KEY, tw_Rodzaj int NOT NULL, tw_Symbol varchar(20) NOT NULL, tw_Nazwa varchar(50), tw_Opis varchar(255),
  tw_DostSymbol varchar(20), tw_PodstKodKresk varchar(20), tw_UrzNazwa varchar(50), tw_SWW varchar(20), tw_PKWiU varchar(20),
  tw_JednMiary varchar(10), tw_JednMiaryZak varchar(10), tw_JednStanMin varchar(10), tw_StanMin money, tw_IdVatSp int, tw_IdVatZak int,
  tw_IdOpakowanie int, tw_IdPodstDostawca int, tw_CzasDostawy int, tw_DniWaznosc int, tw_Objetosc money,
  tw_CenaOtwarta bit NOT NULL DEFAULT 0, tw_WagaEtykiet bit NOT NULL DEFAULT 0, tw_Uwagi varchar(255), tw_IdGrupa int, tw_Zablokowany bit NOT NULL DEFAULT 0,
  tw_Pole1 varchar(50), tw_Pole2 varchar(50), tw_Pole3 varchar(50), tw_Pole4 varchar(50),
  tw_Pole5 varchar(50), tw_Pole6 varchar(50), tw_Pole7 varchar(50), tw_Pole8 varchar(50));
CREATE TABLE tw_Cena (tc_Id int NOT NULL PRIMARY KEY, tc_IdTowar int NOT NULL, tc_CenaNetto0 money,
  tc_CenaNetto1 money, tc_CenaNetto2 money, tc_CenaNetto3 money, tc_CenaNetto4 money, tc_CenaNetto5 money,
  tc_CenaNetto6 money, tc_CenaNetto7 money, tc_CenaNetto8 money, tc_CenaNetto9 money, tc_CenaNetto10 money,
  tc_CenaBrutto1 money, tc_CenaBrutto2 money, tc_CenaBrutto3 money, tc_CenaBrutto4 money, tc_CenaBrutto5 money,
  tc_CenaBrutto6 money, tc_CenaBrutto7 money, tc_CenaBrutto8 money, tc_CenaBrutto9 money, tc_CenaBrutto10 money,
  tc_Narzut1 money, tc_Narzut2 money, tc_Narzut3 money, tc_Narzut4 money, tc_Narzut5 money,
  tc_Narzut6 money, tc_Narzut7 money, tc_Narzut8 money, tc_Narzut9 money, tc_Narzut10 money,
  tc_Marza1 money, tc_Marza2 money, tc_Marza3 money, tc_Marza4 money, tc_Marza5 money,
  tc_Marza6 money, tc_Marza7 money, tc_Marza8 money, tc_Marza9 money, tc_Marza10 money,
  tc_Zysk1 money, tc_Zysk2 money, tc_Zysk3 money, tc_Zysk4 money, tc_Zysk5 money,
  tc_Zysk6 money, tc_Zysk7 money, tc_Zysk8 money, tc_Zysk9 money, tc_Zysk10 money,
  tc_CenaNettoWaluta money, tc_WalutaKurs money, tc_WalutaId varchar(3), tc_PodstawaKC int);
CREATE TABLE tw_Parametr (twp_Id int NOT NULL PRIMARY KEY,
  twp_NazwaCeny1 varchar(20), twp_NazwaCeny2 varchar(20), twp_NazwaCeny3 varchar(20), twp_NazwaCeny4 varchar(20), twp_NazwaCeny5 varchar(20),
  twp_NazwaCeny6 varchar(20), twp_NazwaCeny7 varchar(20), twp_NazwaCeny8 varchar(20), twp_NazwaCeny9 varchar(20), twp_NazwaCeny10 varchar(20),
  twp_Nazwa1 varchar(20), twp_Nazwa2 varchar(20), twp_Nazwa3 varchar(20), twp_Nazwa4 varchar(20),
  twp_Nazwa5 varchar(20), twp_Nazwa6 varchar(20), twp_Nazwa7 varchar(20), twp_Nazwa8 varchar(20));
CREATE TABLE sl_GrupaTw (grt_Id int NOT NULL PRIMARY KEY, grt_Nazwa varchar(50));
CREATE TABLE sl_CechaTw (ctw_Id int NOT NULL PRIMARY KEY, ctw_Nazwa varchar(50));
CREATE TABLE tw_CechaTw (cht_Id int NOT NULL PRIMARY KEY, cht_IdTowar int NOT NULL, cht_IdCecha int NOT NULL);
-- Stock per product and warehouse (read by spxTwEwid_Select).
CREATE TABLE tw_Stan (st_TowId int NOT NULL, st_MagId int NOT NULL, st_Stan money NOT NULL DEFAULT 0, st_StanRez money NOT NULL DEFAULT 0, PRIMARY KEY (st_TowId, st_MagId));

-- Document settings (product search) and custom fields.
CREATE TABLE dok_Parametr (dkp_Id int NOT NULL PRIMARY KEY, dkp_Typ int NOT NULL, dkp_Podtyp int NOT NULL, dkp_InsxTwSortuj bit,
  dkp_InsxTwWarunekAnd bit, dkp_InsxLiczbaPozTw int, dkp_InsxTwBezZerowych bit, dkp_InsxTwRezerwacje bit);
CREATE TABLE pw_Pole (pwp_Id int NOT NULL PRIMARY KEY, pwp_TypObiektu int NOT NULL, pwp_Pole varchar(20), pwp_Typ int, pwp_Format int,
  pwp_Nazwa varchar(50), pwp_RodzajSlownika int, pwp_Wymagane bit, pwp_IdSlownika int, pwp_Select varchar(4000), pwp_SortSelect bit,
  pwp_DefData datetime, pwp_DefFlaga bit, pwp_DefKwota money, pwp_DefLiczba int, pwp_DefTekst varchar(255), pwp_DefFk int);

-- ---------------------------------------------------------------- data
-- Company NIP 774-123-45-68 (valid checksum).
INSERT INTO pd__Podmiot VALUES (1, '774-123-45-68', 'PL7741234568');
INSERT INTO sl_Panstwo VALUES (1, 'Polska', 'PL'), (2, 'Niemcy', 'DE'), (3, 'Czechy', 'CZ'), (4, 'Norwegia', NULL);

-- kh_Rodzaj: 0 supplier and customer, 1 supplier, 2 customer.
INSERT INTO kh__Kontrahent (kh_Id, kh_Symbol, kh_Rodzaj, kh_PodVATZarejestrowanyWUE, kh_Jednorazowy, kh_IdGrupa, kh_REGON, kh_EMail, kh_WWW, kh_Pracownik, kh_NrAnalitykaO, kh_NrAnalitykaD, kh_Pole1) VALUES
 (1, 'DETAL', 0, 0, 0, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL),
 (2, 'HURTEX', 0, 0, 0, 1, '012345678', 'biuro@hurtex.example', 'www.hurtex.example', 'Piotr Zieliński', '201', '202', 'Jan Kowalski'),
 (3, 'MEGA-DOST', 1, 0, 0, 2, '123456785', 'zakupy@mega.example', NULL, NULL, NULL, '203', NULL),
 (4, 'MEGA-ODB', 2, 0, 0, 1, '123456785', 'sprzedaz@mega.example', NULL, NULL, '204', NULL, NULL),
 (5, 'DLUGA-NAZWA', 0, 0, 0, 1, NULL, NULL, NULL, NULL, NULL, NULL, NULL),
 (6, 'MULLER', 0, 1, 0, 3, NULL, 'info@mueller-handel.example', NULL, 'Hans Müller', '205', NULL, NULL),
 (7, 'SMAK', 1, 0, 0, 2, '630123456', 'hurt@smak.example', NULL, NULL, NULL, '206', NULL),
 (8, 'JEDNORAZOWY', 2, 0, 1, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL);

-- adr_TypAdresu: 1 contractor's main address, 2 its mailing address, 5 tax office, 8 the company.
INSERT INTO adr__Ewid VALUES
 (1, 1, 8, 'Firma Demonstracyjna Sp. z o.o.', 'Firma Demonstracyjna Spółka z ograniczoną odpowiedzialnością', '22 123 45 67', '22 123 45 68', 'ul. Przykładowa 1', '00-001', 'Warszawa', 1, '774-123-45-68'),
 (2, 1, 1, 'Klient detaliczny', 'Klient detaliczny', NULL, NULL, NULL, NULL, NULL, 1, ''),
 (3, 2, 1, 'Hurtex Sp. z o.o.', 'Hurtex Spółka z ograniczoną odpowiedzialnością', '22 555 10 20', NULL, 'ul. Hurtowa 5', '02-495', 'Warszawa', 1, '951-234-56-75'),
 (4, 3, 1, 'Mega Sp. z o.o.', 'Mega Spółka z ograniczoną odpowiedzialnością', '61 800 20 30', NULL, 'ul. Wielka 10', '60-001', 'Poznań', 1, '676-543-21-09'),
 (5, 4, 1, 'Mega Sp. z o.o.', 'Mega Spółka z ograniczoną odpowiedzialnością', '61 800 20 30', NULL, 'ul. Wielka 10', '60-001', 'Poznań', 1, '6765432109'),
 (6, 5, 1, 'Przedsiębiorstwo Handlowo-Usługowe Długa Nazwa Spółka Jawna', 'Przedsiębiorstwo Handlowo-Usługowe Długa Nazwa Spółka Jawna', '42 630 00 00', NULL, 'ul. Piotrkowska 100', '90-001', 'Łódź', 1, '813-456-78-93'),
 (7, 6, 1, 'Müller Handel GmbH', 'Müller Handel GmbH', '+49 30 1234567', NULL, 'Hauptstraße 12', '10115', 'Berlin', 2, 'DE123456789'),
 (8, 7, 1, 'Hurtownia Smak S.A.', 'Hurtownia Spożywcza Smak Spółka Akcyjna', '61 222 33 44', NULL, 'ul. Smaczna 7', '60-101', 'Poznań', 1, '527-654-32-11'),
 (9, 8, 1, 'Jan Nowicki', 'Jan Nowicki', NULL, NULL, 'ul. Krótka 3', '05-500', 'Piaseczno', 1, NULL),
 (10, 2, 2, 'Hurtex - korespondencja', 'Hurtex Spółka z o.o. - adres do korespondencji', NULL, NULL, 'skr. poczt. 12', '02-400', 'Warszawa', 1, '951-234-56-75'),
 (11, 1, 5, 'Urząd Skarbowy Warszawa-Śródmieście', 'Urząd Skarbowy Warszawa-Śródmieście', NULL, NULL, 'ul. Lindleya 14', '02-013', 'Warszawa', 1, NULL);

INSERT INTO sl_GrupaKh VALUES (1, 'Odbiorcy hurtowi'), (2, 'Dostawcy'), (3, 'Klienci zagraniczni');
INSERT INTO sl_CechaKh VALUES (1, 'VIP'), (2, 'Płatnik terminowy'), (3, 'Eksport');
INSERT INTO kh_CechaKh VALUES (1, 2, 1), (2, 2, 2), (3, 6, 3);
-- rb_TypObiektu 1: contractor; rb_Status 'N': in use. HURTEX has a second, not main, account.
INSERT INTO rb__RachBankowy VALUES
 (1, 2, 1, 1, 'N', 'PKO BP S.A.', '12 1020 1026 0000 1102 0123 4567'),
 (2, 2, 1, 0, 'N', 'mBank S.A.', '34 1140 2004 0000 3102 7654 3210'),
 (3, 6, 1, 1, 'N', 'Deutsche Bank AG', 'DE89 3704 0044 0532 0130 00'),
 (4, 7, 1, 1, 'N', 'Santander Bank Polska S.A.', '56 1090 1014 0000 0712 1981 2874');
INSERT INTO kh_parametrG VALUES (1, 'Opiekun', '', NULL, NULL, NULL, NULL, NULL, NULL);

INSERT INTO sl_StawkaVAT VALUES (1, '23%', '23', 23, 1), (2, '8%', '8', 8, 1), (3, '5%', '5', 5, 1), (4, '0%', '0', 0, 1),
 (5, 'zwolniona', 'zw', 0, 1), (6, 'odwrotne obciążenie', 'oo', 0, 0);
INSERT INTO sl_Kategoria VALUES (1, 'Sprzedaż towarów', 1, 'Sprzedaż'), (2, 'Zakup towarów', 2, 'Zakup'),
 (3, 'Usługi obce', 2, 'Koszty'), (4, 'Paliwo', 2, 'AutoStacja');
-- Passwords coded by the program's own Wspolne_RALSAZA.PassCode: Kowalski Jan "tajne", Nowak Anna "anna1".
INSERT INTO pd_Uzytkownik VALUES (1, 'Kowalski', 'Jan', 'DINf4m3w8v1tBV3R0Q3S0X2OBNBOFMTA;R4RQB0U3O'),
 (2, 'Nowak', 'Anna', 'EJ)xJdHf@a@1CCCC@NBT8XFICTPH3SCE/W3V?S:J6X');
INSERT INTO sl_Magazyn VALUES (1, 'MAG', 'Magazyn główny', 'Magazyn główny firmy', '001', 1, 1),
 (2, 'MP', 'Magazyn pomocniczy', '', '002', 1, 0), (3, 'ARC', 'Magazyn archiwalny', 'Nieużywany', '003', 0, 0);
INSERT INTO sl_FormaPlatnosci VALUES (1, 'Gotówka'), (2, 'Przelew'), (3, 'Karta płatnicza');
INSERT INTO sl_Rabat VALUES (1, 'Rabat stały 5%');
INSERT INTO sl_CrmRegion VALUES (1, 'Mazowsze'), (2, 'Wielkopolska');
INSERT INTO sl_CrmBranza VALUES (1, 'Handel'), (2, 'Transport');
INSERT INTO sl_CechaPr VALUES (1, 'Kierowca');
INSERT INTO sl_GrupaPrac VALUES (1, 'Administracja');
INSERT INTO sl_Wojewodztwo VALUES (1, 'mazowieckie'), (2, 'łódzkie'), (3, 'wielkopolskie');
INSERT INTO sl_Gmina VALUES (1, 'Warszawa'), (2, 'Łódź');
INSERT INTO sl_Dzial VALUES (1, 'Sprzedaż'), (2, 'Księgowość');
INSERT INTO sl_Stanowisko VALUES (1, 'Kierownik'), (2, 'Sprzedawca');
INSERT INTO plb_SzablonZP VALUES (1, 'Umowa o pracę');

-- tw_Rodzaj: 1 goods, 2 service, 4 returnable packaging. KAWA-ZIARNO is blocked.
INSERT INTO tw__Towar (tw_Id, tw_Rodzaj, tw_Symbol, tw_Nazwa, tw_Opis, tw_DostSymbol, tw_PodstKodKresk, tw_UrzNazwa, tw_PKWiU, tw_JednMiary,
  tw_JednMiaryZak, tw_JednStanMin, tw_StanMin, tw_IdVatSp, tw_IdVatZak, tw_IdOpakowanie, tw_IdPodstDostawca, tw_CzasDostawy, tw_DniWaznosc,
  tw_Objetosc, tw_Uwagi, tw_IdGrupa, tw_Zablokowany, tw_Pole1, tw_Pole2) VALUES
 (1, 1, 'KAWA-500', 'Kawa mielona 500 g', 'Kawa mielona, palona', 'SM-KAWA-05', '5901234123457', 'Kawa mielona', '10.83.11', 'szt.', 'szt.', 'szt.', 10, 1, 1, 5, 7, 3, 365, 0.6, NULL, 1, 0, 'LAV-500', 'Włochy'),
 (2, 1, 'HERB-100', 'Herbata czarna 100 torebek', NULL, 'SM-HERB-100', '5901234123464', NULL, '10.83.13', 'szt.', 'szt.', 'szt.', 5, 3, 3, NULL, 7, 3, 730, 0.3, NULL, 1, 0, NULL, 'Indie'),
 (3, 1, 'CUKIER-1KG', 'Cukier biały 1 kg', NULL, NULL, '5901234123471', NULL, '10.81.12', 'kg', 'kg', 'kg', 50, 3, 3, NULL, 7, 5, NULL, 1.0, NULL, 1, 0, NULL, 'Polska'),
 (4, 2, 'USL-TRANSPORT', 'Usługa transportowa', 'Dowóz towaru do klienta', NULL, NULL, NULL, '49.41.19', 'usł.', 'usł.', NULL, NULL, 1, 1, NULL, NULL, NULL, NULL, NULL, 'Cena za kurs', 2, 0, NULL, NULL),
 (5, 4, 'KARTON', 'Karton zbiorczy zwrotny', NULL, NULL, NULL, NULL, NULL, 'szt.', 'szt.', NULL, NULL, 1, 1, NULL, NULL, NULL, NULL, NULL, NULL, 3, 0, NULL, NULL),
 (6, 1, 'KAWA-ZIARNO', 'Kawa ziarnista 1 kg', NULL, NULL, '5901234123488', NULL, '10.83.11', 'szt.', 'szt.', NULL, NULL, 1, 1, NULL, 7, NULL, NULL, NULL, 'Wycofana', 1, 1, NULL, NULL);
-- tc_CenaNetto0: purchase price (spSub_CenyPoziom_12); levels 1-3 named in tw_Parametr.
INSERT INTO tw_Cena (tc_Id, tc_IdTowar, tc_CenaNetto0, tc_CenaNetto1, tc_CenaNetto2, tc_CenaNetto3, tc_CenaBrutto1, tc_CenaBrutto2, tc_CenaBrutto3,
  tc_Narzut1, tc_Narzut2, tc_Narzut3, tc_Marza1, tc_Marza2, tc_Marza3, tc_Zysk1, tc_Zysk2, tc_Zysk3, tc_CenaNettoWaluta, tc_WalutaKurs, tc_WalutaId, tc_PodstawaKC) VALUES
 (1, 1, 18.5, 29.99, 24.39, 22.0, 36.89, 30.0, 27.06, 62.11, 31.84, 18.92, 38.31, 24.15, 15.91, 11.49, 5.89, 3.5, 7.0, 4.285, 'EUR', 0),
 (2, 2, 6.2, 9.99, 8.5, 8.0, 10.49, 8.93, 8.4, 61.13, 37.1, 29.03, 37.94, 27.06, 22.5, 3.79, 2.3, 1.8, NULL, NULL, NULL, 0),
 (3, 3, 3.1, 4.79, 4.2, 3.9, 5.03, 4.41, 4.09, 54.52, 35.48, 25.81, 35.28, 26.19, 20.51, 1.69, 1.1, 0.8, NULL, NULL, NULL, 0),
 (4, 4, NULL, 150.0, 120.0, 100.0, 184.5, 147.6, 123.0, NULL, NULL, NULL, 100.0, 100.0, 100.0, 150.0, 120.0, 100.0, NULL, NULL, NULL, 1),
 (5, 5, 2.0, 3.0, 3.0, 3.0, 3.69, 3.69, 3.69, 50.0, 50.0, 50.0, 33.33, 33.33, 33.33, 1.0, 1.0, 1.0, NULL, NULL, NULL, 0),
 (6, 6, 45.0, 79.99, 69.0, 65.0, 98.39, 84.87, 79.95, 77.76, 53.33, 44.44, 43.74, 34.78, 30.77, 34.99, 24.0, 20.0, NULL, NULL, NULL, 0);
INSERT INTO tw_Parametr VALUES (1, 'Detaliczna', 'Hurtowa', 'Specjalna', NULL, NULL, NULL, NULL, NULL, NULL, NULL,
 'Kod producenta', 'Kraj pochodzenia', '', '', NULL, NULL, NULL, NULL);
INSERT INTO sl_GrupaTw VALUES (1, 'Artykuły spożywcze'), (2, 'Usługi'), (3, 'Opakowania');
INSERT INTO sl_CechaTw VALUES (1, 'Promocja'), (2, 'Nowość'), (3, 'Bez glutenu');
INSERT INTO tw_CechaTw VALUES (1, 1, 1), (2, 1, 2), (3, 2, 3);
-- Warehouse 1: KAWA 40 (5 reserved), HERB 12 (all reserved), CUKIER none, KARTON 100; warehouse 2: KAWA 10.
INSERT INTO tw_Stan VALUES (1, 1, 40, 5), (2, 1, 12, 12), (3, 1, 0, 0), (5, 1, 100, 0), (1, 2, 10, 0);

-- dkp_Typ: 1 FZ, 2 FS, 21 PA (subtype 0 is the one read).
INSERT INTO dok_Parametr VALUES (1, 1, 0, 0, 0, 20, 0, 0), (2, 2, 0, 1, 1, 10, 1, 1), (3, 21, 0, 1, 0, 15, 1, 0), (4, 2, 1, 0, 0, 5, 0, 0);
-- pwp_Typ: 3 text, 4 amount; object 1003: sales invoice.
INSERT INTO pw_Pole (pwp_Id, pwp_TypObiektu, pwp_Pole, pwp_Typ, pwp_Format, pwp_Nazwa, pwp_RodzajSlownika, pwp_Wymagane, pwp_IdSlownika, pwp_Select, pwp_SortSelect) VALUES
 (1, 1003, 'pwd_Tekst01', 3, 255, 'Numer zlecenia AS', 0, 0, 1059, NULL, 1),
 (2, 1003, 'pwd_Kwota01', 4, 0, 'Kaucja', 0, 0, 1059, NULL, 1);

-- Next identifiers, above the seeded ones.
INSERT INTO ins_ident (ido_nazwa, ido_wartosc, ido_minIdValue) VALUES ('kh__Kontrahent', 100, 0), ('adr__Ewid', 100, 0), ('sl_Kategoria', 100, 0),
 ('tw__Towar', 100, 0), ('tw_Cena', 100, 0), ('pw_Pole', 100, 0), ('sl_CechaTw', 100, 0), ('sl_CechaKh', 100, 0), ('sl_GrupaKh', 100, 0),
 ('sl_GrupaTw', 100, 0), ('rb__RachBankowy', 100, 0), ('pd_Uzytkownik', 100, 0), ('sl_Magazyn', 100, 0), ('kh_CechaKh', 100, 0), ('tw_CechaTw', 100, 0);

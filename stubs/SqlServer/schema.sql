-- =====================================================================================
-- Stand-in for the ERP SQL Server database (the sample company database GTDEMO).
--
-- The SQL Server stand-in (stubs/SqlServer) creates every new database from this file.
-- It is plain SQL in SQLite dialect, but columns carry SQL Server type names
-- (INT, SMALLINT, TINYINT, BIT, MONEY, DECIMAL(p,s), DATETIME, VARCHAR(n) ...) so that
-- the stand-in reports proper SQL Server types to its clients.
--
-- It holds the ERP tables, columns and views that the program (zentalio), the plug-in
-- (norvoRo), the library (fenrerex) and the ERP API stand-in (stubs/InsERT) read
-- or write, with a small set of sample data. The tables of the program itself (ralsaza_*) are
-- not here: the program creates them.
--
-- Conventions
--   * Dates are text yyyy-MM-dd HH:mm:ss.fff, booleans (BIT) are 0/1.
--   * Ids are given explicitly. ins_ident holds the last id given per table (ido_Nazwa =
--     table name), new ids are allocated by raising it (never below MAX(id) of the table).
--
-- Meanings, as the code uses them
--   dok__Dokument.dok_Typ : 1 FZ purchase invoice, 2 FS sales invoice, 5 KFZ purchase
--       correction, 6 KFS sales correction, 11 WZ goods issue, 15 ZD order to a supplier,
--       16 ZK order from a customer.  dok_Podtyp: 0 ordinary (FS 2 = collective FS whose
--       WZ points at it with dok_DoDokId).
--   dok__Dokument.dok_DoDokId : the document this one follows: FS -> its ZK, WZ -> its FS,
--       KFS -> the corrected FS, FZ -> its ZD.  vwDokPowiazane lists these links in both
--       directions (pow_Id = the document asked about, dok_* = the linked document).
--   dok__Dokument other columns: dok_NrPelnyOryg = the number the other party gave (order
--       number of the customer on a ZK, invoice number of the supplier on an FZ),
--       dok_RodzajOperacjiVat = TransakcjaRodzajOperacjiVat (0 domestic, 1..4 and 12 are the
--       EU/export cases the exports test), dok_CenyPoziom = price level (PoziomCenyId),
--       dok_KwGotowka/Karta/Kredyt/Przelew/Raty = payment amounts, dok_PlatTermin = due date
--       of the credit amount, dok_Status = document state as the ERP API stand-in keeps it
--       (0 in the sample rows), dok_KwWartosc = gross value.
--   adr__Ewid.adr_TypAdresu : 1 customer/supplier main address (adr_IdObiektu = kh_Id),
--       2 customer delivery address (kh__Kontrahent.kh_AdresDostawy = 1),
--       7 warehouse address (adr_IdObiektu = mag_Id), 8 the company itself (adr_Id = 1,
--       adr_IdObiektu = pd_Id).
--   adr_Historia : the address as it stood on a document (dok_PlatnikAdreshId,
--       dok_OdbiorcaAdreshId), adrh_IdAdresu = the adr__Ewid row it copies.
--   kh__Kontrahent.kh_Pole1..8 : customer custom fields, their labels are in
--       kh_parametrG.khp_Nazwa1..8. With the default configuration of the program
--       (konf.VInt4=0, VInt5=1, VInt6=2): kh_Pole1 = GLN/ILN of the buyer (head office),
--       kh_Pole2 = GLN/ILN of the delivery point (branch), kh_Pole3 = CodeByBuyer (our code
--       at the buyer). kh_Pole4 Kontrahent BIC and kh_Pole5 Synchronizacja Tw are read
--       only when konf.VInt8 / VInt7 point at them.
--   kh__Kontrahent.kh_Rodzaj : 0 customer and supplier, 1 customer, 2 supplier (sample).
--   kh__Kontrahent.kh_Cena : the price level of the customer (1..3, see vwPoziomyCenWaluty).
--   tw__Towar.tw_Rodzaj : 1 goods, 2 service.  tw_Pole1..8 labels: tw_Parametr.twp_Nazwa1..8.
--   tw_KodKreskowy : additional barcodes (the basic one is tw__Towar.tw_PodstKodKresk).
--   tw_JednMiary : additional units of a product (jm_IdJednMiary = unit name,
--       jm_Przelicznik = base units in one of it), the basic unit is tw__Towar.tw_JednMiary.
--   pw_Pole : extended custom fields, pwp_TypObiektu -12 customers, -14 products,
--       -150 warehouses, -26 and -37 correction documents, pwp_Typ 1 date, 3 text,
--       4 amount, 6 choice from an SQL list (value = an id), pwp_Pole names the pw_Dane
--       column that holds the value.
--   pw_Dane : one row per object (pwd_TypObiektu, pwd_IdObiektu) with the value columns.
--   fl__Flagi.flg_IdGrupy : flag group per document type: 4 FS, 5 KFS, 8 ZK, 9 ZD (as
--       UstawFlage maps them), 10 FZ, 11 KFZ, 12 WZ (Wspolne_RALSAZA.relacja_dok_typ_fl_grupy).
--   fl_Wartosc : the flag set on an object (flw_TypObiektu 0 = document).
--   sl_StawkaVAT : vat_Symbol zw = exempt (rate 0), vat_CzyWidoczna = offered for use.
--   sl_Kategoria.kat_Typ : 2 = categories the program lists for exported documents.
--   rb__RachBankowy.rb_TypObiektu : 0 = accounts of the company.
--   pd__Podmiot.pd_OpisDzialalnosci : read by the program as GLN/ILN of the seller.
--   su_Parametr (su_Id = 1) : sales settings; su_AbonamentDo = the last day of the ERP's
--       subscription (GT_SferaGT.AbonamentLiczbaDni counts the days left to it).
--   dok_Pozycja : document lines. On a correction (KFS/KFZ) the ordinary columns hold the
--       line before the correction and the *PoKorekcie columns the line after it,
--       ob_DoId = the corrected line.
--   dok_Vat : VAT summary rows of a document in dv_Lp order. dv_Rodzaj 0 ordinary row,
--       corrections hold three rows per rate: 1 before, 2 the correction (difference),
--       3 after.
--   ins_wersja : the ERP database version number the program compares (GTWersja) and its
--       edition, wer_Program 'Subiekt' or 'Navireo' (Myconn.Navireo); the stand-in makes a
--       database whose name begins with NAVDEMO as 'Navireo'.
-- =====================================================================================


-- ---------------------------------------------------------------- ids and version
CREATE TABLE ins_ident (
    ido_Nazwa           VARCHAR(50)  NOT NULL PRIMARY KEY,
    ido_Wartosc         INT          NOT NULL DEFAULT 0
);

CREATE TABLE ins_wersja (
    wer_Id              INT          NOT NULL PRIMARY KEY,
    wer_Program         VARCHAR(50)  NOT NULL,
    wer_Wersja          INT          NOT NULL
);

-- ---------------------------------------------------------------- company, operators
CREATE TABLE pd__Podmiot (
    pd_Id               INT          NOT NULL PRIMARY KEY,
    pd_licEmail         VARCHAR(100) NULL,
    pd_NIPUE            VARCHAR(20)  NULL,
    pd_REGON            VARCHAR(20)  NULL,
    pd_OpisDzialalnosci VARCHAR(255) NULL,
    pd_TypKsiegowosci   TINYINT      NOT NULL DEFAULT 0
);

CREATE TABLE pd_Uzytkownik (
    uz_Id               INT          NOT NULL PRIMARY KEY,
    uz_Nazwisko         VARCHAR(51)  NOT NULL,
    uz_Imie             VARCHAR(20)  NOT NULL DEFAULT '',
    uz_Identyfikator    VARCHAR(20)  NOT NULL,
    uz_Haslo            VARCHAR(50)  NOT NULL DEFAULT '',
    uz_Aktywny          BIT          NOT NULL DEFAULT 1
);

CREATE TABLE pd_Sesja (
    ses_Id              INT          NOT NULL PRIMARY KEY,
    ses_IdUzytkownika   INT          NOT NULL,
    ses_IdAplikacji     INT          NOT NULL,
    ses_Stanowisko      VARCHAR(50)  NULL,
    ses_Poczatek        DATETIME     NOT NULL,
    ses_Aktywnosc       DATETIME     NULL
);

CREATE TABLE su_Parametr (
    su_Id                       INT  NOT NULL PRIMARY KEY,
    su_WymagajPrzyczynyKorekty  BIT  NOT NULL DEFAULT 0,
    su_AbonamentDo              DATETIME NULL
);

CREATE TABLE rb__RachBankowy (
    rb_Id               INT          NOT NULL PRIMARY KEY,
    rb_TypObiektu       INT          NOT NULL DEFAULT 0,
    rb_IdObiektu        INT          NULL,
    rb_Nazwa            VARCHAR(50)  NOT NULL,
    rb_Bank             VARCHAR(100) NULL,
    rb_Numer            VARCHAR(50)  NOT NULL,
    rb_Podstawowy       BIT          NOT NULL DEFAULT 0
);

-- ---------------------------------------------------------------- dictionaries
CREATE TABLE sl_Panstwo (
    pa_Id               INT          NOT NULL PRIMARY KEY,
    pa_Nazwa            VARCHAR(50)  NOT NULL,
    pa_KodPanstwaUE     VARCHAR(2)   NULL,
    pa_KodPanstwaISO    VARCHAR(2)   NULL
);

CREATE TABLE sl_KrajPochodzenia (
    krp_Id              INT          NOT NULL PRIMARY KEY,
    krp_Nazwa           VARCHAR(50)  NOT NULL,
    krp_Kod             VARCHAR(2)   NOT NULL
);

CREATE TABLE sl_Wojewodztwo (
    woj_Id              INT          NOT NULL PRIMARY KEY,
    woj_Nazwa           VARCHAR(50)  NOT NULL
);

CREATE TABLE sl_StawkaVAT (
    vat_Id              INT          NOT NULL PRIMARY KEY,
    vat_Nazwa           VARCHAR(20)  NOT NULL,
    vat_Symbol          VARCHAR(5)   NOT NULL,
    vat_Stawka          MONEY        NOT NULL,
    vat_CzyWidoczna     BIT          NOT NULL DEFAULT 1,
    vat_Pozycja         INT          NOT NULL DEFAULT 0
);

CREATE TABLE sl_Magazyn (
    mag_Id              INT          NOT NULL PRIMARY KEY,
    mag_Symbol          VARCHAR(3)   NOT NULL,
    mag_Nazwa           VARCHAR(50)  NOT NULL,
    mag_Opis            VARCHAR(255) NULL,
    mag_Glowny          BIT          NOT NULL DEFAULT 0
);

CREATE TABLE sl_Kategoria (
    kat_Id              INT          NOT NULL PRIMARY KEY,
    kat_Nazwa           VARCHAR(50)  NOT NULL,
    kat_Typ             INT          NOT NULL,
    kat_Podtytul        VARCHAR(50)  NULL
);

CREATE TABLE sl_PrzyczynaKorekty (
    pkr_Id              INT          NOT NULL PRIMARY KEY,
    pkr_Nazwa           VARCHAR(100) NOT NULL
);

CREATE TABLE sl_CechaKh (
    ckh_Id              INT          NOT NULL PRIMARY KEY,
    ckh_Nazwa           VARCHAR(50)  NOT NULL
);

CREATE TABLE sl_CechaTw (
    ctw_Id              INT          NOT NULL PRIMARY KEY,
    ctw_Nazwa           VARCHAR(50)  NOT NULL
);

-- ---------------------------------------------------------------- flags
CREATE TABLE fl__Flagi (
    flg_Id                  INT          NOT NULL PRIMARY KEY,
    flg_Numer               INT          NOT NULL,
    flg_Text                VARCHAR(50)  NOT NULL,
    flg_IdGrupy             INT          NOT NULL,
    flg_Domyslna            BIT          NOT NULL DEFAULT 0,
    flg_DomyslnyKomentarz   VARCHAR(255) NULL
);

CREATE TABLE fl_Wartosc (
    flw_IdGrupyFlag         INT          NOT NULL,
    flw_TypObiektu          INT          NOT NULL DEFAULT 0,
    flw_IdObiektu           INT          NOT NULL,
    flw_IdFlagi             INT          NOT NULL,
    flw_Komentarz           VARCHAR(255) NULL,
    flw_IdUzytkownika       INT          NULL,
    flw_CzasOstatniejZmiany DATETIME     NULL,
    PRIMARY KEY (flw_IdGrupyFlag, flw_TypObiektu, flw_IdObiektu)
);

-- ---------------------------------------------------------------- extended custom fields
CREATE TABLE pw_Pole (
    pwp_Id              INT          NOT NULL PRIMARY KEY,
    pwp_TypObiektu      INT          NOT NULL,
    pwp_Typ             INT          NOT NULL,
    pwp_Nazwa           VARCHAR(50)  NOT NULL,
    pwp_Pole            VARCHAR(50)  NOT NULL,
    pwp_Grupa           VARCHAR(50)  NULL,
    pwp_Dlugosc         INT          NULL,
    pwp_Sql             TEXT         NULL
);

CREATE TABLE pw_Dane (
    pwd_Id              INT          NOT NULL PRIMARY KEY,
    pwd_TypObiektu      INT          NOT NULL,
    pwd_IdObiektu       INT          NOT NULL,
    pwd_Tekst01         VARCHAR(255) NULL,
    pwd_Tekst02         VARCHAR(255) NULL,
    pwd_Tekst03         VARCHAR(255) NULL,
    pwd_Tekst04         VARCHAR(255) NULL,
    pwd_Tekst05         VARCHAR(255) NULL,
    pwd_Tekst06         VARCHAR(255) NULL,
    pwd_Tekst07         VARCHAR(255) NULL,
    pwd_Tekst08         VARCHAR(255) NULL,
    pwd_Tekst09         VARCHAR(255) NULL,
    pwd_Tekst10         VARCHAR(255) NULL,
    pwd_Kwota01         DECIMAL(18,4) NULL,
    pwd_Kwota02         DECIMAL(18,4) NULL,
    pwd_Kwota03         DECIMAL(18,4) NULL,
    pwd_Kwota04         DECIMAL(18,4) NULL,
    pwd_Kwota05         DECIMAL(18,4) NULL,
    pwd_Data01          DATETIME     NULL,
    pwd_Data02          DATETIME     NULL,
    pwd_Data03          DATETIME     NULL,
    pwd_Data04          DATETIME     NULL,
    pwd_Data05          DATETIME     NULL,
    pwd_Liczba01        INT          NULL,
    pwd_Liczba02        INT          NULL,
    pwd_Liczba03        INT          NULL,
    pwd_Liczba04        INT          NULL,
    pwd_Liczba05        INT          NULL
);

-- ---------------------------------------------------------------- addresses
CREATE TABLE adr__Ewid (
    adr_Id              INT          NOT NULL PRIMARY KEY,
    adr_IdObiektu       INT          NOT NULL,
    adr_TypAdresu       INT          NOT NULL,
    adr_Symbol          VARCHAR(20)  NULL,
    adr_Nazwa           VARCHAR(50)  NULL,
    adr_NazwaPelna      VARCHAR(255) NULL,
    adr_Adres           VARCHAR(60)  NULL,
    adr_Ulica           VARCHAR(60)  NULL,
    adr_NrDomu          VARCHAR(10)  NULL,
    adr_NrLokalu        VARCHAR(10)  NULL,
    adr_Kod             VARCHAR(8)   NULL,
    adr_Miejscowosc     VARCHAR(40)  NULL,
    adr_IdPanstwo       INT          NULL,
    adr_IdWojewodztwo   INT          NULL,
    adr_NIP             VARCHAR(20)  NULL,
    adr_Telefon         VARCHAR(35)  NULL
);

CREATE TABLE adr_Historia (
    adrh_Id             INT          NOT NULL PRIMARY KEY,
    adrh_IdAdresu       INT          NOT NULL,
    adrh_Symbol         VARCHAR(20)  NULL,
    adrh_Nazwa          VARCHAR(50)  NULL,
    adrh_NazwaPelna     VARCHAR(255) NULL,
    adrh_Adres          VARCHAR(60)  NULL,
    adrh_Ulica          VARCHAR(60)  NULL,
    adrh_NrDomu         VARCHAR(10)  NULL,
    adrh_NrLokalu       VARCHAR(10)  NULL,
    adrh_Kod            VARCHAR(8)   NULL,
    adrh_Miejscowosc    VARCHAR(40)  NULL,
    adrh_IdPanstwo      INT          NULL,
    adrh_NIP            VARCHAR(20)  NULL
);

-- ---------------------------------------------------------------- customers and suppliers
CREATE TABLE kh__Kontrahent (
    kh_Id               INT          NOT NULL PRIMARY KEY,
    kh_Symbol           VARCHAR(20)  NOT NULL,
    kh_Rodzaj           TINYINT      NOT NULL DEFAULT 0,
    kh_IdGrupa          INT          NULL,
    kh_Cena             INT          NULL,
    kh_AdresDostawy     BIT          NOT NULL DEFAULT 0,
    kh_Email            VARCHAR(255) NULL,
    kh_Uwagi            VARCHAR(500) NULL,
    kh_Zablokowany      BIT          NOT NULL DEFAULT 0,
    kh_Pole1            VARCHAR(50)  NULL,
    kh_Pole2            VARCHAR(50)  NULL,
    kh_Pole3            VARCHAR(50)  NULL,
    kh_Pole4            VARCHAR(50)  NULL,
    kh_Pole5            VARCHAR(50)  NULL,
    kh_Pole6            VARCHAR(50)  NULL,
    kh_Pole7            VARCHAR(50)  NULL,
    kh_Pole8            VARCHAR(50)  NULL
);

CREATE TABLE kh_parametrG (
    khp_Id              INT          NOT NULL PRIMARY KEY,
    khp_Nazwa1          VARCHAR(50)  NULL,
    khp_Nazwa2          VARCHAR(50)  NULL,
    khp_Nazwa3          VARCHAR(50)  NULL,
    khp_Nazwa4          VARCHAR(50)  NULL,
    khp_Nazwa5          VARCHAR(50)  NULL,
    khp_Nazwa6          VARCHAR(50)  NULL,
    khp_Nazwa7          VARCHAR(50)  NULL,
    khp_Nazwa8          VARCHAR(50)  NULL
);

CREATE TABLE kh_CechaKh (
    ck_IdCecha          INT          NOT NULL,
    ck_IdKhnt           INT          NOT NULL,
    PRIMARY KEY (ck_IdCecha, ck_IdKhnt)
);

-- ---------------------------------------------------------------- products
CREATE TABLE tw__Towar (
    tw_Id               INT          NOT NULL PRIMARY KEY,
    tw_Symbol           VARCHAR(20)  NOT NULL,
    tw_Nazwa            VARCHAR(50)  NOT NULL,
    tw_Opis             VARCHAR(255) NULL,
    tw_Uwagi            VARCHAR(500) NULL,
    tw_Rodzaj           TINYINT      NOT NULL DEFAULT 1,
    tw_JednMiary        VARCHAR(10)  NOT NULL,
    tw_PodstKodKresk    VARCHAR(20)  NULL,
    tw_DostSymbol       VARCHAR(20)  NULL,
    tw_PKWiU            VARCHAR(20)  NULL,
    tw_KodTowaru        VARCHAR(20)  NULL,
    tw_Masa             DECIMAL(18,4) NULL,
    tw_IdOpakowanie     INT          NULL,
    tw_IdVatSp          INT          NOT NULL,
    tw_IdVatZak         INT          NOT NULL,
    tw_IdPodstDostawca  INT          NULL,
    tw_Zablokowany      BIT          NOT NULL DEFAULT 0,
    tw_Pole1            VARCHAR(50)  NULL,
    tw_Pole2            VARCHAR(50)  NULL,
    tw_Pole3            VARCHAR(50)  NULL,
    tw_Pole4            VARCHAR(50)  NULL,
    tw_Pole5            VARCHAR(50)  NULL,
    tw_Pole6            VARCHAR(50)  NULL,
    tw_Pole7            VARCHAR(50)  NULL,
    tw_Pole8            VARCHAR(50)  NULL
);

CREATE TABLE tw_Parametr (
    twp_Id              INT          NOT NULL PRIMARY KEY,
    twp_Nazwa1          VARCHAR(50)  NULL,
    twp_Nazwa2          VARCHAR(50)  NULL,
    twp_Nazwa3          VARCHAR(50)  NULL,
    twp_Nazwa4          VARCHAR(50)  NULL,
    twp_Nazwa5          VARCHAR(50)  NULL,
    twp_Nazwa6          VARCHAR(50)  NULL,
    twp_Nazwa7          VARCHAR(50)  NULL,
    twp_Nazwa8          VARCHAR(50)  NULL,
    twp_KodUnikalny     BIT          NOT NULL DEFAULT 1,
    twp_KodNumeryczny   BIT          NOT NULL DEFAULT 1,
    twp_NazwaCeny1      VARCHAR(20)  NULL,
    twp_NazwaCeny2      VARCHAR(20)  NULL,
    twp_NazwaCeny3      VARCHAR(20)  NULL,
    twp_WalutaCeny1     VARCHAR(3)   NULL,
    twp_WalutaCeny2     VARCHAR(3)   NULL,
    twp_WalutaCeny3     VARCHAR(3)   NULL
);

CREATE TABLE tw_Cena (
    tc_Id               INT          NOT NULL PRIMARY KEY,
    tc_IdTowar          INT          NOT NULL,
    tc_CenaNetto1       MONEY        NOT NULL DEFAULT 0,
    tc_CenaNetto2       MONEY        NOT NULL DEFAULT 0,
    tc_CenaNetto3       MONEY        NOT NULL DEFAULT 0,
    tc_CenaBrutto1      MONEY        NOT NULL DEFAULT 0,
    tc_CenaBrutto2      MONEY        NOT NULL DEFAULT 0,
    tc_CenaBrutto3      MONEY        NOT NULL DEFAULT 0
);

CREATE TABLE tw_KodKreskowy (
    kk_Id               INT          NOT NULL PRIMARY KEY,
    kk_IdTowar          INT          NOT NULL,
    kk_Kod              VARCHAR(20)  NOT NULL,
    kk_IdJednMiary      VARCHAR(10)  NULL
);

CREATE TABLE tw_JednMiary (
    jm_IdTowar          INT          NOT NULL,
    jm_IdJednMiary      VARCHAR(10)  NOT NULL,
    jm_Przelicznik      DECIMAL(18,4) NOT NULL DEFAULT 1,
    PRIMARY KEY (jm_IdTowar, jm_IdJednMiary)
);

CREATE TABLE tw_CechaTw (
    cht_IdCecha         INT          NOT NULL,
    cht_IdTowar         INT          NOT NULL,
    PRIMARY KEY (cht_IdCecha, cht_IdTowar)
);

-- ---------------------------------------------------------------- documents
CREATE TABLE dok__Dokument (
    dok_Id                  INT          NOT NULL PRIMARY KEY,
    dok_Typ                 SMALLINT     NOT NULL,
    dok_Podtyp              TINYINT      NOT NULL DEFAULT 0,
    dok_Podtytul            VARCHAR(50)  NULL,
    dok_MagId               INT          NULL,
    dok_Nr                  INT          NULL,
    dok_NrPelny             VARCHAR(30)  NOT NULL,
    dok_NrPelnyOryg         VARCHAR(30)  NULL,
    dok_DoDokId             INT          NULL,
    dok_DoDokNrPelny        VARCHAR(30)  NULL,
    dok_DoDokDataWyst       DATETIME     NULL,
    dok_DataWyst            DATETIME     NOT NULL,
    dok_DataMag             DATETIME     NULL,
    dok_DataOtrzym          DATETIME     NULL,
    dok_DataZakonczenia     DATETIME     NULL,
    dok_TerminRealizacji    DATETIME     NULL,
    dok_PlatnikId           INT          NULL,
    dok_PlatnikAdreshId     INT          NULL,
    dok_OdbiorcaId          INT          NULL,
    dok_OdbiorcaAdreshId    INT          NULL,
    dok_PersonelId          INT          NULL,
    dok_Wystawil            VARCHAR(40)  NULL,
    dok_Status              TINYINT      NOT NULL DEFAULT 0,
    dok_KatId               INT          NULL,
    dok_Uwagi               VARCHAR(500) NULL,
    dok_RodzajOperacjiVat   TINYINT      NOT NULL DEFAULT 0,
    dok_Waluta              VARCHAR(3)   NOT NULL DEFAULT 'PLN',
    dok_WalutaKurs          DECIMAL(18,4) NOT NULL DEFAULT 1,
    dok_WalutaDataKursu     DATETIME     NULL,
    dok_CenyPoziom          INT          NULL,
    dok_CenyKurs            DECIMAL(18,4) NOT NULL DEFAULT 1,
    dok_CenyDataKursu       DATETIME     NULL,
    dok_Rabat               DECIMAL(10,4) NOT NULL DEFAULT 0,
    dok_Rezerwacja          BIT          NOT NULL DEFAULT 0,
    dok_WartNetto           MONEY        NOT NULL DEFAULT 0,
    dok_WartVat             MONEY        NOT NULL DEFAULT 0,
    dok_WartBrutto          MONEY        NOT NULL DEFAULT 0,
    dok_KwWartosc           MONEY        NOT NULL DEFAULT 0,
    dok_KwGotowka           MONEY        NOT NULL DEFAULT 0,
    dok_KwKarta             MONEY        NOT NULL DEFAULT 0,
    dok_KwKredyt            MONEY        NOT NULL DEFAULT 0,
    dok_KwPrzelew           MONEY        NOT NULL DEFAULT 0,
    dok_KwRaty              MONEY        NOT NULL DEFAULT 0,
    dok_KartaId             INT          NULL,
    dok_KredytId            INT          NULL,
    dok_RatyId              INT          NULL,
    dok_PlatTermin          DATETIME     NULL,
    dok_MechanizmPodzielonejPlatnosci BIT NOT NULL DEFAULT 0
);

CREATE TABLE dok_Pozycja (
    ob_Id                           INT          NOT NULL PRIMARY KEY,
    ob_DokId                        INT          NOT NULL,
    ob_DoId                         INT          NULL,
    ob_Lp                           INT          NOT NULL,
    ob_TowId                        INT          NULL,
    ob_UslJednorazowa               BIT          NOT NULL DEFAULT 0,
    ob_UslJednNazwa                 VARCHAR(50)  NULL,
    ob_UslJednPKWiU                 VARCHAR(20)  NULL,
    ob_Opis                         VARCHAR(255) NULL,
    ob_KodDostawy                   VARCHAR(20)  NULL,
    ob_Jm                           VARCHAR(10)  NOT NULL,
    ob_Ilosc                        DECIMAL(18,4) NOT NULL DEFAULT 0,
    ob_CenaNetto                    MONEY        NOT NULL DEFAULT 0,
    ob_CenaBrutto                   MONEY        NOT NULL DEFAULT 0,
    ob_Rabat                        DECIMAL(10,4) NOT NULL DEFAULT 0,
    ob_CenaNettoPoRabacie           MONEY        NOT NULL DEFAULT 0,
    ob_CenaBruttoPoRabacie          MONEY        NOT NULL DEFAULT 0,
    ob_WartNetto                    MONEY        NOT NULL DEFAULT 0,
    ob_WartVat                      MONEY        NOT NULL DEFAULT 0,
    ob_WartBrutto                   MONEY        NOT NULL DEFAULT 0,
    ob_VatId                        INT          NULL,
    ob_VatProc                      DECIMAL(5,2) NOT NULL DEFAULT 0,
    ob_PrzyczynaKorektyId           INT          NULL,
    ob_IloscPoKorekcie              DECIMAL(18,4) NULL,
    ob_CenaNettoPoKorekcie          MONEY        NULL,
    ob_CenaBruttoPoKorekcie         MONEY        NULL,
    ob_RabatPoKorekcie              DECIMAL(10,4) NULL,
    ob_CenaNettoPoRabaciePoKorekcie  MONEY       NULL,
    ob_CenaBruttoPoRabaciePoKorekcie MONEY       NULL,
    ob_WartNettoPoKorekcie          MONEY        NULL,
    ob_WartVatPoKorekcie            MONEY        NULL,
    ob_WartBruttoPoKorekcie         MONEY        NULL,
    ob_VatIdPoKorekcie              INT          NULL,
    ob_VatProcPoKorekcie            DECIMAL(5,2) NULL
);

CREATE TABLE dok_Vat (
    dv_Id               INT          NOT NULL PRIMARY KEY,
    dv_DokId            INT          NOT NULL,
    dv_Lp               INT          NOT NULL,
    dv_Rodzaj           TINYINT      NOT NULL DEFAULT 0,
    dv_VatId            INT          NOT NULL,
    dv_VatProc          DECIMAL(5,2) NOT NULL,
    dv_WartNetto        MONEY        NOT NULL DEFAULT 0,
    dv_WartVat          MONEY        NOT NULL DEFAULT 0,
    dv_WartBrutto       MONEY        NOT NULL DEFAULT 0
);

-- ---------------------------------------------------------------- views
-- Documents linked to a document, both ways along dok_DoDokId.
CREATE VIEW vwDokPowiazane AS
    SELECT P.dok_Id AS pow_Id, D.dok_Id AS dok_Id, D.dok_Typ AS dok_Typ, D.dok_Podtyp AS dok_Podtyp,
           D.dok_NrPelny AS dok_NrPelny, D.dok_NrPelnyOryg AS dok_NrPelnyOryg,
           D.dok_DataWyst AS dok_DataWyst, D.dok_KwWartosc AS dok_KwWartosc
      FROM dok__Dokument P INNER JOIN dok__Dokument D ON D.dok_DoDokId = P.dok_Id
    UNION ALL
    SELECT P.dok_Id, D.dok_Id, D.dok_Typ, D.dok_Podtyp,
           D.dok_NrPelny, D.dok_NrPelnyOryg,
           D.dok_DataWyst, D.dok_KwWartosc
      FROM dok__Dokument P INNER JOIN dok__Dokument D ON P.dok_DoDokId = D.dok_Id;

-- Price levels (IDENT = kh__Kontrahent.kh_Cena = dok_CenyPoziom) with their names and
-- currencies from tw_Parametr.
CREATE VIEW vwPoziomyCenWaluty AS
    SELECT 1 AS IDENT, twp_NazwaCeny1 AS NAZWA, twp_WalutaCeny1 AS WALUTA FROM tw_Parametr
    UNION ALL
    SELECT 2, twp_NazwaCeny2, twp_WalutaCeny2 FROM tw_Parametr
    UNION ALL
    SELECT 3, twp_NazwaCeny3, twp_WalutaCeny3 FROM tw_Parametr;


-- =====================================================================================
-- Sample data
-- =====================================================================================

INSERT INTO ins_wersja (wer_Id, wer_Program, wer_Wersja) VALUES (1, 'Subiekt', 5900);

-- ---------------------------------------------------------------- company (adr__Ewid 1, type 8)
INSERT INTO pd__Podmiot (pd_Id, pd_licEmail, pd_NIPUE, pd_REGON, pd_OpisDzialalnosci, pd_TypKsiegowosci)
VALUES (1, 'biuro@hurtownia-przyklad.example', 'PL7251801126', '301234567', '5909999000013', 1);

INSERT INTO pd_Uzytkownik (uz_Id, uz_Nazwisko, uz_Imie, uz_Identyfikator, uz_Haslo, uz_Aktywny) VALUES
    (1, 'Szef',     '',    'SZEF',     'szef', 1),
    (2, 'Kowalski', 'Jan', 'KOWALSKI', '',     1);

INSERT INTO su_Parametr (su_Id, su_WymagajPrzyczynyKorekty, su_AbonamentDo) VALUES (1, 0, '2039-12-31');

INSERT INTO rb__RachBankowy (rb_Id, rb_TypObiektu, rb_IdObiektu, rb_Nazwa, rb_Bank, rb_Numer, rb_Podstawowy)
VALUES (1, 0, 1, 'Rachunek podstawowy', 'Bank Przykładowy S.A.', '12 1140 2004 0000 3102 7654 3210', 1);

-- ---------------------------------------------------------------- dictionaries
INSERT INTO sl_Panstwo (pa_Id, pa_Nazwa, pa_KodPanstwaUE, pa_KodPanstwaISO) VALUES
    (1, 'Polska',  'PL', 'PL'),
    (2, 'Niemcy',  'DE', 'DE'),
    (3, 'Czechy',  'CZ', 'CZ'),
    (4, 'Ukraina', NULL, NULL);

INSERT INTO sl_KrajPochodzenia (krp_Id, krp_Nazwa, krp_Kod) VALUES
    (1, 'Polska',  'PL'),
    (2, 'Niemcy',  'DE'),
    (3, 'Czechy',  'CZ'),
    (4, 'Ukraina', 'UA');

INSERT INTO sl_Wojewodztwo (woj_Id, woj_Nazwa) VALUES
    (1, 'dolnośląskie'), (2, 'kujawsko-pomorskie'), (3, 'lubelskie'), (4, 'lubuskie'),
    (5, 'łódzkie'), (6, 'małopolskie'), (7, 'mazowieckie'), (8, 'opolskie'),
    (9, 'podkarpackie'), (10, 'podlaskie'), (11, 'pomorskie'), (12, 'śląskie'),
    (13, 'świętokrzyskie'), (14, 'warmińsko-mazurskie'), (15, 'wielkopolskie'),
    (16, 'zachodniopomorskie');

INSERT INTO sl_StawkaVAT (vat_Id, vat_Nazwa, vat_Symbol, vat_Stawka, vat_CzyWidoczna, vat_Pozycja) VALUES
    (1, '23%', '23', 23, 1, 1),
    (2, '8%',  '8',  8,  1, 2),
    (3, '5%',  '5',  5,  1, 3),
    (4, '0%',  '0',  0,  1, 4),
    (5, 'zw.', 'zw', 0,  1, 5);

INSERT INTO sl_Magazyn (mag_Id, mag_Symbol, mag_Nazwa, mag_Opis, mag_Glowny) VALUES
    (1, 'MAG', 'Magazyn główny',  '5909999000112', 1),
    (2, 'WRO', 'Magazyn Wrocław', '5909999000129', 0);

INSERT INTO sl_Kategoria (kat_Id, kat_Nazwa, kat_Typ, kat_Podtytul) VALUES
    (1, 'Sprzedaż', 2, ''),
    (2, 'Zakup',    1, '');

INSERT INTO sl_PrzyczynaKorekty (pkr_Id, pkr_Nazwa) VALUES
    (1, 'Zwrot towaru'),
    (2, 'Rabat potransakcyjny'),
    (3, 'Błędna cena');

INSERT INTO sl_CechaKh (ckh_Id, ckh_Nazwa) VALUES (1, 'EDI'), (2, 'EDI automatycznie');

INSERT INTO sl_CechaTw (ctw_Id, ctw_Nazwa) VALUES (1, 'Usługa jednorazowa');

INSERT INTO fl__Flagi (flg_Id, flg_Numer, flg_Text, flg_IdGrupy, flg_Domyslna, flg_DomyslnyKomentarz) VALUES
    (1, 1, 'Pilne', 4, 0, ''),
    (2, 1, 'Pilne', 5, 0, ''),
    (3, 1, 'Pilne', 8, 0, ''),
    (4, 1, 'Pilne', 9, 0, '');

-- ---------------------------------------------------------------- addresses
-- 1 company (type 8), 2..6 customers/suppliers 1..5 (type 1), 7 delivery address of
-- customer 3 (type 2), 8, 9 warehouses 1, 2 (type 7).
INSERT INTO adr__Ewid (adr_Id, adr_IdObiektu, adr_TypAdresu, adr_Symbol, adr_Nazwa, adr_NazwaPelna, adr_Adres, adr_Ulica, adr_NrDomu, adr_NrLokalu, adr_Kod, adr_Miejscowosc, adr_IdPanstwo, adr_IdWojewodztwo, adr_NIP, adr_Telefon) VALUES
    (1, 1, 8, 'FIRMA',      'Hurtownia Przykład',            'Hurtownia Spożywcza Przykład Sp. z o.o.',        'ul. Magazynowa 5',      'Magazynowa',   '5',  NULL, '61-001', 'Poznań',   1, 15, '725-180-11-26', '61 800 10 00'),
    (2, 1, 1, 'SIEC-MARKET','Sieć Market',                   'Sieć Market Sp. z o.o.',                         'ul. Handlowa 10',       'Handlowa',     '10', NULL, '02-001', 'Warszawa', 1, 7,  '677-002-34-54', '22 500 10 00'),
    (3, 2, 1, 'MARKET-KRK', 'Sieć Market - sklep nr 12',     'Sieć Market Sp. z o.o. Sklep nr 12 Kraków',      'ul. Długa 12/3',        'Długa',        '12', '3',  '31-147', 'Kraków',   1, 6,  '677-002-34-54', '12 400 12 12'),
    (4, 3, 1, 'DELTA',      'Hurtownia Delta',               'Hurtownia Delta Jan Nowak',                      'ul. Piotrkowska 100',   'Piotrkowska',  '100',NULL, '90-001', 'Łódź',     1, 5,  '951-203-45-67', '42 600 00 01'),
    (5, 4, 1, 'ALFA',       'Alfa Dystrybucja',              'Alfa Dystrybucja Sp. z o.o.',                    'ul. Kawowa 7',          'Kawowa',       '7',  NULL, '60-101', 'Poznań',   1, 15, '781-190-34-55', '61 700 00 07'),
    (6, 5, 1, 'BETA',       'Beta Import',                   'Beta Import S.A.',                               'ul. Portowa 3',         'Portowa',      '3',  NULL, '80-001', 'Gdańsk',   1, 11, '527-260-11-30', '58 300 00 03'),
    (7, 3, 2, 'DELTA',      'Hurtownia Delta - magazyn',     'Hurtownia Delta Jan Nowak Magazyn Zgierz',       'ul. Składowa 2',        'Składowa',     '2',  NULL, '95-100', 'Zgierz',   1, 5,  NULL,            NULL),
    (8, 1, 7, 'MAG',        'Magazyn główny',                'Magazyn główny',                                 'ul. Magazynowa 5',      'Magazynowa',   '5',  NULL, '61-001', 'Poznań',   1, 15, NULL,            NULL),
    (9, 2, 7, 'WRO',        'Magazyn Wrocław',               'Magazyn Wrocław',                                'ul. Składowa 8',        'Składowa',     '8',  NULL, '50-001', 'Wrocław',  1, 1,  NULL,            NULL);

-- Addresses as they stand on the sample documents (copies of adr__Ewid 2..6).
INSERT INTO adr_Historia (adrh_Id, adrh_IdAdresu, adrh_Symbol, adrh_Nazwa, adrh_NazwaPelna, adrh_Adres, adrh_Ulica, adrh_NrDomu, adrh_NrLokalu, adrh_Kod, adrh_Miejscowosc, adrh_IdPanstwo, adrh_NIP) VALUES
    (1, 2, 'SIEC-MARKET','Sieć Market',               'Sieć Market Sp. z o.o.',                    'ul. Handlowa 10',     'Handlowa',    '10', NULL, '02-001', 'Warszawa', 1, '677-002-34-54'),
    (2, 3, 'MARKET-KRK', 'Sieć Market - sklep nr 12', 'Sieć Market Sp. z o.o. Sklep nr 12 Kraków', 'ul. Długa 12/3',      'Długa',       '12', '3',  '31-147', 'Kraków',   1, '677-002-34-54'),
    (3, 4, 'DELTA',      'Hurtownia Delta',           'Hurtownia Delta Jan Nowak',                 'ul. Piotrkowska 100', 'Piotrkowska', '100',NULL, '90-001', 'Łódź',     1, '951-203-45-67'),
    (4, 5, 'ALFA',       'Alfa Dystrybucja',          'Alfa Dystrybucja Sp. z o.o.',               'ul. Kawowa 7',        'Kawowa',      '7',  NULL, '60-101', 'Poznań',   1, '781-190-34-55'),
    (5, 6, 'BETA',       'Beta Import',               'Beta Import S.A.',                          'ul. Portowa 3',       'Portowa',     '3',  NULL, '80-001', 'Gdańsk',   1, '527-260-11-30');

-- ---------------------------------------------------------------- customers and suppliers
-- 1 head office of a retail chain (payer), 2 one of its shops (delivery point, same NIP),
-- 3 wholesaler with a delivery address, 4 and 5 suppliers.
INSERT INTO kh__Kontrahent (kh_Id, kh_Symbol, kh_Rodzaj, kh_IdGrupa, kh_Cena, kh_AdresDostawy, kh_Email, kh_Uwagi, kh_Pole1, kh_Pole2, kh_Pole3) VALUES
    (1, 'SIEC-MARKET', 1, NULL, 2,    0, 'edi@siec-market.example',  NULL, '5901234000017', '5901234000017', '100234'),
    (2, 'MARKET-KRK',  1, NULL, 2,    0, 'sklep12@siec-market.example', NULL, NULL,         '5901234000024', NULL),
    (3, 'DELTA',       1, NULL, 1,    1, 'biuro@delta.example',      NULL, '5905555000015', '5905555000022', 'DOST-0007'),
    (4, 'ALFA',        2, NULL, NULL, 0, 'zamowienia@alfa.example',  NULL, '5907777000019', '5907777000026', NULL),
    (5, 'BETA',        2, NULL, NULL, 0, 'biuro@beta-import.example', NULL, '5908888000011', NULL,           NULL);

INSERT INTO kh_parametrG (khp_Id, khp_Nazwa1, khp_Nazwa2, khp_Nazwa3, khp_Nazwa4, khp_Nazwa5, khp_Nazwa6, khp_Nazwa7, khp_Nazwa8)
VALUES (1, 'GLN/ILN Centrali', 'GLN/ILN Oddziału', 'CodeByBuyer', 'Kontrahent BIC', 'Synchronizacja Tw', '', '', '');

-- Customers 1 and 3 carry the feature EDI; customer 1 also "EDI automatycznie" (the attribute
-- for the plug-in's automatic send of FS/KFS on a Navireo database).
INSERT INTO kh_CechaKh (ck_IdCecha, ck_IdKhnt) VALUES (1, 1), (1, 3), (2, 1);

-- ---------------------------------------------------------------- products
INSERT INTO tw_Parametr (twp_Id, twp_Nazwa1, twp_Nazwa2, twp_Nazwa3, twp_Nazwa4, twp_Nazwa5, twp_Nazwa6, twp_Nazwa7, twp_Nazwa8,
                         twp_KodUnikalny, twp_KodNumeryczny, twp_NazwaCeny1, twp_NazwaCeny2, twp_NazwaCeny3, twp_WalutaCeny1, twp_WalutaCeny2, twp_WalutaCeny3)
VALUES (1, 'Kod u odbiorcy', '', '', '', '', '', '', '', 1, 1, 'Detaliczna', 'Hurtowa', 'Eksportowa', 'PLN', 'PLN', 'EUR');

INSERT INTO tw__Towar (tw_Id, tw_Symbol, tw_Nazwa, tw_Opis, tw_Uwagi, tw_Rodzaj, tw_JednMiary, tw_PodstKodKresk, tw_DostSymbol, tw_PKWiU, tw_KodTowaru, tw_Masa, tw_IdOpakowanie, tw_IdVatSp, tw_IdVatZak, tw_IdPodstDostawca, tw_Pole1) VALUES
    (1, 'KAWA-1KG',   'Kawa ziarnista 1 kg',          'Kawa ziarnista palona, opakowanie 1 kg', NULL, 1, 'szt',  '5901111001014', 'ALFA-K1000', '10.83.11.0', '0901 21 00', 1.0000, NULL, 1, 1, 4,    'K-1001'),
    (2, 'HERB-100',   'Herbata czarna 100 torebek',   'Herbata czarna ekspresowa',              NULL, 1, 'szt',  '5901111001021', 'ALFA-H100',  '10.83.13.0', '0902 30 00', 0.2000, NULL, 1, 1, 4,    'K-1002'),
    (3, 'CUKIER-1KG', 'Cukier biały 1 kg',            'Cukier biały kryształ',                  NULL, 1, 'szt',  '5901111001038', NULL,         '10.81.12.0', '1701 99 10', 1.0000, NULL, 2, 2, 5,    NULL),
    (4, 'MAKA-1KG',   'Mąka pszenna typ 650 1 kg',    'Mąka pszenna chlebowa',                  NULL, 1, 'szt',  '5901111001045', NULL,         '10.61.21.0', '1101 00 15', 1.0000, NULL, 3, 3, 5,    NULL),
    (5, 'ZEST-EXP',   'Zestaw upominkowy eksportowy', 'Zestaw kawa i herbata',                  NULL, 1, 'szt',  '5901111001052', NULL,         NULL,         NULL,         1.5000, NULL, 4, 4, NULL, NULL),
    (6, 'SZKOL-BAR',  'Szkolenie baristyczne',        'Szkolenie dla obsługi punktu',           NULL, 2, 'usł.', '5901111001069', NULL,         '85.59.13.0', NULL,         NULL,   NULL, 5, 5, NULL, NULL);

INSERT INTO tw_Cena (tc_Id, tc_IdTowar, tc_CenaNetto1, tc_CenaNetto2, tc_CenaNetto3, tc_CenaBrutto1, tc_CenaBrutto2, tc_CenaBrutto3) VALUES
    (1, 1,  45.00,  40.50,  10.50,  55.35,  49.82,  12.92),
    (2, 2,  12.50,  11.25,   3.00,  15.38,  13.84,   3.69),
    (3, 3,   3.80,   3.40,   0.85,   4.10,   3.67,   0.92),
    (4, 4,   2.90,   2.60,   0.65,   3.05,   2.73,   0.68),
    (5, 5,  60.00,  55.00,  14.00,  60.00,  55.00,  14.00),
    (6, 6, 500.00, 450.00, 115.00, 500.00, 450.00, 115.00);

INSERT INTO tw_JednMiary (jm_IdTowar, jm_IdJednMiary, jm_Przelicznik) VALUES
    (1, 'karton', 6),
    (2, 'karton', 12);

INSERT INTO tw_KodKreskowy (kk_Id, kk_IdTowar, kk_Kod, kk_IdJednMiary) VALUES
    (1, 1, '5901111002011', 'karton'),
    (2, 2, '5901111002028', 'karton'),
    (3, 3, '5901111003018', 'szt');

-- Product 6 (service) carries the feature Usługa jednorazowa.
INSERT INTO tw_CechaTw (cht_IdCecha, cht_IdTowar) VALUES (1, 6);

-- ---------------------------------------------------------------- documents
--  id type number       customer/recipient  follows (dok_DoDokId)
--   1  ZK  ZK 1/2026    payer 1, recipient 2  -                  (order ZAM/0017/2026)
--   2  ZK  ZK 2/2026    payer 3, recipient 3  -                  (order D-2026-0005)
--   3  FS  FS 1/2026    payer 1, recipient 2  1 (ZK 1/2026)
--   4  WZ  WZ 1/2026    payer 1, recipient 2  3 (FS 1/2026)
--   5  FS  FS 2/2026    payer 3, recipient 3  2 (ZK 2/2026)
--   6  KFS KFS 1/2026   payer 1, recipient 2  3 (FS 1/2026): 2 of 10 coffee returned
--   7  ZD  ZD 1/2026    supplier 4            -
--   8  FZ  FZ 1/2026    supplier 4            7 (ZD 1/2026)      (supplier number FV/0042/2026)
INSERT INTO dok__Dokument (dok_Id, dok_Typ, dok_Podtyp, dok_Podtytul, dok_MagId, dok_Nr, dok_NrPelny, dok_NrPelnyOryg,
    dok_DoDokId, dok_DoDokNrPelny, dok_DoDokDataWyst,
    dok_DataWyst, dok_DataMag, dok_DataOtrzym, dok_DataZakonczenia, dok_TerminRealizacji,
    dok_PlatnikId, dok_PlatnikAdreshId, dok_OdbiorcaId, dok_OdbiorcaAdreshId, dok_PersonelId, dok_Wystawil, dok_Status,
    dok_Uwagi, dok_Waluta, dok_WalutaKurs, dok_CenyPoziom,
    dok_WartNetto, dok_WartVat, dok_WartBrutto, dok_KwWartosc, dok_KwKredyt, dok_PlatTermin) VALUES
    (1, 16, 0, '', 1, 1, 'ZK 1/2026', 'ZAM/0017/2026',
        NULL, NULL, NULL,
        '2026-01-12 00:00:00.000', NULL, NULL, '2026-01-15 00:00:00.000', '2026-01-15 00:00:00.000',
        1, 1, 2, 2, 1, 'Szef', 0,
        'Dostawa do sklepu nr 12', 'PLN', 1, 2,
        575.00, 106.75, 681.75, 681.75, 681.75, '2026-01-29 00:00:00.000'),
    (2, 16, 0, '', 1, 2, 'ZK 2/2026', 'D-2026-0005',
        NULL, NULL, NULL,
        '2026-01-20 00:00:00.000', NULL, NULL, '2026-01-22 00:00:00.000', '2026-01-22 00:00:00.000',
        3, 3, 3, 3, 1, 'Szef', 0,
        NULL, 'PLN', 1, 1,
        1210.00, 83.50, 1293.50, 1293.50, 1293.50, '2026-02-05 00:00:00.000'),
    (3, 2, 0, '', 1, 1, 'FS 1/2026', NULL,
        1, 'ZK 1/2026', '2026-01-12 00:00:00.000',
        '2026-01-15 00:00:00.000', '2026-01-15 00:00:00.000', NULL, '2026-01-15 00:00:00.000', NULL,
        1, 1, 2, 2, 1, 'Szef', 0,
        NULL, 'PLN', 1, 2,
        575.00, 106.75, 681.75, 681.75, 681.75, '2026-01-29 00:00:00.000'),
    (4, 11, 0, '', 1, 1, 'WZ 1/2026', NULL,
        3, 'FS 1/2026', '2026-01-15 00:00:00.000',
        '2026-01-15 00:00:00.000', '2026-01-15 00:00:00.000', NULL, '2026-01-15 00:00:00.000', NULL,
        1, 1, 2, 2, 1, 'Szef', 0,
        NULL, 'PLN', 1, 2,
        575.00, 106.75, 681.75, 681.75, 0, NULL),
    (5, 2, 0, '', 1, 2, 'FS 2/2026', NULL,
        2, 'ZK 2/2026', '2026-01-20 00:00:00.000',
        '2026-01-22 00:00:00.000', '2026-01-22 00:00:00.000', NULL, '2026-01-22 00:00:00.000', NULL,
        3, 3, 3, 3, 2, 'Kowalski Jan', 0,
        NULL, 'PLN', 1, 1,
        1210.00, 83.50, 1293.50, 1293.50, 1293.50, '2026-02-05 00:00:00.000'),
    (6, 6, 0, 'Zwrot towaru', 1, 1, 'KFS 1/2026', NULL,
        3, 'FS 1/2026', '2026-01-15 00:00:00.000',
        '2026-01-28 00:00:00.000', '2026-01-28 00:00:00.000', NULL, '2026-01-28 00:00:00.000', NULL,
        1, 1, 2, 2, 1, 'Szef', 0,
        'Zwrot 2 szt. kawy', 'PLN', 1, 2,
        -81.00, -18.63, -99.63, -99.63, -99.63, '2026-02-11 00:00:00.000'),
    (7, 15, 0, '', 1, 1, 'ZD 1/2026', NULL,
        NULL, NULL, NULL,
        '2026-01-05 00:00:00.000', NULL, NULL, '2026-01-09 00:00:00.000', '2026-01-09 00:00:00.000',
        4, 4, 4, 4, 1, 'Szef', 0,
        NULL, 'PLN', 1, NULL,
        4600.00, 1058.00, 5658.00, 5658.00, 5658.00, '2026-02-08 00:00:00.000'),
    (8, 1, 0, '', 1, 1, 'FZ 1/2026', 'FV/0042/2026',
        7, 'ZD 1/2026', '2026-01-05 00:00:00.000',
        '2026-01-09 00:00:00.000', '2026-01-09 00:00:00.000', '2026-01-09 00:00:00.000', '2026-01-09 00:00:00.000', NULL,
        4, 4, 4, 4, 1, 'Szef', 0,
        NULL, 'PLN', 1, NULL,
        4600.00, 1058.00, 5658.00, 5658.00, 5658.00, '2026-02-08 00:00:00.000');

INSERT INTO dok_Pozycja (ob_Id, ob_DokId, ob_DoId, ob_Lp, ob_TowId, ob_Jm, ob_Ilosc,
    ob_CenaNetto, ob_CenaBrutto, ob_Rabat, ob_CenaNettoPoRabacie, ob_CenaBruttoPoRabacie,
    ob_WartNetto, ob_WartVat, ob_WartBrutto, ob_VatId, ob_VatProc) VALUES
    -- ZK 1/2026
    ( 1, 1, NULL, 1, 1, 'szt',  10,  40.50, 49.82, 0,  40.50, 49.82,  405.00,  93.15,  498.15, 1, 23),
    ( 2, 1, NULL, 2, 3, 'szt',  50,   3.40,  3.67, 0,   3.40,  3.67,  170.00,  13.60,  183.60, 2,  8),
    -- ZK 2/2026
    ( 3, 2, NULL, 1, 2, 'szt',  24,  12.50, 15.38, 0,  12.50, 15.38,  300.00,  69.00,  369.00, 1, 23),
    ( 4, 2, NULL, 2, 4, 'szt', 100,   2.90,  3.05, 0,   2.90,  3.05,  290.00,  14.50,  304.50, 3,  5),
    ( 5, 2, NULL, 3, 5, 'szt',   2,  60.00, 60.00, 0,  60.00, 60.00,  120.00,   0.00,  120.00, 4,  0),
    ( 6, 2, NULL, 4, 6, 'usł.',  1, 500.00,500.00, 0, 500.00,500.00,  500.00,   0.00,  500.00, 5,  0),
    -- FS 1/2026
    ( 7, 3, NULL, 1, 1, 'szt',  10,  40.50, 49.82, 0,  40.50, 49.82,  405.00,  93.15,  498.15, 1, 23),
    ( 8, 3, NULL, 2, 3, 'szt',  50,   3.40,  3.67, 0,   3.40,  3.67,  170.00,  13.60,  183.60, 2,  8),
    -- WZ 1/2026
    ( 9, 4, NULL, 1, 1, 'szt',  10,  40.50, 49.82, 0,  40.50, 49.82,  405.00,  93.15,  498.15, 1, 23),
    (10, 4, NULL, 2, 3, 'szt',  50,   3.40,  3.67, 0,   3.40,  3.67,  170.00,  13.60,  183.60, 2,  8),
    -- FS 2/2026
    (11, 5, NULL, 1, 2, 'szt',  24,  12.50, 15.38, 0,  12.50, 15.38,  300.00,  69.00,  369.00, 1, 23),
    (12, 5, NULL, 2, 4, 'szt', 100,   2.90,  3.05, 0,   2.90,  3.05,  290.00,  14.50,  304.50, 3,  5),
    (13, 5, NULL, 3, 5, 'szt',   2,  60.00, 60.00, 0,  60.00, 60.00,  120.00,   0.00,  120.00, 4,  0),
    (14, 5, NULL, 4, 6, 'usł.',  1, 500.00,500.00, 0, 500.00,500.00,  500.00,   0.00,  500.00, 5,  0),
    -- ZD 1/2026
    (17, 7, NULL, 1, 1, 'szt', 100,  30.00, 36.90, 0,  30.00, 36.90, 3000.00, 690.00, 3690.00, 1, 23),
    (18, 7, NULL, 2, 2, 'szt', 200,   8.00,  9.84, 0,   8.00,  9.84, 1600.00, 368.00, 1968.00, 1, 23),
    -- FZ 1/2026
    (19, 8, NULL, 1, 1, 'szt', 100,  30.00, 36.90, 0,  30.00, 36.90, 3000.00, 690.00, 3690.00, 1, 23),
    (20, 8, NULL, 2, 2, 'szt', 200,   8.00,  9.84, 0,   8.00,  9.84, 1600.00, 368.00, 1968.00, 1, 23);

-- KFS 1/2026: the ordinary columns hold the FS 1/2026 line (ob_DoId) before the correction,
-- the *PoKorekcie columns the line after it (coffee 10 -> 8, reason 1 Zwrot towaru).
INSERT INTO dok_Pozycja (ob_Id, ob_DokId, ob_DoId, ob_Lp, ob_TowId, ob_Jm, ob_Ilosc,
    ob_CenaNetto, ob_CenaBrutto, ob_Rabat, ob_CenaNettoPoRabacie, ob_CenaBruttoPoRabacie,
    ob_WartNetto, ob_WartVat, ob_WartBrutto, ob_VatId, ob_VatProc, ob_PrzyczynaKorektyId,
    ob_IloscPoKorekcie, ob_CenaNettoPoKorekcie, ob_CenaBruttoPoKorekcie, ob_RabatPoKorekcie,
    ob_CenaNettoPoRabaciePoKorekcie, ob_CenaBruttoPoRabaciePoKorekcie,
    ob_WartNettoPoKorekcie, ob_WartVatPoKorekcie, ob_WartBruttoPoKorekcie, ob_VatIdPoKorekcie, ob_VatProcPoKorekcie) VALUES
    (15, 6, 7, 1, 1, 'szt', 10, 40.50, 49.82, 0, 40.50, 49.82, 405.00, 93.15, 498.15, 1, 23, 1,
         8, 40.50, 49.82, 0, 40.50, 49.82, 324.00, 74.52, 398.52, 1, 23),
    (16, 6, 8, 2, 3, 'szt', 50,  3.40,  3.67, 0,  3.40,  3.67, 170.00, 13.60, 183.60, 2,  8, NULL,
        50,  3.40,  3.67, 0,  3.40,  3.67, 170.00, 13.60, 183.60, 2,  8);

INSERT INTO dok_Vat (dv_Id, dv_DokId, dv_Lp, dv_Rodzaj, dv_VatId, dv_VatProc, dv_WartNetto, dv_WartVat, dv_WartBrutto) VALUES
    -- ZK 1/2026
    ( 1, 1, 1, 0, 1, 23,  405.00,   93.15,  498.15),
    ( 2, 1, 2, 0, 2,  8,  170.00,   13.60,  183.60),
    -- ZK 2/2026
    ( 3, 2, 1, 0, 1, 23,  300.00,   69.00,  369.00),
    ( 4, 2, 2, 0, 3,  5,  290.00,   14.50,  304.50),
    ( 5, 2, 3, 0, 4,  0,  120.00,    0.00,  120.00),
    ( 6, 2, 4, 0, 5,  0,  500.00,    0.00,  500.00),
    -- FS 1/2026
    ( 7, 3, 1, 0, 1, 23,  405.00,   93.15,  498.15),
    ( 8, 3, 2, 0, 2,  8,  170.00,   13.60,  183.60),
    -- FS 2/2026
    ( 9, 5, 1, 0, 1, 23,  300.00,   69.00,  369.00),
    (10, 5, 2, 0, 3,  5,  290.00,   14.50,  304.50),
    (11, 5, 3, 0, 4,  0,  120.00,    0.00,  120.00),
    (12, 5, 4, 0, 5,  0,  500.00,    0.00,  500.00),
    -- KFS 1/2026: before, correction, after for each rate
    (13, 6, 1, 1, 1, 23,  405.00,   93.15,  498.15),
    (14, 6, 2, 2, 1, 23,  -81.00,  -18.63,  -99.63),
    (15, 6, 3, 3, 1, 23,  324.00,   74.52,  398.52),
    (16, 6, 4, 1, 2,  8,  170.00,   13.60,  183.60),
    (17, 6, 5, 2, 2,  8,    0.00,    0.00,    0.00),
    (18, 6, 6, 3, 2,  8,  170.00,   13.60,  183.60),
    -- ZD 1/2026
    (19, 7, 1, 0, 1, 23, 4600.00, 1058.00, 5658.00),
    -- FZ 1/2026
    (20, 8, 1, 0, 1, 23, 4600.00, 1058.00, 5658.00),
    -- WZ 1/2026
    (21, 4, 1, 0, 1, 23,  405.00,   93.15,  498.15),
    (22, 4, 2, 0, 2,  8,  170.00,   13.60,  183.60);

-- ---------------------------------------------------------------- last ids given
INSERT INTO ins_ident (ido_Nazwa, ido_Wartosc) VALUES
    ('adr__Ewid', 9),
    ('adr_Historia', 5),
    ('dok__Dokument', 8),
    ('dok_Pozycja', 20),
    ('dok_Vat', 22),
    ('fl__Flagi', 4),
    ('kh__Kontrahent', 5),
    ('pd_Sesja', 0),
    ('pd_Uzytkownik', 2),
    ('pw_Dane', 0),
    ('pw_Pole', 0),
    ('rb__RachBankowy', 1),
    ('sl_CechaKh', 2),
    ('sl_CechaTw', 1),
    ('sl_Kategoria', 2),
    ('sl_Magazyn', 2),
    ('sl_PrzyczynaKorekty', 3),
    ('sl_StawkaVAT', 5),
    ('tw__Towar', 6),
    ('tw_Cena', 6),
    ('tw_KodKreskowy', 3);

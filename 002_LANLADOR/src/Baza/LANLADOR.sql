-- LANLADOR.db: the fiscal program's settings (one row, ID 0, in each settings table) and its log.
-- The build runs this script with sqlite3 when the exe's folder has no LANLADOR.db yet.

CREATE TABLE PodesavanjaProdavca (
    ID                        INTEGER PRIMARY KEY,
    CertificateNameCN         STRING,
    PAC                       STRING,
    JEZIK                     STRING,
    VPFR                      STRING,
    LPFR                      STRING,
    PinKod                    STRING,
    logoProdavca              TEXT,
    automatskoUnosenjePinKoda BOOLEAN
);

CREATE TABLE PodesavanjeAplikacije (
    ID                                INTEGER PRIMARY KEY,
    Verzija                           STRING,
    UlaznaPutanja                     STRING,
    IzlaznaPutanja                    STRING,
    MySqlKonekcija                    STRING,
    dozvoljenoPrekoracenjeLicence     STRING,
    BrojNakonKogTrebaProveritiLicencu STRING,
    SamoLPFR                          BOOLEAN
);

CREATE TABLE Stampa (
    ID                   INTEGER PRIMARY KEY,
    PosStampac           STRING,
    A4Stampac            STRING,
    PDFStampac           STRING,
    PodrazumevaniStampac STRING,
    VelicinaStampe       STRING,
    NacinStampe          STRING,
    BrojKaraktera        STRING,
    COM                  STRING,
    NacinPovezivanja     STRING,
    BaudRate             STRING,
    A4                   BOOLEAN,
    PosaljiSlikuUmestoQR BOOLEAN,
    StampajLogo          BOOLEAN,
    LogoSlika            TEXT,
    LogoA4               TEXT,
    CentrirajStampu      BOOLEAN
);

CREATE TABLE LOG (
    STATUS      STRING,
    DatumIvreme STRING,
    Id_Racuna   STRING,
    LogPoruka   STRING
);

-- This machine: the fiscal processor stand-in (stubs/FiscalProcessor) as LPFR on port 7555 and
-- VPFR on 7556, the licence database on the local MariaDB, and the CUPS queue PDF.
INSERT INTO PodesavanjaProdavca VALUES (0, 'LANLADOR', 'LANLADOR', 'sr-Cyrl-RS',
    'http://127.0.0.1:7556/api/v3', 'http://127.0.0.1:7555/api/v3', '1234', '', 0);

INSERT INTO PodesavanjeAplikacije VALUES (0, '1.02', '/tmp/LANLADOR/import', '/tmp/LANLADOR/export',
    'Server=127.0.0.1;Port=3306;Database=lanlador;Uid=lanlador;Pwd=lanlador;SslMode=None',
    '15', '100', 0);

INSERT INTO Stampa VALUES (0, 'PDF', 'PDF', 'PDF', 'PDF', '76', 'ESC', '40', '/dev/ttyS0', 'USB',
    '9600', 0, 1, 0, '', '', 0);

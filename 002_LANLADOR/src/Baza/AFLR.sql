-- AFLR.db: the receipts the fiscal processor has signed, and their items.
-- The build runs this script with sqlite3 when the exe's folder has no AFLR.db yet.

CREATE TABLE Racun (
    ID_Racuna   STRING   PRIMARY KEY
                         UNIQUE,
    Datum       DATETIME,
    Porez       DECIMAL,
    Iznos       DECIMAL,
    Uplaceno    STRING,
    QR          STRING,
    VrstaRacuna STRING,
    PFR         STRING,
    QRURL       STRING,
    DatumF      DATE
);

CREATE TABLE Racun_detalji (
    ID_Racuna    STRING,
    NazivArtikla STRING,
    PoreskaGrupa STRING,
    Kolicina     STRING,
    Cena         STRING,
    UkupnaCena   STRING
);

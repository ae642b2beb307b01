-- The register of filed mail that the add-in keeps when the setting GebruikDataBase (UseDB) is on:
-- the database file DataBaseLocatie (default <My Documents>\MailToFile_App\MailToFile.mdb),
-- opened through DAO (here SQLite). DatabaseController.AddDBRecord adds a record to the table
-- DatabaseTabel (TblDocGeg) numbered by DatabaseIDKolom (Volgnummer); CDatabase reads and
-- updates the records through the query QryDocGeg.
CREATE TABLE TblDocGeg (
    Volgnummer    INTEGER PRIMARY KEY AUTOINCREMENT,
    DatumDocument DATETIME,
    PostInUit     VARCHAR(1),
    InternVan_Aan VARCHAR(255),
    Geadresseerde VARCHAR(255),
    emailadres    VARCHAR(255),
    Bijlagen      VARCHAR(255),
    InternCC      VARCHAR(255),
    OnsKenmerk    VARCHAR(50),
    Betreft       VARCHAR(255),
    Archief       VARCHAR(255),
    SoortDocument VARCHAR(50)
);

CREATE VIEW QryDocGeg AS SELECT * FROM TblDocGeg;

-- An Access query on one table can be updated; the view passes updates on to the table.
CREATE TRIGGER QryDocGeg_Update INSTEAD OF UPDATE ON QryDocGeg
BEGIN
    UPDATE TblDocGeg SET
        DatumDocument = NEW.DatumDocument, PostInUit = NEW.PostInUit,
        InternVan_Aan = NEW.InternVan_Aan, Geadresseerde = NEW.Geadresseerde,
        emailadres = NEW.emailadres, Bijlagen = NEW.Bijlagen, InternCC = NEW.InternCC,
        OnsKenmerk = NEW.OnsKenmerk, Betreft = NEW.Betreft, Archief = NEW.Archief,
        SoortDocument = NEW.SoortDocument
    WHERE Volgnummer = OLD.Volgnummer;
END;

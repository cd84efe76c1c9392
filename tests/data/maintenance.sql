-- Rows for the maintenance buttons, after customer.sql and items.sql: an assembly of قلم made
-- of two parts, a costing step name, a deleted fixed asset with its dependent rows, expiry dates
-- as an old customer database keeps them (a row per item, so a date can stand twice, column iddet
-- with index IX_da_exp), and the procedure welnenex.
INSERT INTO coststepsname (fcoststepsname, idprogramitems) VALUES (N'عامة', 1)
INSERT INTO mainitem (idprogramitems, idbranch, iddet, idunit, idstor, iddetitem, idunititem, fquntity, fpr_s, iduser, fbkgun1, fbkgun2, fbkgun3, fdet) VALUES (1, 1, 1, 1, 1, 1, 1, 2, 5, 1, 1, 1, 1, N'')
INSERT INTO mainitem (idprogramitems, idbranch, iddet, idunit, idstor, iddetitem, idunititem, fquntity, fpr_s, iduser, fbkgun1, fbkgun2, fbkgun3, fdet) VALUES (1, 1, 1, 1, 1, 1, 1, 3, 10, 1, 1, 1, 1, N'')
INSERT INTO osol (idprogramitems, idbranch, idosol, deleted, iduserdeleted, datedeleted) VALUES (1, 1, 1, 1, 7, '2026-02-01')
INSERT INTO osol (idprogramitems, idbranch, idosol, deleted) VALUES (1, 1, 2, 0)
INSERT INTO osolcurdep (idprogramitems, idbranch, idosol, deleted) VALUES (1, 1, 1, 0)
INSERT INTO osolcurdep (idprogramitems, idbranch, idosol, deleted) VALUES (1, 1, 2, 0)
INSERT INTO osololdrenew (idprogramitems, idbranch, idosol, deleted) VALUES (1, 1, 1, 0)
INSERT INTO osolsadr (idprogramitems, idbranch, idosol, deleted) VALUES (1, 1, 1, 0)
DROP TABLE expdate
CREATE TABLE expdate (idexpdate bigint IDENTITY(1,1) NOT NULL PRIMARY KEY, fexpdate datetime NULL, iddet bigint NULL)
CREATE INDEX IX_da_exp ON expdate (iddet)
INSERT INTO expdate (fexpdate, iddet) VALUES ('2026-05-01', 1)
INSERT INTO expdate (fexpdate, iddet) VALUES ('2026-06-01', 1)
INSERT INTO expdate (fexpdate, iddet) VALUES ('2026-05-01', 2)
INSERT INTO gard (idprogramitems, idbranch, idgard, iddet, idexpdate, fquntity) VALUES (1, 1, 1, 1, 1, 5)
INSERT INTO ward (idprogramitems, idbranch, iddet, idexpdate, fquntity) VALUES (1, 1, 1, 1, 2)
INSERT INTO ward (idprogramitems, idbranch, iddet, idexpdate, fquntity) VALUES (1, 1, 1, 3, 4)
GO
CREATE PROCEDURE dbo.welnenex AS SELECT 1
GO

-- One item of the example activity for the opening stock count: قلم of kind ادوات, with no
-- colour, size or farz ("*"), in units قطعة (1) and علبة of 12 (2).
INSERT INTO kind (fkind, idprogramitems) VALUES (N'ادوات', 1)
INSERT INTO main (fname, idkind) VALUES (N'قلم', 1)
INSERT INTO maincolor (fcolor, idname) VALUES (N'*', 1)
INSERT INTO mainsize (fsize, idcolor) VALUES (N'*', 1)
INSERT INTO mainfarz (ffarz, idsize) VALUES (N'*', 1)
INSERT INTO maindet (idfarz, fexpdate, ftaxp, fcombin, fser) VALUES (1, 0, 0, 0, 0)
INSERT INTO mainunits (iddet, idunit, funit, fbkg) VALUES (1, 1, N'قطعة', 1)
INSERT INTO mainunits (iddet, idunit, funit, fbkg) VALUES (1, 2, N'علبة', 12)
GO

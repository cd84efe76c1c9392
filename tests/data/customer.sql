-- Example customer database (al<year>.mdf): run after src/structure.sql.
INSERT INTO program (fprogram) VALUES (N'برنامج الحسابات')
INSERT INTO programitems (fprogramitems, fvis) VALUES (N'النشاط الرئيسى', 1)
INSERT INTO branch (fbranch, idprogramitems, deleted, fvis) VALUES (N'الفرع الرئيسى', 1, 0, 1)
INSERT INTO branchmain (idbranch, fadres) VALUES (1, N'القاهرة')
INSERT INTO sec (fuser, idbranch, idprogramitems) VALUES (N'مدير', 1, 1)
INSERT INTO kindperson (fkindperson, idbranch, idprogramitems) VALUES (N'عميل', 1, 1)
INSERT INTO kindperson (fkindperson, idbranch, idprogramitems) VALUES (N'مورد', 1, 1)
INSERT INTO groupperson (fgroupperson, idbranch, idprogramitems) VALUES (N'عام', 1, 1)
INSERT INTO currancymain (fcurrancy, fcurrancyfrac, fcurrancysymbol) VALUES (N'جنيه', N'قرش', N'ج')
INSERT INTO currancy (idcurrancymain, idprogramitems, fprcurrancy, fvis) VALUES (1, 1, 1, 1)
INSERT INTO stor (idstor, fstor, idbranch, idprogramitems, fvis) VALUES (1, N'المخزن الرئيسى', 1, 1, 1)
GO

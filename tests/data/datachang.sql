-- Example reference database (datachang.mdf): run after src/structure.sql. A few rows in the
-- tables btnrun copies from, and the permissions of user 1 that every user receives.
INSERT INTO program (fprogram) VALUES (N'datachang')
SET IDENTITY_INSERT langmsg ON
INSERT INTO langmsg (idlang, langmsg, langconstant, arbdes, arb, engdes, eng) VALUES (352, N'size', N'size', N'', N'مقاس', N'', N'Size')
INSERT INTO langmsg (idlang, langmsg, langconstant, arbdes, arb, engdes, eng) VALUES (2684, N'no_suser', N'no_suser', N'', N'كود فاتورة داخلى', N'', N'Internal invoice')
SET IDENTITY_INSERT langmsg OFF
INSERT INTO langchang (idlang, arb, eng) VALUES (352, N'مقاس جديد', N'New size')
SET IDENTITY_INSERT grdname ON
INSERT INTO grdname (idgrd, grdname) VALUES (5, N'sadr')
INSERT INTO grdname (idgrd, grdname) VALUES (191, N'grd')
SET IDENTITY_INSERT grdname OFF
SET IDENTITY_INSERT grdcols ON
INSERT INTO grdcols (idcol, idgrd, idlang, colname, coltype, colwidth, colvis, colvisdef, coldispindex, colsortmode, colreadonly, colfontscrn, colfontprn, colalign, colaligneng, colfontscrneng, colfontprneng, colwidtheng) VALUES (12, 5, 352, N'fquntity', N'n', 80, 1, 1, 1, 0, 0, N'Tahoma', N'Tahoma', N'r', N'l', N'Tahoma', N'Tahoma', 80)
INSERT INTO grdcols (idcol, idgrd, idlang, colname, coltype, colwidth, colvis, colvisdef, coldispindex, colsortmode, colreadonly, colfontscrn, colfontprn, colalign, colaligneng, colfontscrneng, colfontprneng, colwidtheng) VALUES (13, 191, 2684, N'moslsl', N't', 0, 1, 1, 2, 0, 1, N'Tahoma', N'Tahoma', N'r', N'l', N'Tahoma', N'Tahoma', 0)
SET IDENTITY_INSERT grdcols OFF
INSERT INTO grdcolsdet (idgrd, idcol, grdnamems, colfontscrn, colwidth, colfontscrneng, colwidtheng) VALUES (191, 13, N'grd', N'Tahoma', 0, N'Tahoma', 0)
-- the per-screen copies of the 'grd' row, as btnrun makes them
INSERT INTO grdcolsdet (idgrd, idcol, grdnamems, colfontscrn, colwidth, colfontscrneng, colwidtheng) VALUES (191, 13, N'sadr', N'Tahoma', 100, N'Tahoma', 0)
INSERT INTO grdcolsdet (idgrd, idcol, grdnamems, colfontscrn, colwidth, colfontscrneng, colwidtheng) VALUES (191, 13, N'ward', N'Tahoma', 100, N'Tahoma', 0)
INSERT INTO grdcolsdet (idgrd, idcol, grdnamems, colfontscrn, colwidth, colfontscrneng, colwidtheng) VALUES (191, 13, N'return_s', N'Tahoma', 100, N'Tahoma', 0)
INSERT INTO grdcolsdet (idgrd, idcol, grdnamems, colfontscrn, colwidth, colfontscrneng, colwidtheng) VALUES (191, 13, N'return_w', N'Tahoma', 100, N'Tahoma', 0)
INSERT INTO grdcolsdet (idgrd, idcol, grdnamems, colfontscrn, colwidth, colfontscrneng, colwidtheng) VALUES (191, 13, N'gard', N'Tahoma', 100, N'Tahoma', 0)
INSERT INTO grdcolsdet (idgrd, idcol, grdnamems, colfontscrn, colwidth, colfontscrneng, colwidtheng) VALUES (191, 13, N'manf', N'Tahoma', 100, N'Tahoma', 0)
INSERT INTO grdcolsdet (idgrd, idcol, grdnamems, colfontscrn, colwidth, colfontscrneng, colwidtheng) VALUES (191, 13, N'manfforms', N'Tahoma', 100, N'Tahoma', 0)
INSERT INTO grdcolsdet (idgrd, idcol, grdnamems, colfontscrn, colwidth, colfontscrneng, colwidtheng) VALUES (191, 13, N'show_s', N'Tahoma', 100, N'Tahoma', 0)
INSERT INTO grdcolsdet (idgrd, idcol, grdnamems, colfontscrn, colwidth, colfontscrneng, colwidtheng) VALUES (191, 13, N'show_w', N'Tahoma', 100, N'Tahoma', 0)
INSERT INTO grdcolsdet (idgrd, idcol, grdnamems, colfontscrn, colwidth, colfontscrneng, colwidtheng) VALUES (191, 13, N'trans', N'Tahoma', 100, N'Tahoma', 0)
INSERT INTO grdcolsdet (idgrd, idcol, grdnamems, colfontscrn, colwidth, colfontscrneng, colwidtheng) VALUES (191, 13, N'transstorbranch', N'Tahoma', 100, N'Tahoma', 0)
INSERT INTO grdcolsdet (idgrd, idcol, grdnamems, colfontscrn, colwidth, colfontscrneng, colwidtheng) VALUES (191, 13, N'sarf_s', N'Tahoma', 100, N'Tahoma', 0)
INSERT INTO grdcolsdet (idgrd, idcol, grdnamems, colfontscrn, colwidth, colfontscrneng, colwidtheng) VALUES (191, 13, N'sarf_w', N'Tahoma', 100, N'Tahoma', 0)
SET IDENTITY_INSERT barcode ON
INSERT INTO barcode (idbarcode, idprogramitems, idbranch, fbarcodename, fdefault) VALUES (1, 1, 1, N'ملصق', 1)
SET IDENTITY_INSERT barcode OFF
INSERT INTO barcodedet (idbarcode, idprogramitems, idbranch, item, colname, title, vis, x, y) VALUES (1, 1, 1, 1, N'fname', N'الصنف', 1, 5, 5)
INSERT INTO barcodelogo (idbarcode, idprogramitems, idbranch) VALUES (1, 1, 1)
SET IDENTITY_INSERT grdmainreports ON
INSERT INTO grdmainreports (idreportmain, idprogramitems, idbranch, idgrd, mnutxt) VALUES (1, 1, 1, 5, N'تقرير')
SET IDENTITY_INSERT grdmainreports OFF
SET IDENTITY_INSERT grdreportforms ON
INSERT INTO grdreportforms (idreport, idreportmain, freportform) VALUES (114, 1, N'frmreport')
SET IDENTITY_INSERT grdreportforms OFF
INSERT INTO grdreportscols (idreport, idprogramitems, idbranch, iduser, idgrd, idcol, colwidth) VALUES (114, 1, 1, 1, 5, 12789, 50)
INSERT INTO grdreportsdet (idreport, idprogramitems, idbranch, iduser, item, colname, title) VALUES (110, 1, 1, 1, 16, N'x', N'x')
INSERT INTO grdreportsetting (idreport, idprogramitems, idbranch, iduser) VALUES (114, 1, 1, 1)
INSERT INTO grdreportslogo (idreport, idprogramitems, idbranch, iduser) VALUES (114, 1, 1, 1)
SET IDENTITY_INSERT smsopt ON
INSERT INTO smsopt (idsmsopt, idprogramitems, idbranch, furl) VALUES (1, 1, 1, N'http://localhost/sms')
SET IDENTITY_INSERT smsopt OFF
SET IDENTITY_INSERT smsmain ON
INSERT INTO smsmain (idsms, idprogramitems, idbranch, idsmsopt, fsmsname) VALUES (1, 1, 1, 1, N'رسالة')
SET IDENTITY_INSERT smsmain OFF
INSERT INTO smsgrdcols (idsms, idprogramitems, idbranch, idgrd, idcol) VALUES (1, 1, 1, 5, 12)
INSERT INTO transactionfld (transactionfld, idlang, idlang2, ftxt) VALUES (N'sadr', 352, 2684, N'مبيعات')
INSERT INTO secmnu (idprogramitems, idbranch, iduser, idlang, mnuname, mnuvis, btnprint, btnexport, groupseek, mnutask, btnhiderow, btnsaveconfiggrdonscreen, cmdsave, cmdeditrow, cmddelet, mnulevel1, mnulevel2, mnulevel3, mnulevel4, idprogram) VALUES (1, 1, 1, 352, N'mnusales', 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 0, 0, 0, 1)
INSERT INTO secmnu (idprogramitems, idbranch, iduser, idlang, mnuname, mnuvis, btnprint, btnexport, groupseek, mnutask, btnhiderow, btnsaveconfiggrdonscreen, cmdsave, cmdeditrow, cmddelet, mnulevel1, mnulevel2, mnulevel3, mnulevel4, idprogram) VALUES (1, 1, 1, 2684, N'mnubuy', 1, 0, 0, 0, 0, 0, 0, 1, 1, 0, 2, 0, 0, 0, 1)
INSERT INTO sectab (idprogramitems, idbranch, iduser, idlang, mnuname, mnuvis) VALUES (1, 1, 1, 352, N'tabsales', 1)
INSERT INTO secbit (idprogramitems, idbranch, iduser, chkbit, chkname) VALUES (1, 1, 1, 1, N'chkprint')
INSERT INTO empkinddays (idkinddays, fkinddays) VALUES (1, N'يومى')
GO

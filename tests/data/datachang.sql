-- Example reference database (datachang.mdf): run after src/structure.sql.
INSERT INTO program (fprogram) VALUES (N'datachang')
GO

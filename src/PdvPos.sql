-- PdvPos: the terminals of the point of sale, read by Configuracion.GetBdPdvPosDt.
CREATE TABLE [PdvPos] (
    [PdvPos_Cve] VARCHAR ( 10 ) NOT NULL PRIMARY KEY,
    [PdvPos_Des] VARCHAR ( 50 )
);
INSERT INTO PdvPos (PdvPos_Cve, PdvPos_Des) VALUES ('01', 'Caja 01');
INSERT INTO PdvPos (PdvPos_Cve, PdvPos_Des) VALUES ('02', 'Caja 02');
INSERT INTO PdvPos (PdvPos_Cve, PdvPos_Des) VALUES ('03', 'Barra');

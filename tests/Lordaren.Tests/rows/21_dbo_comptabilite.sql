-- Ledgers: CAB, CRA (group CAAL), CAR, CAI (MUSE type Caia, with MUCE '01' until 2022 and '02'
-- from 2023), TS2 (edited by a test) and XER (bad parameters, read only by the throwing test).
DELETE FROM dbo.REF_COMPTABILITE;
INSERT INTO dbo.REF_COMPTABILITE (IdComptabilite, Libelle, Groupe, DtDebValidite, DtFinValidite) VALUES
    ('CAB', 'Chambre du Bas-Rhin', 'CAAL', '2000-01-01', NULL),
    ('CRA', 'Chambre régionale d''Alsace', 'CAAL', '2000-01-01', '2030-12-31'),
    ('CAR', 'Chambre régionale ARA', 'CARA', '2010-01-01', NULL),
    ('CAI', 'Chambre interdépartementale', 'CAIA', '2015-01-01', NULL),
    ('TS2', 'Ledger to edit', 'TEST', '2020-01-01', NULL),
    ('XER', 'Ledger with bad parameters', 'TEST', '2020-01-01', NULL);
DELETE FROM dbo.REF_COMPTABILITE_PARAM;
INSERT INTO dbo.REF_COMPTABILITE_PARAM (IdParamCompta, CdComptabilite, CdParametre, Valeur, DtDebValidite, DtFinValidite) VALUES
    (1, 'CAI', 'LOGI', 'MUSE', '2020-01-01', NULL),
    (2, 'CAI', 'NEPA', '123456', '2020-01-01', NULL),
    (3, 'CAI', 'NRIB', '30001 00001 0000000001 12', '2020-01-01', NULL),
    (4, 'CAI', 'IBAN', 'FR7630001000010000000000112', '2020-01-01', NULL),
    (5, 'CAI', 'BIC', 'BDFEFRPP', '2020-01-01', NULL),
    (6, 'CAI', 'DRIB', 'Banque de Lyon', '2020-01-01', NULL),
    (7, 'CAI', 'ORDR', 'Agent comptable', '2020-01-01', NULL),
    (8, 'CAI', 'MDER', '2024-03-15', '2020-01-01', NULL),
    (9, 'CAI', 'MUER', 'jdupont', '2020-01-01', NULL),
    (10, 'CAI', 'SEPA', 'FR12ZZZ123456', '2020-01-01', NULL),
    (11, 'CAI', 'MUCE', '01', '2020-01-01', '2022-12-31'),
    (12, 'CAI', 'MUCE', '02', '2023-01-01', NULL),
    (13, 'CAI', 'OCTA', '1', '2020-01-01', NULL),
    (14, 'CAI', 'OPCE', 'CAI-', '2020-01-01', NULL),
    (15, 'CRA', 'LOGI', 'QUAL', '2020-01-01', NULL),
    (16, 'CRA', 'OCTA', '0', '2020-01-01', NULL),
    (17, 'XER', 'OCTA', 'oui', '2020-01-01', '2020-12-31'),
    (18, 'XER', 'ZZZZ', 'x', '2021-01-01', NULL);
DELETE FROM dbo.REF_COMPTABILITE_SYNC;

DELETE FROM dbo.TIERS;
INSERT INTO dbo.TIERS (NumeroTiers, TypeTiers, NumDetenteur, ExternalTableId, Denomination, DenominationCourte, Destinataire1, Destinataire2,
    ComplAdresse, AdresseVoie, DistribSpeciale, CPostal, Commune, Pays, Tel1, Tel2, Fax, CodeOctave, Siren, Siret, Numagrin, Numagrit,
    DtDebActivite, DtFinActivite, CategorieCheptelBovin) VALUES
    ('67123001', 1, NULL, 'LG100', 'EARL DU VIEUX MOULIN', 'VIEUX MOULIN', 'EARL DU VIEUX MOULIN', NULL,
     NULL, '2 rue du Moulin', NULL, '67000', 'STRASBOURG', NULL, '0388000000', NULL, NULL, 'OCT100', NULL, NULL, NULL, NULL,
     '2010-01-01', '2019-12-31', NULL),
    ('67123001', 1, 'FR67123001', 'LG100', 'EARL DU MOULIN', 'MOULIN', '*EARL DU MOULIN*', 'M. Jean Muller',
     'Batiment B', ' 2 rue du Moulin ', 'BP 12', '67000', 'STRASBOURG', 'FRANCE', '0388123456', '06 12 34 56 78', '0388123457', 'OCT100',
     '123456789', '12345678900012', 'N67', 'T67', '2020-01-01', NULL, 'LAIT'),
    ('445566778', 2, NULL, 'ENT100', 'SCEA OCTAGRI', 'OCTAGRI', 'SCEA OCTAGRI', NULL,
     NULL, '1 place du Marche', NULL, '67100', 'STRASBOURG', NULL, NULL, NULL, NULL, 'OCT100', '445566778', NULL, NULL, NULL,
     '2005-06-01', NULL, NULL),
    ('67123002', 1, NULL, NULL, 'GAEC DES PRES', 'PRES', 'GAEC DES PRES', NULL,
     NULL, '5 chemin des Pres', NULL, '67200', 'OBERHAUSBERGEN', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL,
     '2018-03-15', '2024-12-31', NULL),
    ('68200003', 1, NULL, 'LG200', 'EARL DU RIED', 'RIED', 'EARL DU RIED', NULL,
     NULL, '9 rue du Ried', NULL, '68000', 'COLMAR', NULL, NULL, NULL, NULL, 'OCT200', NULL, NULL, NULL, NULL,
     '2019-01-01', NULL, NULL);

-- A small sample for the example: one application, one user, two organisations, one ledger and
-- its parameters, one tiers and its Octagri company.
DELETE FROM progs.AUTH_APPLICATION;
INSERT INTO progs.AUTH_APPLICATION (IdApplication, Nom, CodeApplication) VALUES (1, 'Gestion IPG', 'GESTIPG');
DELETE FROM progs.AUTH_USERS;
INSERT INTO progs.AUTH_USERS (IdUser, Active, WindowsIdentity, Domaine, NomCourt, Nom, Prenom, CdOrganisme, AllowedOrganismes, Courriel) VALUES
    (1, TRUE, 'JDUPONT', 'CA67', 'JDU', 'Dupont', 'Jean', '67', '67;68', 'jean.dupont@example.org');
DELETE FROM dbo.REF_ORGANISME;
INSERT INTO dbo.REF_ORGANISME (IdOrganisme, LibelleCourt, LibelleLong, CdComptabilite) VALUES
    ('67', 'CA67', 'Chambre d''agriculture du Bas-Rhin', 'CAB'),
    ('68', 'CA68', 'Chambre d''agriculture du Haut-Rhin', 'CAB');
DELETE FROM dbo.REF_COMPTABILITE;
INSERT INTO dbo.REF_COMPTABILITE (IdComptabilite, Libelle, Groupe, DtDebValidite, DtFinValidite) VALUES
    ('CAB', 'Chambre du Bas-Rhin', 'CAAL', '2000-01-01', NULL);
DELETE FROM dbo.REF_COMPTABILITE_PARAM;
INSERT INTO dbo.REF_COMPTABILITE_PARAM (IdParamCompta, CdComptabilite, CdParametre, Valeur, DtDebValidite, DtFinValidite) VALUES
    (1, 'CAB', 'LOGI', 'MUSE', '2020-01-01', NULL),
    (2, 'CAB', 'MUCE', '01', '2020-01-01', NULL),
    (3, 'CAB', 'OCTA', '1', '2020-01-01', NULL),
    (4, 'CAB', 'OPCE', 'CAB-', '2020-01-01', NULL);
DELETE FROM dbo.TIERS;
INSERT INTO dbo.TIERS (NumeroTiers, TypeTiers, ExternalTableId, Denomination, DenominationCourte, Destinataire1,
    AdresseVoie, CPostal, Commune, CodeOctave, DtDebActivite) VALUES
    ('67123001', 1, 'LG100', 'EARL DU MOULIN', 'MOULIN', 'EARL DU MOULIN', '2 rue du Moulin', '67000', 'STRASBOURG', 'OCT100', '2020-01-01'),
    ('445566778', 2, 'ENT100', 'SCEA OCTAGRI', 'OCTAGRI', 'SCEA OCTAGRI', '1 place du Marche', '67100', 'STRASBOURG', 'OCT100', '2005-06-01');

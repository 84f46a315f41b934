-- Registered users, more profiles and right types, and their assignments. App 3 (VIDE) keeps no
-- profile and no right type.
DELETE FROM progs.AUTH_USERS;
INSERT INTO progs.AUTH_USERS (IdUser, Active, WindowsIdentity, Domaine, NomCourt, Nom, Prenom, CdOrganisme, AllowedOrganismes, Courriel, IdentifiantOctagri) VALUES
    (1, TRUE, 'jdupont', 'ca67', 'jdu', 'Dupont', 'Jean', '67', '67;68', 'jean.dupont@example.org', 'OCT-1'),
    (2, TRUE, 'MMARTIN', NULL, 'MMA', 'Martin', 'Marie', '68', '', NULL, NULL),
    (3, FALSE, 'PDURAND', 'CA67', 'PDU', 'Durand', NULL, '99', '68;99', NULL, NULL);
INSERT INTO progs.AUTH_PROFILS (IdProfil, CdApplication, NomProfil, Description) VALUES
    (11, 1, 'Consultation', NULL), (20, 2, 'Administrateur', NULL);
INSERT INTO progs.AUTH_TYPEDROITS (IdTypeDroit, CdApplication, Libelle) VALUES
    ('LIRE', 1, 'Lire les fiches'), ('ECRIRE', 1, 'Modifier les fiches'), ('LIRE', 2, 'Lire les factures');
DELETE FROM progs.AUTH_PROFILS_USERS;
INSERT INTO progs.AUTH_PROFILS_USERS (CdProfil, CdUser) VALUES (10, 1), (20, 1), (11, 2);
DELETE FROM progs.AUTH_PROFILS_DROITS;
INSERT INTO progs.AUTH_PROFILS_DROITS (CdProfil, CdTypeDroit, CdApplication) VALUES
    (10, 'LIRE', 1), (10, 'ECRIRE', 1), (11, 'LIRE', 1), (20, 'FACT_EDIT', 2);

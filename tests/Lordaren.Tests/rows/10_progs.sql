DELETE FROM progs.AUTH_APPLICATION;
INSERT INTO progs.AUTH_APPLICATION (IdApplication, Nom, CodeApplication) VALUES
    (1, 'Gestion IPG', 'GESTIPG'), (2, 'Facturation', 'FACT'), (3, 'Sans profil', 'VIDE');
DELETE FROM progs.AUTH_PROFILS;
INSERT INTO progs.AUTH_PROFILS (IdProfil, CdApplication, NomProfil, Description) VALUES
    (10, 1, 'Administrateur', 'Tous les droits');
DELETE FROM progs.AUTH_TYPEDROITS;
INSERT INTO progs.AUTH_TYPEDROITS (IdTypeDroit, CdApplication, Libelle) VALUES
    ('FACT_EDIT', 2, 'Editer les factures');

-- Authorisation: organisation 167, whose code holds 67, with the ledger CAB.
DELETE FROM dbo.REF_ORGANISME WHERE IdOrganisme = '167';
INSERT INTO dbo.REF_ORGANISME (IdOrganisme, LibelleCourt, LibelleLong, CdComptabilite) VALUES
    ('167', 'CA167', 'Chambre de test 167', 'CAB');

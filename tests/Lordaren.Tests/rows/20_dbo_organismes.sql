DELETE FROM dbo.REF_ORGANISME;
INSERT INTO dbo.REF_ORGANISME (IdOrganisme, LibelleCourt, LibelleLong, CdComptabilite) VALUES
    ('67', 'CA67', 'Chambre d''agriculture du Bas-Rhin', 'C67'),
    ('68', 'CA68', 'Chambre d''agriculture du Haut-Rhin', 'C68');

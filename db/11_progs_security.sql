-- progs: the procedures of the registered users, profiles, right types and their assignments
-- (tables in 10_progs.sql).
DELIMITER //
-- Users (AUTH_USERS)
CREATE OR REPLACE PROCEDURE progs.sp_get_AUTH_USERS(IN IdUser INT)
BEGIN
    SELECT u.* FROM progs.AUTH_USERS u WHERE u.IdUser = IdUser;
END //
CREATE OR REPLACE PROCEDURE progs.sp_getcol_AUTH_USERS_All()
BEGIN
    SELECT u.* FROM progs.AUTH_USERS u ORDER BY u.Nom, u.Prenom;
END //
CREATE OR REPLACE PROCEDURE progs.sp_getcol_AUTH_USERS_Profil(IN CdProfil INT)
BEGIN
    SELECT u.* FROM progs.AUTH_USERS u JOIN progs.AUTH_PROFILS_USERS pu ON pu.CdUser = u.IdUser
    WHERE pu.CdProfil = CdProfil ORDER BY u.Nom, u.Prenom;
END //
CREATE OR REPLACE PROCEDURE progs.sp_getcol_AUTH_USERS_DisponibleProfil(IN CdProfil INT)
BEGIN
    SELECT u.* FROM progs.AUTH_USERS u
    WHERE NOT EXISTS (SELECT 1 FROM progs.AUTH_PROFILS_USERS pu WHERE pu.CdUser = u.IdUser AND pu.CdProfil = CdProfil)
    ORDER BY u.Nom, u.Prenom;
END //
-- A user is in use while a profile holds him.
CREATE OR REPLACE PROCEDURE progs.sp_getused_AUTH_USERS(IN CdUser INT)
BEGIN
    SELECT COUNT(*) FROM progs.AUTH_PROFILS_USERS pu WHERE pu.CdUser = CdUser;
END //
CREATE OR REPLACE PROCEDURE progs.sp_getexists_AUTH_USERS(IN WindowsIdentity VARCHAR(100), IN NomCourt VARCHAR(20))
BEGIN
    SELECT COUNT(*) FROM progs.AUTH_USERS u WHERE u.WindowsIdentity = WindowsIdentity AND u.NomCourt = NomCourt;
END //
CREATE OR REPLACE PROCEDURE progs.sp_getexists_AUTH_USERS_From_ID(IN IdUser INT)
BEGIN
    SELECT COUNT(*) FROM progs.AUTH_USERS u WHERE u.IdUser = IdUser;
END //

-- Profiles (AUTH_PROFILS)
CREATE OR REPLACE PROCEDURE progs.sp_get_AUTH_PROFILS(IN IdProfil INT)
BEGIN
    SELECT p.IdProfil, p.CdApplication, p.NomProfil, p.Description FROM progs.AUTH_PROFILS p WHERE p.IdProfil = IdProfil;
END //
CREATE OR REPLACE PROCEDURE progs.sp_getcol_AUTH_PROFILS_All()
BEGIN
    SELECT p.IdProfil, p.CdApplication, p.NomProfil, p.Description FROM progs.AUTH_PROFILS p ORDER BY p.NomProfil;
END //
CREATE OR REPLACE PROCEDURE progs.sp_getcol_AUTH_PROFILS_Application(IN CdApplication INT)
BEGIN
    SELECT p.IdProfil, p.CdApplication, p.NomProfil, p.Description FROM progs.AUTH_PROFILS p
    WHERE p.CdApplication = CdApplication ORDER BY p.NomProfil;
END //
CREATE OR REPLACE PROCEDURE progs.sp_getcol_AUTH_PROFILS_User(IN CdUser INT)
BEGIN
    SELECT p.IdProfil, p.CdApplication, p.NomProfil, p.Description FROM progs.AUTH_PROFILS p
    JOIN progs.AUTH_PROFILS_USERS pu ON pu.CdProfil = p.IdProfil WHERE pu.CdUser = CdUser ORDER BY p.NomProfil;
END //
CREATE OR REPLACE PROCEDURE progs.sp_getcol_AUTH_PROFILS_UserApplication(IN CdUser INT, IN CdApplication INT)
BEGIN
    SELECT p.IdProfil, p.CdApplication, p.NomProfil, p.Description FROM progs.AUTH_PROFILS p
    JOIN progs.AUTH_PROFILS_USERS pu ON pu.CdProfil = p.IdProfil
    WHERE pu.CdUser = CdUser AND p.CdApplication = CdApplication ORDER BY p.NomProfil;
END //
CREATE OR REPLACE PROCEDURE progs.sp_getcol_AUTH_PROFILS_DisponibleUser(IN CdUser INT)
BEGIN
    SELECT p.IdProfil, p.CdApplication, p.NomProfil, p.Description FROM progs.AUTH_PROFILS p
    WHERE NOT EXISTS (SELECT 1 FROM progs.AUTH_PROFILS_USERS pu WHERE pu.CdProfil = p.IdProfil AND pu.CdUser = CdUser)
    ORDER BY p.NomProfil;
END //
-- A name is taken when another profile of the same application bears it.
CREATE OR REPLACE PROCEDURE progs.sp_getexists_AUTH_PROFIL(IN IdProfil INT, IN CdApplication INT, IN NomProfil VARCHAR(100))
BEGIN
    SELECT COUNT(*) FROM progs.AUTH_PROFILS p
    WHERE p.CdApplication = CdApplication AND p.NomProfil = NomProfil AND p.IdProfil <> IdProfil;
END //

-- Right types (AUTH_TYPEDROITS)
CREATE OR REPLACE PROCEDURE progs.sp_get_AUTH_TYPEDROITS(IN IdTypeDroit VARCHAR(50), IN CdApplication INT)
BEGIN
    SELECT t.IdTypeDroit, t.CdApplication, t.Libelle FROM progs.AUTH_TYPEDROITS t
    WHERE t.IdTypeDroit = IdTypeDroit AND t.CdApplication = CdApplication;
END //
CREATE OR REPLACE PROCEDURE progs.sp_getcol_AUTH_TYPEDROITS_All()
BEGIN
    SELECT t.IdTypeDroit, t.CdApplication, t.Libelle FROM progs.AUTH_TYPEDROITS t ORDER BY t.CdApplication, t.IdTypeDroit;
END //
CREATE OR REPLACE PROCEDURE progs.sp_getcol_AUTH_TYPEDROITS_CdApplication(IN CdApplication INT)
BEGIN
    SELECT t.IdTypeDroit, t.CdApplication, t.Libelle FROM progs.AUTH_TYPEDROITS t
    WHERE t.CdApplication = CdApplication ORDER BY t.IdTypeDroit;
END //
-- The right types of the profile's application not yet granted to it.
CREATE OR REPLACE PROCEDURE progs.sp_getcol_AUTH_TYPEDROITS_DisponibleProfil(IN CdProfil INT, IN CdApplication INT)
BEGIN
    SELECT t.IdTypeDroit, t.CdApplication, t.Libelle FROM progs.AUTH_TYPEDROITS t
    WHERE t.CdApplication = CdApplication
      AND NOT EXISTS (SELECT 1 FROM progs.AUTH_PROFILS_DROITS pd
                      WHERE pd.CdProfil = CdProfil AND pd.CdTypeDroit = t.IdTypeDroit AND pd.CdApplication = t.CdApplication)
    ORDER BY t.IdTypeDroit;
END //
-- A right type is in use while a profile holds it.
CREATE OR REPLACE PROCEDURE progs.sp_getused_AUTH_TYPEDROITS(IN CdTypeDroit VARCHAR(50), IN CdApplication INT)
BEGIN
    SELECT COUNT(*) FROM progs.AUTH_PROFILS_DROITS pd WHERE pd.CdTypeDroit = CdTypeDroit AND pd.CdApplication = CdApplication;
END //
CREATE OR REPLACE PROCEDURE progs.sp_getexists_AUTH_TYPEDROITS(IN IdTypeDroit VARCHAR(50), IN CdApplication INT)
BEGIN
    SELECT COUNT(*) FROM progs.AUTH_TYPEDROITS t WHERE t.IdTypeDroit = IdTypeDroit AND t.CdApplication = CdApplication;
END //

-- Assignments: users of a profile / profiles of a user, rights of a profile / profiles of a right.
CREATE OR REPLACE PROCEDURE progs.sp_getcol_AUTH_PROFILS_USERS_Profil(IN CdProfil INT)
BEGIN
    SELECT pu.CdProfil, pu.CdUser FROM progs.AUTH_PROFILS_USERS pu WHERE pu.CdProfil = CdProfil ORDER BY pu.CdUser;
END //
CREATE OR REPLACE PROCEDURE progs.sp_getcol_AUTH_PROFILS_USERS_User(IN CdUser INT)
BEGIN
    SELECT pu.CdProfil, pu.CdUser FROM progs.AUTH_PROFILS_USERS pu WHERE pu.CdUser = CdUser ORDER BY pu.CdProfil;
END //
CREATE OR REPLACE PROCEDURE progs.sp_getcol_AUTH_PROFILS_DROITS_Profil(IN CdProfil INT)
BEGIN
    SELECT pd.CdProfil, pd.CdTypeDroit, pd.CdApplication FROM progs.AUTH_PROFILS_DROITS pd
    WHERE pd.CdProfil = CdProfil ORDER BY pd.CdTypeDroit;
END //
CREATE OR REPLACE PROCEDURE progs.sp_getcol_AUTH_PROFILS_DROITS_TypeDroit(IN CdTypeDroit VARCHAR(50), IN CdApplication INT)
BEGIN
    SELECT pd.CdProfil, pd.CdTypeDroit, pd.CdApplication FROM progs.AUTH_PROFILS_DROITS pd
    WHERE pd.CdTypeDroit = CdTypeDroit AND pd.CdApplication = CdApplication ORDER BY pd.CdProfil;
END //
DELIMITER ;

Imports GallaTor.Data.Oracle
Imports Lordaren.ComptaMuse.Data
Imports Lordaren.Core.Data
Imports Lordaren.Hosting
Imports Lordaren.Progs.Objets.Security

Public Class ContexteExecutionTests

    <Fact>
    Public Sub GetContexte_Test_BuildsEveryServer()
        ' GetContexte builds every server and path of the context from the site and mode.
        ' PreProduction and Production select different new SQL servers and publication folders.
        ' With these flags the context reports RunningWithAppTesteur.
        Dim ctx = ContexteExecutionBuilder.GetContexte(SiteExecProg.Test, ModeExecProg.PreProduction, True, True)

        Assert.Equal("\\progs.dev.example\ReleasedProgs\PreProd", ctx.PublicationDirectory)
        Assert.Equal("db-test.dev.example", ctx.OldServeurSql.ServerNameOrIp)
        Assert.Equal("db-dev.dev.example", ctx.NewServeurSql.ServerNameOrIp)
        Assert.Equal(587, ctx.ServeurSmtp.ServerPort)
        Assert.Equal(1521, ctx.MuseServeurGE.ServerPort)
        Assert.Equal("gestipg.test@dev.example", ctx.MailConcepteur)
        Assert.True(ctx.RunningWithAppTesteur)
        ' GetSmtpClient returns a disposable client configured from the context's SMTP settings.
        ' Using disposes it.
        Using smtp = ctx.GetSmtpClient()
            Assert.Equal("mail.gandi.net", smtp.Host)
        End Using
        Dim prod = ContexteExecutionBuilder.GetContexte(SiteExecProg.Westhouse, ModeExecProg.Production, False, True)
        Assert.EndsWith("Prod", prod.PublicationDirectory)
        Assert.Equal(10433, prod.OldServeurSql.ServerPort)
        Assert.Equal("db-main.dev.example", ContexteExecutionBuilder.GetContexte(SiteExecProg.Test, ModeExecProg.Production, False, False).NewServeurSql.ServerNameOrIp)
    End Sub

    <Fact>
    Public Sub GetContexte_UnmappedSiteOrMode_GivesNothing()
        ' A site or mode the builder does not map gives Nothing instead of throwing.
        Assert.Null(ContexteExecutionBuilder.GetContexte(SiteExecProg.Caia, ModeExecProg.Production, False, False))
        Assert.Null(ContexteExecutionBuilder.GetContexte(SiteExecProg.Test, ModeExecProg.NonDefini, False, False))
    End Sub

    <Fact>
    Public Sub ContexteInitialisationException_CarriesPropertyAndResourceMessage()
        ' The constructors take the property name with a site, a mode or both. The message, built
        ' from a resource text, includes the name of each value given.
        Dim full As New ContexteInitialisationException("PublicationDirectory", SiteExecProg.Caia, ModeExecProg.Production)
        Assert.Equal("PublicationDirectory", full.PropertyName)
        Assert.Contains("PublicationDirectory", full.Message)
        Assert.Contains("Caia", full.Message)
        Assert.Contains("Production", full.Message)
        Dim siteOnly As New ContexteInitialisationException("MailConcepteur", SiteExecProg.PC)
        Assert.Contains("PC", siteOnly.Message)
        Dim modeOnly As New ContexteInitialisationException("PublicationDirectory", ModeExecProg.PreProduction)
        Assert.Contains("PreProduction", modeOnly.Message)
    End Sub

    <Fact>
    Public Sub SiteExecutionFinder_MachineOutsideTheRanges_IsNotDefini()
        ' The result depends on the machine running the test: any machine outside the known ranges
        ' maps to NotDefini.
        Assert.Equal(SiteExecProg.NotDefini, New SiteExecutionFinder().GiveSite())
    End Sub

    <Fact>
    Public Sub BuildConnectionStringFromContext_PortOnlyWhenPositive()
        ' The port is appended after a comma only when it is above zero, so port 0 gives the bare
        ' server name. Without a user, the string uses Trusted_Connection=True; with a user and
        ' password, it switches to SQL login. Both forms end with the same encryption settings,
        ' and a Nothing server throws InvalidOperationException.
        Dim withPort = LordarenSqlServerWorker.BuildConnectionStringFromContext(New GallaTor.Common.ServerInformation("srv01", 1433), "Ede")
        Assert.StartsWith("Server=srv01,1433;Database=Ede;Trusted_Connection=True", withPort)
        Dim sqlAuth = LordarenSqlServerWorker.BuildConnectionStringFromContext(New GallaTor.Common.ServerInformation("srv01", 0), "Ede", "u", "p")
        Assert.StartsWith("Server=srv01;Database=Ede;User=u;Pwd=p;Trusted_Connection=False", sqlAuth)
        Assert.EndsWith("Encrypt=True;TrustServerCertificate=False", withPort)
        Assert.EndsWith("Encrypt=True;TrustServerCertificate=False", sqlAuth)
        Assert.Throws(Of InvalidOperationException)(Function() LordarenSqlServerWorker.BuildConnectionStringFromContext(Nothing, "Ede"))
    End Sub

    <Fact>
    Public Sub ComptaMuseDataWorker_CaiaFromContext_OthersThrow()
        ' NewInstance for Caia reads the Oracle worker's shared Contexte, so with none set it
        ' throws. Once a context is set, the worker is built from it and then cached.
        LordarenOracleWorker.Contexte = Nothing
        Assert.Throws(Of InvalidOperationException)(Function() ComptaMuseDataWorker.NewInstance(TypeComptaMuse.Caia))
        LordarenOracleWorker.Contexte = ContexteExecutionBuilder.GetContexte(SiteExecProg.Test, ModeExecProg.PreProduction, False, False)
        Dim caia = ComptaMuseDataWorker.NewInstance(TypeComptaMuse.Caia)
        Assert.Contains("HOST=10.108.2.30", caia.ChaineConnexion)
        Assert.Same(caia, ComptaMuseDataWorker.NewInstance(TypeComptaMuse.Caia))
        ' Cra is refused as not supported, while NonDefini and ModeManuel are rejected as invalid.
        Assert.Throws(Of NotSupportedException)(Function() ComptaMuseDataWorker.NewInstance(TypeComptaMuse.Cra))
        Assert.Throws(Of InvalidOperationException)(Function() ComptaMuseDataWorker.NewInstance(TypeComptaMuse.NonDefini))
        Assert.Throws(Of InvalidOperationException)(Function() ComptaMuseDataWorker.NewInstance(TypeComptaMuse.ModeManuel))
        ' The explicit overload also caches one instance. A second call with other database and
        ' schema arguments returns the first worker, which keeps schema "sch".
        Dim manual = ComptaMuseDataWorker.NewInstance("srv", "svc", "u", "p", "db", "sch")
        Assert.Same(manual, ComptaMuseDataWorker.NewInstance("srv", "svc", "u", "p", "other", "other"))
        Assert.Equal("sch", manual.Schema)
    End Sub

    <Fact>
    Public Sub MiscWorkers_AreProcessSingletons()
        ' Each factory returns one instance for the whole process, so any setting changed on it is
        ' seen by every later caller.
        Assert.Same(MiscOdbcDataWorker.NewInstance(), MiscOdbcDataWorker.NewInstance())
        Assert.Same(MiscOleDBDataWorker.NewInstance(), MiscOleDBDataWorker.NewInstance())
    End Sub

End Class

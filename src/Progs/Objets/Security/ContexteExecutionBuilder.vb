' Assembles, for a given site and deployment mode, the publication folder, server endpoints and
' designer mail address the program runs against, and exposes them as an immutable context.
' ContexteExecutionBuilder.GetContexte calls one Give* function per setting, each choosing its
' value with a Select Case on the site (and also on the mode for the publication folder), then
' passes every result to the Friend constructor of ContexteExecution. An unmapped site or mode
' raises ContexteInitialisationException, which GetContexte shows to the user and swallows, so
' callers receive Nothing instead of a partial context. ContexteExecution then hands its values
' out read-only and builds SMTP clients on demand.
Option Explicit On
Option Strict On

Imports GallaTor.Common
Imports GallaTor.Config
Imports GallaTor.Extensions
Imports GallaTor.UI.Core
Imports Lordaren.Hosting
Imports System.Net
Imports System.Net.Mail

Namespace Progs.Objets.Security
    ''' <summary>
    ''' Holds the resolved settings for one run; every field is private and assigned only in the
    ''' constructor, so an instance does not change after GetContexte builds it.
    ''' </summary>
    Public NotInheritable Class ContexteExecution
#Region " Private "
        Private _Site As SiteExecProg
        Private _Mode As ModeExecProg
        Private _PublicationDirectory As String
        Private _OldServeurSql As ServerInformation
        Private _NewServeurSql As ServerInformation
        Private _ServeurSmtp As ServerInformation

        Private _MuseServeurGE As ServerInformation
        Private _MuseServeur As ServerInformation
        Private _MuseServeurOld As ServerInformation

        Private _MailConcepteur As String

        Private _RunningWithAppTesteur As Boolean
#End Region

        ''' <summary>
        ''' Declared Friend, so code outside this assembly obtains instances only through
        ''' ContexteExecutionBuilder.GetContexte.
        ''' </summary>
        Friend Sub New(site As SiteExecProg,
                       mode As ModeExecProg,
                       pubDir As String,
                       oldDbServer As ServerInformation,
                       newDbServer As ServerInformation,
                       smtpServer As ServerInformation,
                       museServeurGE As ServerInformation,
                       museServeur As ServerInformation,
                       oldMuseServer As ServerInformation,
                       mailConcepteur As String,
                       isRunningAppTesteur As Boolean)

            ' Only the SMTP server is checked for Nothing, because GetSmtpClient dereferences it
            ' without any test; every other argument is stored exactly as given.
            If (smtpServer Is Nothing) Then Throw New ArgumentNullException(NameOf(smtpServer))

            _Site = site
            _Mode = mode
            _PublicationDirectory = pubDir
            _OldServeurSql = oldDbServer
            _NewServeurSql = newDbServer
            _ServeurSmtp = smtpServer

            _MuseServeurGE = museServeurGE
            _MuseServeur = museServeur
            _MuseServeurOld = oldMuseServer

            _MailConcepteur = mailConcepteur

            _RunningWithAppTesteur = isRunningAppTesteur
        End Sub

#Region " Propriétés "
        Public ReadOnly Property Site As SiteExecProg
            Get
                Return _Site
            End Get
        End Property

        Public ReadOnly Property Mode As ModeExecProg
            Get
                Return _Mode
            End Get
        End Property

        Public ReadOnly Property PublicationDirectory As String
            Get
                Return _PublicationDirectory
            End Get
        End Property

        Public ReadOnly Property OldServeurSql As ServerInformation
            Get
                Return _OldServeurSql
            End Get
        End Property

        Public ReadOnly Property NewServeurSql As ServerInformation
            Get
                Return _NewServeurSql
            End Get
        End Property

        Public ReadOnly Property ServeurSmtp As ServerInformation
            Get
                Return _ServeurSmtp
            End Get
        End Property

        Public ReadOnly Property MuseServeurGE As ServerInformation
            Get
                Return _MuseServeurGE

            End Get
        End Property

        Public ReadOnly Property MuseServeur As ServerInformation
            Get
                Return _MuseServeur
            End Get
        End Property

        Public ReadOnly Property MuseServeurOld As ServerInformation
            Get
                Return _MuseServeurOld
            End Get
        End Property


        Public ReadOnly Property MailConcepteur As String
            Get
                Return _MailConcepteur
            End Get
        End Property

        ''' <summary>
        ''' Répond True si l'adresse de l'application testeur interne est cible.
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property RunningWithAppTesteur As Boolean
            Get
                Return _RunningWithAppTesteur
            End Get
        End Property

        ''' <summary>
        ''' Builds a new SmtpClient on each call from the stored SMTP server's host, port and SSL
        ''' flag; SmtpClient is disposable, so the caller owns each returned client and is
        ''' responsible for disposing it.
        ''' </summary>
        Public Function GetSmtpClient() As System.Net.Mail.SmtpClient
            ' Credentials depend on UserName: when it is null or empty the client uses the default
            ' network credentials of the current process identity, otherwise a NetworkCredential
            ' made from UserName and Password. Mappings that pass empty strings therefore end up
            ' on default credentials, while the Test mapping, which supplies a non-empty value
            ' there, gets explicit ones.
            Dim smtpClt = New System.Net.Mail.SmtpClient(_ServeurSmtp.ServerNameOrIp, _ServeurSmtp.ServerPort) With {
                .EnableSsl = _ServeurSmtp.UseSSL,
                .Credentials = If(String.IsNullOrEmpty(_ServeurSmtp.UserName),
                    CType(System.Net.CredentialCache.DefaultNetworkCredentials, ICredentialsByHost),
                    New NetworkCredential(_ServeurSmtp.UserName, _ServeurSmtp.Password))
            }

            Return smtpClt
        End Function

#End Region
    End Class


    ''' <summary>
    ''' Maps a site and mode to a ContexteExecution; every member is Shared and keeps no state, so
    ''' each call rebuilds every value from scratch.
    ''' </summary>
    Public Class ContexteExecutionBuilder

        ''' <summary>
        ''' Resolves the publication folder, old database server, new database server, SMTP server
        ''' and designer mail in that order, so the first unmapped setting stops the sequence.
        ''' isRunningWithAppTesteur is stored unchanged, and modeTestForData is only passed on to
        ''' the database server choices.
        ''' </summary>
        Public Shared Function GetContexte(site As SiteExecProg, mode As ModeExecProg, isRunningWithAppTesteur As Boolean, modeTestForData As Boolean) As ContexteExecution
            Dim ctx As ContexteExecution = Nothing

            Try
                Dim pubDir = GivePublicationDirectory(site, mode)
                Dim oldDbServer = GiveOldDbServer(site, modeTestForData)
                Dim newDbServer = GiveNewDbServer(site, modeTestForData)
                Dim smtpServer = GiveSmtpServer(site)

                ' The three Muse servers are the same for every site and mode, all on port 1521,
                ' and are created outside any Select Case, so they can never cause an
                ' initialisation failure.
                Dim museServGE = New ServerInformation("10.108.2.30", 1521)
                Dim museServ = New ServerInformation("10.67.16.109", 1521)
                Dim oldMuseServ = New ServerInformation("10.67.16.13", 1521)

                Dim mailConcepteur = GiveMailConcepteur(site)

                ctx = New ContexteExecution(site, mode, pubDir, oldDbServer, newDbServer, smtpServer, museServGE, museServ, oldMuseServ, mailConcepteur,
                                            isRunningWithAppTesteur)
            Catch ex As ContexteInitialisationException
                ' Afficher à l'utilisateur le message d'erreur, mais SANS faire remonter l'exception
                UserMessage.MessageException(ex)
            End Try

            ' ctx is still Nothing when a ContexteInitialisationException was caught, so callers
            ' must test the result before use; exceptions of any other type are not caught here
            ' and propagate to the caller.
            Return ctx
        End Function

        ''' <summary>
        ''' Concatenates a share root chosen by site with a suffix chosen by mode. The site is
        ''' checked first, so an unknown site throws before the mode is examined; both failures use
        ''' the three-argument exception, so the message names the site and the mode.
        ''' </summary>
        Private Shared Function GivePublicationDirectory(site As SiteExecProg, mode As ModeExecProg) As String
            Dim basePubDir As String

            Select Case (site)
                Case SiteExecProg.Petite_Pierre,
                     SiteExecProg.Schweighouse,
                     SiteExecProg.Westhouse
                    basePubDir = "\\deploy-server.example\\Déploiement\gestIPG\"

                Case SiteExecProg.Strasbourg_Aiglons,
                     SiteExecProg.Strasbourg_Ancienne_Douane
                    basePubDir = "\\10.67.2.2\\Déploiement\gestIPG\"

                Case SiteExecProg.Test

                    basePubDir = "\\progs.dev.example\ReleasedProgs\"

                ' StrasbourgHERNO has its own Case but resolves to the same root as the two other
                ' Strasbourg sites.
                Case SiteExecProg.StrasbourgHERNO
                    basePubDir = "\\10.67.2.2\\Déploiement\gestIPG\"

                Case Else
                    Throw New ContexteInitialisationException(NameOf(ContexteExecution.PublicationDirectory), site, mode)
            End Select

            ' Only PreProduction and Production have a folder suffix; any other mode is rejected
            ' even when the site is valid.
            Dim modeStr As String
            Select Case (mode)
                Case ModeExecProg.PreProduction
                    modeStr = "PreProd"
                Case ModeExecProg.Production
                    modeStr = "Prod"
                Case Else
                    Throw New ContexteInitialisationException(NameOf(ContexteExecution.PublicationDirectory), site, mode)
            End Select

            ' Each root ends with a backslash, so the suffix becomes the last folder name:
            ' Production on the Test site gives the test root followed by Prod, and PreProduction
            ' on Westhouse gives the shared root followed by PreProd.
            Return basePubDir + modeStr
        End Function

        ''' <summary>
        ''' Chooses the legacy database server by site: every non-test site, StrasbourgHERNO
        ''' included, shares one server on port 10433, while Test uses a separate server on the
        ''' standard SQL Server port 1433.
        ''' </summary>
        Private Shared Function GiveOldDbServer(site As SiteExecProg, modeTestForData As Boolean) As ServerInformation
            Dim oldDbServer As ServerInformation

            Select Case (site)
                Case SiteExecProg.Petite_Pierre,
                     SiteExecProg.Schweighouse,
                     SiteExecProg.Westhouse,
                     SiteExecProg.Strasbourg_Aiglons,
                     SiteExecProg.Strasbourg_Ancienne_Douane
                    oldDbServer = New ServerInformation("10.67.2.5", 10433)

                Case SiteExecProg.Test
                    oldDbServer = New ServerInformation("db-test.dev.example", 1433)

                Case SiteExecProg.StrasbourgHERNO
                    oldDbServer = New ServerInformation("10.67.2.5", 10433)

                Case Else
                    ' Site-only constructor, so the message carries the setting label and the site
                    ' name but no mode.
                    Throw New ContexteInitialisationException("OldDbServer", site)
            End Select

            Return oldDbServer

        End Function

        ''' <summary>
        ''' Chooses the current database server; every non-test site shares one host on port 1433,
        ''' and only the Test site can resolve to two different servers.
        ''' </summary>
        Private Shared Function GiveNewDbServer(site As SiteExecProg, modeTestForData As Boolean) As ServerInformation
            Dim newDbServer As ServerInformation

            Select Case (site)
                Case SiteExecProg.Petite_Pierre,
                     SiteExecProg.Schweighouse,
                     SiteExecProg.Westhouse,
                     SiteExecProg.Strasbourg_Aiglons,
                     SiteExecProg.Strasbourg_Ancienne_Douane
                    newDbServer = New ServerInformation("10.67.2.5", 1433)

                Case SiteExecProg.Test
                    ' For the Test site only, modeTestForData switches between two development
                    ' servers; for every other site the flag does not change the result.
                    If (modeTestForData) Then
                        newDbServer = New ServerInformation("db-dev.dev.example", 1433)
                    Else
                        newDbServer = New ServerInformation("db-main.dev.example", 1433)
                    End If

                Case SiteExecProg.StrasbourgHERNO
                    newDbServer = New ServerInformation("10.67.2.5", 1433)

                Case Else
                    Throw New ContexteInitialisationException("NewDbServer", site)
            End Select

            Return newDbServer
        End Function

        ''' <summary>
        ''' Chooses the SMTP endpoint per site: every non-test site shares one endpoint on port 25
        ''' with empty strings for the last two arguments, while Test uses port 587 with non-empty
        ''' values there.
        ''' </summary>
        Private Shared Function GiveSmtpServer(site As SiteExecProg) As ServerInformation
            Dim smtpServer As ServerInformation

            Select Case (site)
                Case SiteExecProg.Petite_Pierre,
                     SiteExecProg.Schweighouse,
                     SiteExecProg.Westhouse,
                     SiteExecProg.Strasbourg_Aiglons,
                     SiteExecProg.Strasbourg_Ancienne_Douane
                    smtpServer = New ServerInformation("10.108.10.11", 25, False, "", "")

                Case SiteExecProg.Test
                    smtpServer = New ServerInformation("mail.gandi.net", 587, False, "smtp.user@dev.example", "<SMTP_PASSWORD>")

                Case SiteExecProg.StrasbourgHERNO
                    smtpServer = New ServerInformation("10.108.10.11", 25, False, "", "")

                Case Else
                    Throw New ContexteInitialisationException("SmptServer", site)
            End Select

            Return smtpServer
        End Function

        ''' <summary>
        ''' Returns the designer mail address per site; every non-test site, StrasbourgHERNO
        ''' included, shares one address, and Test has its own.
        ''' </summary>
        Private Shared Function GiveMailConcepteur(site As SiteExecProg) As String
            Dim mailConcepteur As String

            Select Case (site)
                Case SiteExecProg.Petite_Pierre,
                     SiteExecProg.Schweighouse,
                     SiteExecProg.Westhouse,
                     SiteExecProg.Strasbourg_Aiglons,
                     SiteExecProg.Strasbourg_Ancienne_Douane
                    mailConcepteur = "concepteur@client.example"

                Case SiteExecProg.Test
                    mailConcepteur = "gestipg.test@dev.example"

                Case SiteExecProg.StrasbourgHERNO
                    mailConcepteur = "concepteur@client.example"

                Case Else
                    Throw New ContexteInitialisationException(NameOf(ContexteExecution.MailConcepteur), site)
            End Select

            Return mailConcepteur
        End Function
    End Class


    ''' <summary>
    ''' Raised by the builder's Give* functions when a site or mode has no mapping; besides the four
    ''' standard exception constructors it has three that format a resource message from a setting
    ''' label and enum names.
    ''' </summary>
    <Serializable()> _
    Public Class ContexteInitialisationException
        Inherits Exception

        ''' <summary>
        ''' Label of the setting that could not be resolved; it stays Nothing when one of the four
        ''' standard constructors is used.
        ''' </summary>
        Private ReadOnly _PropName As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

        ' En cas d'héritage ceci est un repère :
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Formats the full message with the invariant culture, passing the label first, then the
        ''' site's enum name, then the mode's enum name, and keeps the label for PropertyName.
        ''' </summary>
        Public Sub New(propName As String, site As SiteExecProg, mode As ModeExecProg)
            MyBase.New(Lordaren_Progs_Objets_Security.ContexteInitialisationExceptionMessageFull.ToFormatInvariant(propName,
                                                                                       System.[Enum].GetName(GetType(SiteExecProg),
                                                                                                             site),
                                                                                       System.[Enum].GetName(
                                                                                           GetType(ModeExecProg),
                                                                                           mode)))
            _PropName = propName
        End Sub

        ''' <summary>
        ''' Message variant naming only the site, used by the database, SMTP and mail lookups.
        ''' </summary>
        Public Sub New(propName As String, site As SiteExecProg)
            MyBase.New(Lordaren_Progs_Objets_Security.ContexteInitialisationExceptionMessageSiteOnly.ToFormatInvariant(propName,
                                                                                           System.[Enum].GetName(GetType(SiteExecProg),
                                                                                                                 site)))
            _PropName = propName
        End Sub

        ''' <summary>
        ''' Message variant naming only the mode; it keeps the label in the same way as the other
        ''' two.
        ''' </summary>
        Public Sub New(propName As String, mode As ModeExecProg)
            MyBase.New(Lordaren_Progs_Objets_Security.ContexteInitialisationExceptionMessageModeOnly.ToFormatInvariant(propName,
                                                                                           System.[Enum].GetName(
                                                                                               GetType(ModeExecProg),
                                                                                               mode)))
            _PropName = propName
        End Sub

        Public ReadOnly Property PropertyName() As String
            Get
                Return _PropName
            End Get
        End Property
    End Class
End Namespace

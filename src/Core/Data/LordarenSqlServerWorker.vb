' Abstract SQL Server worker base that adds three things to SqlServerWorker: a shared
' ContexteExecution slot, static builders that compose connection strings from a
' ServerInformation, and accessors that split the worker's Serveur value into host and port. The
' builders and the accessors share the "host,port" convention. A port of zero or less means no
' port is written, and a missing port reads back as 0. Both builders ask for encryption with
' server certificate validation.
Imports GallaTor.Common
Imports GallaTor.Data
Imports GallaTor.Data.SqlServer
Imports Lordaren.Progs.Objets.Security

Namespace Core.Data
    Public MustInherit Class LordarenSqlServerWorker
        Inherits SqlServerWorker


        ''' <summary>
        ''' Shared across all instances and subclasses; it is a different field from the one in
        ''' LordarenOracleWorker, so setting one does not set the other.
        ''' </summary>
        Private Shared _Contexte As ContexteExecution


#Region " Constructeurs "

        Protected Sub New(ByVal sCnxString As String, ByVal sDatabaseName As String, ByVal schema As String)
            MyBase.New(sCnxString, sDatabaseName, schema)
        End Sub

        ''' <summary>
        ''' Passes an empty schema for callers that have none.
        ''' </summary>
        Protected Sub New(ByVal sCnxString As String, ByVal sDatabaseName As String)
            MyBase.New(sCnxString, sDatabaseName, String.Empty)
        End Sub

#End Region


#Region "CONTEXTE EXECUTION"

        Public Shared Property Contexte() As ContexteExecution
            Get
                Return _Contexte
            End Get
            Set(ByVal Value As ContexteExecution)
                _Contexte = Value
            End Set
        End Property

#End Region

#Region " SQL SERVER MANAGEMENT "

        ''' <summary>
        ''' Builds a string that uses the Windows identity (Trusted_Connection=True). For example,
        ''' host "srv", port 1433 and database "Db" give
        ''' "Server=srv,1433;Database=Db;Trusted_Connection=True;Encrypt=True;TrustServerCertificate=False".
        ''' </summary>
        Public Shared Function BuildConnectionStringFromContext(ByVal serverInfo As ServerInformation, ByVal sDatabase As String) As String
            If serverInfo Is Nothing Then Throw New InvalidOperationException("Les information du serveur ne sont pas initialis�es, ce qui emp�che la connexion � une base de donn�es.")
            Dim sConnectionString As String
            ' A port of zero or less drops the ",port" suffix, which leaves the server's default
            ' port in effect.
            If serverInfo.ServerPort > 0 Then
                sConnectionString = "Server=" & serverInfo.ServerNameOrIp & "," & serverInfo.ServerPort.ToString() & ";Database=" & sDatabase & ";Trusted_Connection=True;Encrypt=True;TrustServerCertificate=False"
            Else
                sConnectionString = "Server=" & serverInfo.ServerNameOrIp & ";Database=" & sDatabase & ";Trusted_Connection=True;Encrypt=True;TrustServerCertificate=False"
            End If
            Return sConnectionString
        End Function

        ''' <summary>
        ''' Same layout as the integrated variant, but it inserts User and Pwd and sets
        ''' Trusted_Connection=False so that SQL authentication is used.
        ''' </summary>
        Public Shared Function BuildConnectionStringFromContext(ByVal serverInfo As ServerInformation, ByVal sDatabase As String, ByVal sUser As String, ByVal sPwd As String) As String
            If serverInfo Is Nothing Then Throw New InvalidOperationException("Les information du serveur ne sont pas initialis�es, ce qui emp�che la connexion � une base de donn�es.")
            Dim sConnectionString As String
            If serverInfo.ServerPort > 0 Then
                sConnectionString = "Server=" & serverInfo.ServerNameOrIp & "," & serverInfo.ServerPort.ToString() & ";Database=" & sDatabase & ";User=" & sUser & ";Pwd=" & sPwd & ";Trusted_Connection=False;Encrypt=True;TrustServerCertificate=False"
            Else
                sConnectionString = "Server=" & serverInfo.ServerNameOrIp & ";Database=" & sDatabase & ";User=" & sUser & ";Pwd=" & sPwd & ";Trusted_Connection=False;Encrypt=True;TrustServerCertificate=False"
            End If
            Return sConnectionString
        End Function

        ''' <summary>
        ''' Retourne le nom serveur ou l'adresse IP vers lequel le worker pointe.
        ''' </summary>
        Public ReadOnly Property ServerNameOrIp() As String
            Get
                ' A "host,port" value yields its host; a bare server name is returned as it is.
                If String.IsNullOrEmpty(Serveur) Then
                    Return String.Empty
                ElseIf Not Serveur.Contains(","c) Then
                    Return Serveur
                Else
                    Return Serveur.Split(","c)(0)
                End If
            End Get
        End Property


        ''' <summary>
        ''' Retourne le port sur lequel le worker pointe.
        ''' </summary>
        Public ReadOnly Property ServerPort() As Integer
            Get
                ' Mirrors ServerNameOrIp: an empty Serveur, or one without a comma, gives 0, which
                ' is the same "no port" value the builders skip.
                If String.IsNullOrEmpty(Serveur) Then
                    Return 0
                ElseIf Not Serveur.Contains(","c) Then
                    Return 0
                Else
                    ' Takes the part after the first comma, so "srv,1433" gives 1433;
                    ' Integer.Parse throws FormatException if that part is not a number.
                    Return Integer.Parse(Serveur.Split(","c)(1))
                End If
            End Get
        End Property

#End Region

    End Class
End Namespace

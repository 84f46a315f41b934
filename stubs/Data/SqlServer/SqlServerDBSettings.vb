' Stand-in for the framework's GallaTor.Data.SqlServer.SqlServerDBSettings and
' SqlServerConnectionString: the settings of one SQL Server database, and its connection string
' in SQL Server form.
Namespace GallaTor.Data.SqlServer
    Public Class SqlServerDBSettings

        Public Sub New(settings As DbSettings)
            ArgumentNullException.ThrowIfNull(settings)
            Me.Settings = settings
        End Sub

        Public ReadOnly Property Settings As DbSettings

        Public ReadOnly Property Database As String
            Get
                Return Settings.Database
            End Get
        End Property

    End Class

    Public Class SqlServerConnectionString

        Private ReadOnly _Settings As SqlServerDBSettings

        Public Sub New(settings As SqlServerDBSettings)
            _Settings = settings
        End Sub

        Public ReadOnly Property GetConnectionString As String
            Get
                Dim s = _Settings.Settings
                Dim server = If(s.Port > 0, s.Server & "," & s.Port, s.Server)
                Return "Server=" & server & ";Database=" & s.Database & ";User=" & s.UserName & ";Pwd=" & s.Password & ";Trusted_Connection=False"
            End Get
        End Property

    End Class
End Namespace

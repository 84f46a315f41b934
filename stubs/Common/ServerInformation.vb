' Stand-in for the framework's GallaTor.Common.ServerInformation: a server address, port and
' optional credentials, held as given.
Namespace GallaTor.Common
    Public Class ServerInformation

        Public Sub New(serverNameOrIp As String, port As Integer)
            Me.New(serverNameOrIp, port, False, Nothing, Nothing)
        End Sub

        Public Sub New(serverNameOrIp As String, port As Integer, useSsl As Boolean, userName As String, password As String)
            Me.ServerNameOrIp = serverNameOrIp
            ServerPort = port
            Me.UseSSL = useSsl
            Me.UserName = userName
            Me.Password = password
        End Sub

        Public ReadOnly Property ServerNameOrIp As String
        Public ReadOnly Property ServerPort As Integer
        Public ReadOnly Property UseSSL As Boolean
        Public ReadOnly Property UserName As String
        Public ReadOnly Property Password As String

    End Class
End Namespace

Option Explicit On
Option Strict On

Namespace Progs.Objets.Security
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Class Lordaren_Progs_Objets_Security

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
            MyBase.New
        End Sub

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Lordaren_Progs_Objets_Security", GetType(Lordaren_Progs_Objets_Security). _
                            Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
        Friend Shared ReadOnly Property ContexteInitialisationExceptionMessageFull() As String
            Get
                Return ResourceManager.GetString("ContexteInitialisationExceptionMessageFull", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property ContexteInitialisationExceptionMessageModeOnly() As String
            Get
                Return ResourceManager.GetString("ContexteInitialisationExceptionMessageModeOnly", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property ContexteInitialisationExceptionMessageSiteOnly() As String
            Get
                Return ResourceManager.GetString("ContexteInitialisationExceptionMessageSiteOnly", resourceCulture)
            End Get
        End Property
    End Class
End Namespace

' Serializable dictionary on BasePublipostageDictionary that maps an organisme's IdOrganisme to a
' Type. Add(Organisme, Type) checks both arguments, refuses a second entry for the same id, then
' stores through the base Add. The base class does all the serialization work.
Option Explicit On
Option Infer Off
Option Strict On

Imports GallaTor.Extensions
Imports GallaTor.UI.Core
Imports Lordaren.InterServices.Objets
Imports System.Runtime.Serialization
Imports System.Security.Permissions

Namespace Core.UI

    <Serializable()> Public NotInheritable Class LordarenPublipostageDictionary
        Inherits BasePublipostageDictionary
#Region "New..."

        ''' <summary>
        ''' New
        ''' </summary>
        Public Sub New()

            MyBase.New()

        End Sub

        ''' <summary>
        ''' New
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            ' Private is enough because the class is sealed; the serialization runtime finds this
            ' constructor by reflection.
            MyBase.New(info, context)

        End Sub

#End Region

        ''' <summary>
        ''' Demands serialization-formatter permission, then defers to the base without writing
        ''' extra data.
        ''' </summary>
        <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)>
        Public Overrides Sub GetObjectData(info As SerializationInfo,
                                           context As StreamingContext)

            MyBase.GetObjectData(info, context)

        End Sub

#Region "Methodes"

        Public Overloads Sub Add(ByVal org As Organisme,
                                 ByVal publi As Type)

            ArgumentNullException.ThrowIfNull(org, NameOf(org))
            ArgumentNullException.ThrowIfNull(publi, NameOf(publi))

            ' A duplicate id raises InvalidOperationException naming that id, and the first entry
            ' is kept unchanged.
            If Me.ContainsKey(org.IdOrganisme) Then

                Throw New InvalidOperationException("Le dictionnaire contient d�j� un entr�e pour l'organisme {0}.".ToFormatInvariant(org.IdOrganisme))

            End If

            Me.Add(org.IdOrganisme, publi)

        End Sub

#End Region

    End Class

End Namespace

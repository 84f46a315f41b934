' Maps named icons to integer indexes for the UI, on top of BasicIcons. Each index lives in a
' private shared field and is exposed through a shared read-only property, so callers write
' LordarenIcons.Bovins rather than a bare literal. The values run consecutively from 100 to 110,
' one per property, with no gaps or repeats.
Option Explicit On
Option Infer Off
Option Strict On

Imports GallaTor.UI.Core

Namespace Core.UI

    Public Class LordarenIcons
        Inherits BasicIcons

#Region "Ic�nes"
        ' Ic�nes des esp�ces
        Private Shared _Bovins As Integer = 100
        ''' <summary>
        ''' The fields are not ReadOnly, but nothing in this class assigns them after
        ''' initialisation, so each property returns its initial value. A new icon that follows the
        ''' sequence would take 111.
        ''' </summary>
        Private Shared _Ovins As Integer = 101
        Private Shared _Caprins As Integer = 102
        Private Shared _Porcins As Integer = 103
        Private Shared _Volailles As Integer = 104
        Private Shared _FlagRouge As Integer = 105
        Private Shared _Enveloppe As Integer = 106
        Private Shared _Etoile As Integer = 107
        Private Shared _Telephone As Integer = 108
        Private Shared _LogoCA As Integer = 109
        Private Shared _Ignorer As Integer = 110
#End Region

#Region "Propri�t�s"
        ''' <summary>
        ''' Overloads marks each shared property as overloading or hiding, by signature, any
        ''' same-named member inherited from BasicIcons. Callers reach it through the class name
        ''' with no instance.
        ''' </summary>
        Public Overloads Shared ReadOnly Property Bovins() As Integer
            Get
                Return (_Bovins)
            End Get
        End Property
        Public Overloads Shared ReadOnly Property Ovins() As Integer
            Get
                Return (_Ovins)
            End Get
        End Property
        Public Overloads Shared ReadOnly Property Caprins() As Integer
            Get
                Return (_Caprins)
            End Get
        End Property
        Public Overloads Shared ReadOnly Property Porcins() As Integer
            Get
                Return (_Porcins)
            End Get
        End Property
        Public Overloads Shared ReadOnly Property Volailles() As Integer
            Get
                Return (_Volailles)
            End Get
        End Property
        Public Overloads Shared ReadOnly Property FlagRouge() As Integer
            Get
                Return (_FlagRouge)
            End Get
        End Property
        Public Overloads Shared ReadOnly Property Enveloppe() As Integer
            Get
                Return (_Enveloppe)
            End Get
        End Property
        Public Overloads Shared ReadOnly Property Etoile() As Integer
            Get
                Return (_Etoile)
            End Get
        End Property
        Public Overloads Shared ReadOnly Property Telephone() As Integer
            Get
                Return (_Telephone)
            End Get
        End Property
        Public Overloads Shared ReadOnly Property LogoCA() As Integer
            Get
                Return (_LogoCA)
            End Get
        End Property
        ''' <summary>
        ''' Like every getter here, it only returns its field, so reading it is cheap and has no
        ''' side effects.
        ''' </summary>
        Public Overloads Shared ReadOnly Property Ignorer() As Integer
            Get
                Return (_Ignorer)
            End Get
        End Property
#End Region

    End Class

End Namespace

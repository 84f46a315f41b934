Namespace Hosting

    ''' <summary>
    ''' The sites a program runs on: the sites of ContexteExecutionBuilder, the office sites that
    ''' SiteExecutionFinder recognises, and PC, where an update is not compulsory.
    ''' </summary>
    Public Enum SiteExecProg As Integer
        NotDefini = 0
        Petite_Pierre = 1
        Schweighouse = 2
        Westhouse = 3
        Strasbourg_Aiglons = 4
        Strasbourg_Ancienne_Douane = 5
        StrasbourgHERNO = 6
        Test = 7
        PC = 8
        Montmoreau = 9
        Gourville = 10
        Cra = 11
        CA67 = 12
        Caia = 13
        Chambre86 = 14
    End Enum

    ''' <summary>
    ''' The modes a program runs in.
    ''' </summary>
    Public Enum ModeExecProg As Integer
        NonDefini = 0
        PreProduction = 1
        Production = 2
    End Enum

End Namespace

Namespace InterServices.Objets

    ''' <summary>
    ''' Built from accounting parameter rows, each code filling one property. An unknown code
    ''' throws, so a new code in the data needs a Case here. A missing code leaves its property at
    ''' Nothing, False or Date.MinValue.
    ''' </summary>
    Public NotInheritable Class OptionsComptabilite

        ''' <summary>
        ''' The fields are assigned only in the constructor and are exposed through read-only
        ''' properties, so an instance never changes after it is built.
        ''' </summary>
        Private _CodeLogiciel As String
        Private _NumeroNationalEmetteur As String
        Private _ReleveIdentiteBancaire As String
        Private _Iban As String
        Private _Bic As String
        Private _DomiciliationRib As String
        Private _OrdreCheque As String
        Private _DateMajEtatRestes As Date
        Private _UserMajEtatRestes As String
        Private _NumEmetteurSepa As String
        Private _MuseCodeEtablissement As String
        Private _UsesOctagri As Boolean
        Private _OctagriPrefixeCodeExterne As String

        ''' <summary>
        ''' Being Friend, only code in the same assembly can create an instance. Each row is matched
        ''' on its code, and its Valeur is stored as it stands, without trimming or a null check. A
        ''' row whose value is Nothing therefore leaves that text property at Nothing.
        ''' </summary>
        Friend Sub New(ByVal pCol As ComptabiliteParamCollection)

            ' A null collection is rejected before any row is read. An empty collection gives an
            ' instance in which every property keeps its default.
            ArgumentNullException.ThrowIfNull(pCol, NameOf(pCol))

            ' If a code appears more than once, the last row wins.
            For Each oParam As ComptabiliteParam In pCol

                ' Any throw below stops construction partway, so the caller gets no instance at
                ' all. For example, rows LOGI=MUSE then OCTA=yes fail at OCTA, and the MUSE value
                ' already read is lost with the object.
                Select Case oParam.CodeParametre

                    Case "LOGI"
                        Me._CodeLogiciel = oParam.Valeur
                    Case "NEPA"
                        Me._NumeroNationalEmetteur = oParam.Valeur
                    Case "NRIB"
                        Me._ReleveIdentiteBancaire = oParam.Valeur
                    Case "IBAN"
                        Me._Iban = oParam.Valeur
                    Case "BIC"
                        Me._Bic = oParam.Valeur
                    Case "DRIB"
                        Me._DomiciliationRib = oParam.Valeur
                    Case "ORDR"
                        Me._OrdreCheque = oParam.Valeur
                    Case "MDER"
                        ' TryParse uses the current culture, so the same stored text can parse
                        ' differently on another machine. A failure throws rather than leaving
                        ' MinValue.
                        If Not Date.TryParse(oParam.Valeur, Me._DateMajEtatRestes) Then
                            ' TryParse has already set the field to MinValue when it fails, but
                            ' the throw discards the object, so that value is never seen.
                            ' Day-first text with a day above 12 parses under a day-first culture
                            ' but fails under a month-first one.
                            Throw New InvalidOperationException($"Le paramètre de comptabilité 'MDER = {oParam.Valeur}' ne peut être converti en format DateTime.")
                        End If
                    Case "MUER"
                        Me._UserMajEtatRestes = oParam.Valeur
                    Case "SEPA"
                        Me._NumEmetteurSepa = oParam.Valeur
                    Case "MUCE"
                        Me._MuseCodeEtablissement = oParam.Valeur
                    Case "OCTA"
                        ' Only the exact strings "1" and "0" are accepted. "true", " 1" or Nothing
                        ' all throw.
                        Select Case oParam.Valeur
                            Case "1"
                                ' Both branches assign the field, so with rows OCTA=1 followed by
                                ' OCTA=0 the final value is False.
                                Me._UsesOctagri = True
                            Case "0"
                                Me._UsesOctagri = False
                            Case Else
                                Throw New InvalidOperationException($"Le paramètre de comptabilité 'OCTA = {oParam.Valeur}' ne peut être converti en format Boolean.")
                        End Select
                    Case "OPCE"
                        Me._OctagriPrefixeCodeExterne = oParam.Valeur
                    Case Else
                        ' Codes are compared as whole strings, so a padded code such as "IBAN " or
                        ' an empty code also lands here and throws.
                        Throw New InvalidOperationException($"Le paramètre de comptabilité '{oParam.CodeParametre}' ne pas pris en charge dans la classe '{NameOf(OptionsComptabilite)}'.")

                End Select

            Next

        End Sub

        Public ReadOnly Property CodeLogiciel As String
            Get
                Return Me._CodeLogiciel
            End Get
        End Property

        Public ReadOnly Property EstComptabiliteMuse As Boolean
            Get
                ' False for both software checks when LOGI is absent, because CodeLogiciel is then
                ' Nothing.
                Return Me.CodeLogiciel = "MUSE"
            End Get
        End Property

        ''' <summary>
        ''' Only one LOGI value is kept, so this check and EstComptabiliteMuse are never both True.
        ''' Any LOGI value other than MUSE or QUAL makes both False.
        ''' </summary>
        Public ReadOnly Property EstComptabiliteQualiac As Boolean
            Get
                Return Me.CodeLogiciel = "QUAL"
            End Get
        End Property

        Public ReadOnly Property NumeroNationalEmetteur As String
            Get
                Return Me._NumeroNationalEmetteur
            End Get
        End Property

        Public ReadOnly Property ReleveIdentiteBancaire As String
            Get
                Return Me._ReleveIdentiteBancaire
            End Get
        End Property

        Public ReadOnly Property Iban As String
            Get
                Return Me._Iban
            End Get
        End Property

        Public ReadOnly Property Bic As String
            Get
                Return Me._Bic
            End Get
        End Property

        Public ReadOnly Property DomiciliationRib As String
            Get
                Return Me._DomiciliationRib
            End Get
        End Property

        Public ReadOnly Property OrdreCheque As String
            Get
                Return Me._OrdreCheque
            End Get
        End Property

        ''' <summary>
        ''' Returns Date.MinValue when there was no MDER row, so callers can test for MinValue to
        ''' detect a missing update date.
        ''' </summary>
        Public ReadOnly Property DateMajEtatRestes As DateTime
            Get
                Return Me._DateMajEtatRestes
            End Get
        End Property

        Public ReadOnly Property UserMajEtatRestes As String
            Get
                Return Me._UserMajEtatRestes
            End Get
        End Property

        Public ReadOnly Property NumEmetteurSepa As String
            Get
                Return Me._NumEmetteurSepa
            End Get
        End Property

        Public ReadOnly Property MuseCodeEtablissement As String
            Get
                Return Me._MuseCodeEtablissement
            End Get
        End Property

        ''' <summary>
        ''' False covers two cases: no OCTA row, and an OCTA row holding "0". Callers cannot tell
        ''' these apart.
        ''' </summary>
        Public ReadOnly Property UsesOctagri As Boolean
            Get
                Return Me._UsesOctagri
            End Get
        End Property

        ''' <summary>
        ''' This value is kept independently of UsesOctagri. A prefix from an OPCE row is still
        ''' returned when OCTA is "0" or absent.
        ''' </summary>
        Public ReadOnly Property OctagriPrefixeCodeExterne As String
            Get
                Return Me._OctagriPrefixeCodeExterne
            End Get
        End Property

    End Class

End Namespace

Namespace Global.VelteTec.FournisseurChaine

    ''' <summary>
    ''' Fournit les chaînes de configuration sauvegardées, en clair ou cryptées.
    ''' </summary>
    Public Interface IFournisseurChaine

        Function RetrouverChaine(ByVal SousCle As String) As String

        Sub SauvegarderLaChaine(ByVal SousCle As String, ByVal valeur As String)

        Function RetrouverChaineCryptee(ByVal Cle As String) As Byte()

    End Interface

End Namespace

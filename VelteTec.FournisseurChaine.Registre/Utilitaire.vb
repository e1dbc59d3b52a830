Imports VelteTec.Securite.DPAPI.Net

Public NotInheritable Class Utilitaire

    ''' <summary>
    ''' Défait ce que le client enregistre avec Crypter : le texte Base64 d'octets protégés par DPAPI.
    ''' Rend les octets UTF-16 de la chaîne en clair.
    ''' </summary>
    Public Shared Function DecrypterLaChaine(ByVal chaine As String) As Byte()

        Return ProtectionDPAPIs.DeprotegerDonnees(Convert.FromBase64String(chaine))

    End Function

End Class

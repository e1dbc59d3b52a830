Imports System.Security

Namespace Global.VelteTec.Securite

    ''' <summary>
    ''' Authentifie un utilisateur d'après son nom et son mot de passe.
    ''' </summary>
    Public Interface IAuthentification

        Function Authentifier(ByVal NomUtilisateur As String, ByVal source As SecureString) As Boolean

        Function Authentifier(ByVal NomUtilisateur As String, ByVal source() As Byte) As Boolean

    End Interface

End Namespace

Imports System.Security
Imports VelteTec.Securite.Access.Authentification
Imports VelteTec.Securite.Access.Role
Imports VelteTec.Securite.DemandeDeCredentiels

''' <summary>
''' Exemple d'hôte des deux composants : authentifie l'utilisateur avec les deux formes du mot de passe,
''' puis affiche ses rôles.
''' </summary>
Module Hote

    Sub Main()
        ' The prompt fills utilisateur through its last argument, so after each prompt closes it
        ' holds the name that was typed.
        Dim utilisateur As String = Nothing

        Dim mdp As SecureString = Credentiel.OuvrirFenetreCredentiels(IntPtr.Zero, "Mot de passe en SecureString", "Exemple", utilisateur)
        Using authentification As New AuthentificationAccess()
            Console.WriteLine(authentification.Authentifier(utilisateur, mdp))
        End Using

        ' This second prompt replaces utilisateur. The credential tests show that cancelling it
        ' raises a SecurityException instead of returning Nothing.
        Dim octets As Byte() = Credentiel.OuvrirFenetreCredentiels2(IntPtr.Zero, "Mot de passe protégé", "Exemple", utilisateur)
        Using authentification As New AuthentificationAccess()
            Console.WriteLine(authentification.Authentifier(utilisateur, octets))
        End Using

        Dim roles As String() = New RolesAccess().ChargerRoles(utilisateur)
        ' ChargerRoles gives Nothing for an employee who has no roles, as RolesTests shows for
        ' Fuller, so the join runs only when an array comes back.
        If roles IsNot Nothing Then
            Console.WriteLine(String.Join(", ", roles))
        End If
    End Sub

End Module

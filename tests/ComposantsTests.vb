Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security
Imports ClientCryptageMotDePasse
Imports VelteTec.Cryptage.Hashage
Imports VelteTec.Securite.Access.Authentification
Imports VelteTec.Securite.Access.Role
Imports VelteTec.Securite.DemandeDeCredentiels
Imports Xunit

''' <summary>
''' Each test queues lines on standard input with Saisir before opening the prompt, so the prompt
''' reads them instead of waiting for a user.
''' </summary>
Public Class CredentielTests

    <Fact>
    Public Sub OuvrirFenetreCredentiels_rend_l_utilisateur_et_le_mot_de_passe_saisis()
        Dim utilisateur As String = Nothing
        Saisir("Davolio", "secret")
        Dim mdp As SecureString = Credentiel.OuvrirFenetreCredentiels(IntPtr.Zero, "Message", "Titre", utilisateur)
        Assert.Equal("Davolio", utilisateur)
        ' The SecureString is copied into unmanaged memory only to compare it with the typed text.
        Assert.Equal("secret", Marshal.PtrToStringUni(Marshal.SecureStringToGlobalAllocUnicode(mdp)))
    End Sub

    <Fact>
    Public Sub OuvrirFenetreCredentiels2_rend_les_octets_proteges_du_mot_de_passe()
        Dim utilisateur As String = Nothing
        Saisir("Davolio", "secret")
        Dim octets() As Byte = Credentiel.OuvrirFenetreCredentiels2(IntPtr.Zero, "Message", "Titre", utilisateur)
        ' CreerHash takes the protected bytes just as the prompt returns them. It must yield the
        ' same SHA-1 that Empreinte computes from the plain UTF-16 password.
        Assert.Equal(Empreinte("secret"), Convert.ToBase64String(New HashageSimple().CreerHash(octets)))
    End Sub

    <Fact>
    Public Sub Annuler_donne_Nothing_ou_une_SecurityException()
        Dim utilisateur As String = Nothing
        ' An empty line stands for cancelling. The SecureString prompt then returns Nothing, while
        ' the byte prompt raises SecurityException.
        Saisir("")
        Assert.Null(Credentiel.OuvrirFenetreCredentiels(IntPtr.Zero, "Message", "Titre", utilisateur))
        Saisir("")
        Assert.Throws(Of SecurityException)(Function() Credentiel.OuvrirFenetreCredentiels2(IntPtr.Zero, "Message", "Titre", utilisateur))
    End Sub

End Class

Public Class HashageTests

    <Fact>
    Public Sub Les_trois_CreerHash_donnent_le_SHA1_du_mot_de_passe()
        Dim h As New HashageSimple()
        ' Plain text, a SecureString and DPAPI-protected bytes must all give the SHA-1 of the
        ' UTF-16 text. Only the string overload returns Base64 itself; the other two return raw
        ' bytes, which are encoded here.
        Assert.Equal(Empreinte("secret"), h.CreerHash("secret"))
        Assert.Equal(Empreinte("secret"), Convert.ToBase64String(h.CreerHash(SecureStringDe("secret"))))
        Assert.Equal(Empreinte("secret"), Convert.ToBase64String(h.CreerHash(Protege("secret"))))
    End Sub

End Class

Public Class AuthentificationTests

    ''' <summary>Hashes Davolio's password "secret", then crypts and saves the connection string, as the client does.</summary>
    Private Sub Preparer(ByVal chaineConnexion As String)
        NouvelleBase()
        Using f As New Form1()
            ' SauvegarderMotDePasse stores Davolio's hash directly, without the prompt that
            ' Button2 opens.
            f.SauvegarderMotDePasse("Davolio", SecureStringDe("secret"))
            Controle(f, "txtACrypter").Text = chaineConnexion
            ' Authentification takes its connection string from the registry, so the string must
            ' be crypted and saved before any Authentifier call.
            Cliquer(f, "Button3")
            Cliquer(f, "Button5")
        End Using
    End Sub

    <Fact>
    Public Sub Authentifier_accepte_le_mot_de_passe_hashe_seulement()
        Preparer("Provider=Microsoft.Jet.OLEDB.4.0;Data Source='Northwind.mdb'")
        Assert.True(New AuthentificationAccess().Authentifier("Davolio", SecureStringDe("secret")))
        Assert.False(New AuthentificationAccess().Authentifier("Davolio", SecureStringDe("autre")))
        ' An unknown name gives False, the same result as a wrong password.
        Assert.False(New AuthentificationAccess().Authentifier("Inconnu", SecureStringDe("secret")))
        ' The protected byte form must reach the same verdicts as the SecureString form.
        Assert.True(New AuthentificationAccess().Authentifier("Davolio", Protege("secret")))
        Assert.False(New AuthentificationAccess().Authentifier("Davolio", Protege("autre")))
        Assert.False(New AuthentificationAccess().Authentifier("Inconnu", Protege("secret")))
    End Sub

    <Fact>
    Public Sub Une_base_absente_donne_une_SecurityException_ou_False()
        Preparer("Provider=Microsoft.Jet.OLEDB.4.0;Data Source='Absente.mdb'")
        ' When the saved string points to a missing database, the SecureString overload raises
        ' SecurityException while the byte overload returns False.
        Assert.Throws(Of SecurityException)(Function() New AuthentificationAccess().Authentifier("Davolio", SecureStringDe("secret")))
        Assert.False(New AuthentificationAccess().Authentifier("Davolio", Protege("secret")))
    End Sub

End Class

Public Class RolesTests

    <Fact>
    Public Sub ChargerRoles_rend_les_roles_de_l_employe_ou_Nothing()
        NouvelleBase()
        ' A fresh database gives Davolio two roles, in this order. Fuller has none, which comes
        ' back as Nothing rather than an empty array.
        Assert.Equal({"Ventes", "Gestion"}, New RolesAccess().ChargerRoles("Davolio"))
        Assert.Null(New RolesAccess().ChargerRoles("Fuller"))
    End Sub

    <Fact>
    Public Sub ChargerRoles_sans_base_leve_Erreur_lors_de_l_identification()
        ' Without the database, ChargerRoles raises a plain Exception with this exact message.
        File.Delete("Northwind.mdb")
        Dim ex As Exception = Assert.Throws(Of Exception)(Function() New RolesAccess().ChargerRoles("Davolio"))
        Assert.Equal("Erreur lors de l'identification", ex.Message)
    End Sub

End Class

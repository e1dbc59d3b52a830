' The form passes text through ProtectionDPAPIs in both directions, writes settings through
' WinReg, and saves a hashed password to a database. Button3 turns the input text into UTF-16
' bytes, protects them and shows the result as Base64 in RichTextBox1. Button4 reverses those
' steps into TextBox1, so it depends on RichTextBox1 holding Base64 text. Button5 stores that
' Base64 text under ChaineConnexion, and Button6 writes fixed assembly and class names. Button2
' opens a credential prompt, then SauvegarderMotDePasse hashes the password and writes it with an
' expiry to the database named by the ChaineConnexion app setting.
Imports System.Runtime.InteropServices
Imports VelteTec.Securite.DemandeDeCredentiels
Imports VelteTec.Securite.DPAPI.Net
Imports System.Configuration
Imports VelteTec.FournisseurChaine.Registre
Imports VelteTec.Cryptage.Hashage

Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' The text is encoded as Unicode (UTF-16) here and decoded the same way in Button4_Click;
        ' if the two encodings differ, the decrypted text comes back garbled.
        Dim bChaineAcrypter() As Byte = System.Text.Encoding.Unicode.GetBytes(Me.txtACrypter.Text)
        Dim bChaineCryptee() As Byte = ProtectionDPAPIs.ProtegerDonnees(bChaineAcrypter)
        Me.RichTextBox1.Text = Convert.ToBase64String(bChaineCryptee)
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' FromBase64String throws FormatException when RichTextBox1 holds anything other than
        ' valid Base64, and this handler does not catch it.
        Dim bChaineCryptee() As Byte = Convert.FromBase64String(RichTextBox1.Text)
        Dim bChaineDecryptee() As Byte = ProtectionDPAPIs.DeprotegerDonnees(bChaineCryptee)
        Me.TextBox1.Text = System.Text.Encoding.Unicode.GetString(bChaineDecryptee)
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click

        Dim bHandleRegistre As New WinReg()
        ' What is saved is the protected Base64 text from RichTextBox1, not the plain text, so
        ' whoever reads this value must decode and unprotect it first.
        bHandleRegistre.SauvegarderLaChaine("ChaineConnexion", _
                                                RichTextBox1.Text)
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Dim bHandleRegistre As New WinReg()

        ' The values are written as four pairs, each assembly path followed by the class name key
        ' that goes with it.
        bHandleRegistre.SauvegarderLaChaine("CheminAssemblyAuthentification", _
             "VelteTec.Securite.Access.Authentification.dll")


        bHandleRegistre.SauvegarderLaChaine("NomClasseAuthentification", _
             "VelteTec.Securite.Access.Authentification.AuthentificationAccess")
        bHandleRegistre.SauvegarderLaChaine("CheminAssemblyRole", _
             "VelteTec.Securite.Access.Role.dll")

        bHandleRegistre.SauvegarderLaChaine("NomClasseRole", _
             "VelteTec.Securite.Access.Role.RolesAccess")

        bHandleRegistre.SauvegarderLaChaine("CheminAssemblyPolitique", _
             "VelteTec.Securite.Politique.Generique.dll")

        bHandleRegistre.SauvegarderLaChaine("NomClassePolitique", _
             "VelteTec.Securite.Politique.Generique.GeneriquePrincipale")

        bHandleRegistre.SauvegarderLaChaine("CheminAssemblyFenetreAuthentification", _
          "VelteTec.FenetreAuthentification.CredUI2.dll")

        bHandleRegistre.SauvegarderLaChaine("NomClasseFenetreAuthentification", _
             "VelteTec.FenetreAuthentification.CredUI2.FenetreAuthentificationCredUI2")

    End Sub

    ''' <summary>
    ''' The method updates the Employees row whose LastName equals Utilisateur. A Nothing user name
    ''' becomes an empty string, so it can only match a row whose LastName is empty.
    ''' </summary>
    Public Sub SauvegarderMotDePasse(ByVal Utilisateur As String, ByVal MotPasse As System.Security.SecureString)

        Dim cn As System.Data.OleDb.OleDbConnection = Nothing
        Dim cmd As System.Data.OleDb.OleDbCommand = Nothing
        Try
            '    Changer la requete ici. elle est spécifique a la base et sa structure
            Dim Connectionstring As String = _
                   System.Configuration.ConfigurationManager.AppSettings( _
                       "ChaineConnexion")
            cn = New System.Data.OleDb.OleDbConnection(Connectionstring)

            '   Hashage du mot de passe
            Dim h As New HashageSimple()
            Dim strPass As String = _
                 Convert.ToBase64String(h.CreerHash(MotPasse))

            ' The TimeSpan arguments are days, hours, minutes, seconds and milliseconds, so the
            ' expiry is exactly 30 days after the moment of saving.
            Dim duree As New TimeSpan(30, 0, 0, 0, 0)
            Dim aujourdhui As DateTime = DateTime.Now
            Dim expire As DateTime = aujourdhui.Add(duree)

            '   Les informations sur le compte, c'est-a-dire le mot 
            '	de passe et la date d'expiration du mot de passe, 
            '	sont sauvegardees
            '   Changer ce code pour refleter la structure de 
            '	votre base de données
            Dim strSQL As String = _
                   "Update Employees Set Hash=? , Expire=? " _
                   + "where LastName=?"
            cmd = New System.Data.OleDb.OleDbCommand

            cn.Open()

            cmd.Connection = cn
            cmd.CommandText = strSQL
            ' OleDb parameters are bound by position, so these three must be added in the same
            ' order as the ? marks; their names play no part in matching.
            cmd.Parameters.AddWithValue("Hash", strPass)
            ' The expiry is passed as text formatted by the current culture, so the Expire column
            ' must accept that format.
            cmd.Parameters.AddWithValue("Expire", expire.ToString())
            cmd.Parameters.AddWithValue("LastName", If(Utilisateur, String.Empty))
            'Mise a jour
            Dim i As Integer = cmd.ExecuteNonQuery()
            ' Debug.Assert runs only in debug builds, so release builds do not check the updated
            ' row count.
            Debug.Assert(i = 1, "Aucune ligne n'a été mise" _
               + " à jour")

        Finally
            ' The Nothing checks cover the case where a failure happens before the command or the
            ' connection was created.
            If Not cmd Is Nothing Then cmd.Dispose()
            If Not cn Is Nothing Then cn.Close()
        End Try

    End Sub

    Private Sub Button2_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim mdp As System.Security.SecureString
        ' strUtilisateur starts as Nothing, and SauvegarderMotDePasse turns a Nothing name into an
        ' empty string.
        Dim strUtilisateur As String = Nothing
        Try
            mdp = Credentiel.OuvrirFenetreCredentiels(Me.Handle, _
                  "Entrez vos informations de connexion pour " _
                  + "Northwind Traders ", _
            "Comptes Northwind Traders", strUtilisateur)

            SauvegarderMotDePasse(strUtilisateur, mdp)

        Catch ex As Exception
            ' A failure in the prompt, the hashing or the database update all end here, and only
            ' the exception's message is shown.
            MessageBox.Show(ex.Message)
        End Try

    End Sub
End Class

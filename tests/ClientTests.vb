Imports System.Configuration
Imports System.Data.OleDb
Imports System.Security
Imports System.Text
Imports Microsoft.Win32
Imports ClientCryptageMotDePasse
Imports VelteTec.FournisseurChaine.Registre
Imports Xunit

''' <summary>
''' These tests drive Form1 by clicking its buttons, then check the database or the registry key CLE
''' that the clicks wrote. They run one at a time because of the assembly attribute in Outils.
''' </summary>
Public Class ClientTests

    <Fact>
    Public Sub Hasher_enregistre_le_hash_et_l_expiration_de_l_employe_saisi()
        ' The test expects exactly one row with a hash once Button2 has run, so it starts from a
        ' rebuilt Northwind.mdb.
        NouvelleBase()
        ' Saisir queues the employee name and password on standard input for the prompt that
        ' Button2 opens.
        Saisir("Fuller", "motdepasse")
        Using f As New Form1()
            Cliquer(f, "Button2")
        End Using
        Using cn As New OleDbConnection(ConfigurationManager.AppSettings("ChaineConnexion")), cmd As New OleDbCommand()
            cmd.Connection = cn
            cmd.CommandText = "select Hash, Expire from Employees where Hash is not null"
            cn.Open()
            Dim lecteur As OleDbDataReader = cmd.ExecuteReader(CommandBehavior.SingleResult)
            Assert.True(lecteur.Read())
            Assert.Equal(Empreinte("motdepasse"), lecteur.GetString(0))
            ' Expire is stored as text and must fall in the minute that ends thirty days from now.
            ' For example, a click at 10:00 must give a value between 09:59 and 10:00 thirty days
            ' later.
            Assert.InRange(DateTime.Parse(lecteur.GetString(1)), Now.AddDays(30).AddMinutes(-1), Now.AddDays(30))
            ' A second row would mean that some other employee was hashed as well.
            Assert.False(lecteur.Read())
            lecteur.Close()
        End Using
    End Sub

    <Fact>
    Public Sub Crypter_puis_Verifier_rend_le_texte()
        Using f As New Form1()
            Controle(f, "txtACrypter").Text = "Data Source='Autre.mdb'"
            ' Button3 crypts txtACrypter into RichTextBox1 as Base64 text, and Button4 turns
            ' RichTextBox1 back into plain text in TextBox1.
            Cliquer(f, "Button3")
            Cliquer(f, "Button4")
            Assert.Equal("Data Source='Autre.mdb'", Controle(f, "TextBox1").Text)
        End Using
    End Sub

    <Fact>
    Public Sub Verifier_refuse_ce_qui_n_est_pas_du_Base64()
        Using f As New Form1()
            Controle(f, "RichTextBox1").Text = "pas du Base64 !"
            ' The exception is not caught by the click, so the caller sees the FormatException
            ' itself.
            Assert.Throws(Of FormatException)(Sub() Cliquer(f, "Button4"))
        End Using
    End Sub

    <Fact>
    Public Sub Sauvegarder_met_la_chaine_cryptee_dans_le_registre()
        Using f As New Form1()
            Controle(f, "txtACrypter").Text = "Data Source='Autre.mdb'"
            Cliquer(f, "Button3")
            Cliquer(f, "Button5")
            Dim registre As New WinReg()
            ' Button5 saves RichTextBox1's Base64 text under ChaineConnexion. RetrouverChaine
            ' returns that text as stored, while RetrouverChaineCryptee decrypts it into the
            ' UTF-16 bytes of the plain string.
            Assert.Equal(Controle(f, "RichTextBox1").Text, registre.RetrouverChaine("ChaineConnexion"))
            Assert.Equal(Encoding.Unicode.GetBytes("Data Source='Autre.mdb'"), registre.RetrouverChaineCryptee("ChaineConnexion"))
        End Using
    End Sub

    <Fact>
    Public Sub Creer_ecrit_les_huit_valeurs()
        ' The key tree is deleted first, with no error if it is absent, so every value counted
        ' below comes from Button6.
        Registry.CurrentUser.DeleteSubKeyTree(CLE, False)
        Using f As New Form1()
            Cliquer(f, "Button6")
        End Using
        Using valeurs As RegistryKey = Registry.CurrentUser.OpenSubKey(CLE)
            Assert.Equal(8, valeurs.GetValueNames().Length)
        End Using
        ' One of the eight values names the role class.
        Assert.Equal("VelteTec.Securite.Access.Role.RolesAccess", New WinReg().RetrouverChaine("NomClasseRole"))
    End Sub

    <Fact>
    Public Sub Une_cle_jamais_sauvegardee_donne_une_SecurityException()
        Registry.CurrentUser.DeleteSubKeyTree(CLE, False)
        ' Reading a name under a missing key raises SecurityException rather than returning
        ' Nothing.
        Assert.Throws(Of SecurityException)(Function() New WinReg().RetrouverChaine("ChaineConnexion"))
    End Sub

End Class

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Security.Cryptography
Imports System.Text
Imports VelteTec.Securite.DPAPI.Net
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What a user does for the tests: types at the credential prompt, clicks the window's buttons, and
''' starts from the database that Northwind.sql makes.
''' </summary>
Friend Module Outils

    Friend Const CLE As String = "Software\VelteTec\FournisseurChaine\0.0.0.4\"

    <DllImport("libc")> Private Function pipe(ByVal fds() As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function dup2(ByVal source As Integer, ByVal cible As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function write(ByVal fd As Integer, ByVal octets() As Byte, ByVal n As IntPtr) As IntPtr
    End Function
    <DllImport("libc")> Private Function close(ByVal fd As Integer) As Integer
    End Function

    ''' <summary>Puts the lines on standard input, where the credential prompt reads them.</summary>
    Friend Sub Saisir(ByVal ParamArray lignes() As String)
        Dim fds(1) As Integer
        Dim octets() As Byte = Encoding.UTF8.GetBytes(String.Join(vbLf, lignes) & vbLf)
        pipe(fds)
        write(fds(1), octets, New IntPtr(octets.Length))
        close(fds(1))
        dup2(fds(0), 0)
        close(fds(0))
    End Sub

    Friend Sub NouvelleBase()
        File.Delete("Northwind.mdb")
        Process.Start("sqlite3", "Northwind.mdb "".read Northwind.sql""").WaitForExit()
    End Sub

    Friend Function Controle(ByVal f As Form, ByVal nom As String) As Control
        Return f.Controls.Find(nom, True)(0)
    End Function

    ''' <summary>Shows the window, opens the button's tab and clicks the button.</summary>
    Friend Sub Cliquer(ByVal f As Form, ByVal nom As String)
        Dim bouton As Button = CType(Controle(f, nom), Button)
        Dim page As Control = bouton.Parent
        While Not TypeOf page Is TabPage
            page = page.Parent
        End While
        f.Show()
        CType(page.Parent, TabControl).SelectedTab = CType(page, TabPage)
        bouton.PerformClick()
    End Sub

    Friend Function SecureStringDe(ByVal texte As String) As SecureString
        Dim ss As New SecureString()
        For Each c As Char In texte
            ss.AppendChar(c)
        Next
        Return ss
    End Function

    ''' <summary>The password's UTF-16 bytes, protected as OuvrirFenetreCredentiels2 gives them.</summary>
    Friend Function Protege(ByVal motDePasse As String) As Byte()
        Dim octets() As Byte = Encoding.Unicode.GetBytes(motDePasse)
        ProtectionDPAPIs.ProtegerDonneesEnMemoire(octets)
        Return octets
    End Function

    ''' <summary>Base64 SHA-1 of the UTF-16 text, as Employees.Hash holds it.</summary>
    Friend Function Empreinte(ByVal motDePasse As String) As String
        Return Convert.ToBase64String(SHA1.Create().ComputeHash(Encoding.Unicode.GetBytes(motDePasse)))
    End Function

End Module

Imports System.Security
Imports Microsoft.Win32
Public NotInheritable Class WinReg

    Implements IFournisseurChaine

    Private m_cle As String = "Software\VelteTec\FournisseurChaine\0.0.0.4\"

    ''' <summary>
    ''' A value name absent from the key yields Nothing, not an empty string.
    ''' </summary>
    Public Function RetrouverChaine(ByVal SousCle As String) As String Implements IFournisseurChaine.RetrouverChaine

        'Déclaration des variables

        Dim regAppParam As RegistryKey = Nothing

        Try
            'ouverture de la cle de registre VelteTec
            regAppParam = Registry.CurrentUser.OpenSubKey(name:=m_cle, writable:=False)

            ' OpenSubKey returns Nothing when the key is missing, so a key that was never saved
            ' also raises this SecurityException, not only a lack of rights.
            If regAppParam Is Nothing Then
                Throw New SecurityException("Vous n'avez pas les droits nécessaire pour exécuter cette application")
            End If

            'recuperation de la valeur correspondant

            Return CStr(regAppParam.GetValue(SousCle))

        Finally
            'Verification de la variable regAppParam
            If regAppParam IsNot Nothing Then
                'fermeture
                regAppParam.Close()
            End If

        End Try

    End Function

    Public Sub SauvegarderLaChaine(ByVal SousCle As String, ByVal valeur As String) Implements IFournisseurChaine.SauvegarderLaChaine

        'Déclaration des variables

        Dim regAppParam As RegistryKey = Nothing

        ' CreateSubKey creates the key when it is missing, so saving works even where reading
        ' would throw, and reads succeed after the first save.
        Try
            'ouverture de la cle de registre VelteTec
            regAppParam = Registry.CurrentUser.CreateSubKey(Subkey:=m_cle)

            'enregistrement de la valeur correspondante
            regAppParam.SetValue(SousCle, valeur)

        Finally
            'Verification de la variable regAppParam
            If regAppParam IsNot Nothing Then
                'fermeture
                regAppParam.Close()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Throws like RetrouverChaine when the key cannot be opened.
    ''' </summary>
    Public Function RetrouverChaineCryptee(ByVal Cle As String) As Byte() Implements VelteTec.FournisseurChaine.IFournisseurChaine.RetrouverChaineCryptee

        'récupere la chaine
        Dim chaine As String = RetrouverChaine(Cle)

        'Décoder la chaine
        Return Utilitaire.DecrypterLaChaine(chaine)

    End Function
End Class

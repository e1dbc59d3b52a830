' Shows the Windows credential dialog through CredUIPromptForCredentials and returns the typed
' user name with the password, either as a SecureString or as a byte array of its UTF-16 code
' units. Both public entry points allocate a zeroed unmanaged password buffer. On success they
' copy it into a managed array, then wipe and free the unmanaged copy before converting. The
' second entry point keeps its buffers in the shared fields, so LibererDonneesSensibles can wipe
' them from Catch and Finally. The helpers scan the UTF-16 data two bytes at a time up to the
' first null character.
Imports System
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Security
Imports Microsoft.Win32.SafeHandles
Imports VelteTec.Securite.DPAPI.Net
Imports System.Resources
Imports System.Drawing

Public NotInheritable Class Credentiel

#Region "Définition des variables et constantes"
    Private Const MESSAGE_ANNULE As String = "L'utilisateur a annulé"
    Private Const MESSAGE_ERREUR_OUVERTURE_FENETRE As String = "Erreur d'ouverture de la fenêtre de connexion"
    ''' <summary>
    ''' Unmanaged password buffer of MAX_PASSWORD bytes used by OuvrirFenetreCredentiels2;
    ''' IntPtr.Zero means nothing is held.
    ''' </summary>
    Private Shared m_ptrPwd As IntPtr = IntPtr.Zero
    ''' <summary>
    ''' Managed copy of the raw password buffer, held only between the copy and the trimming in
    ''' OuvrirFenetreCredentiels2.
    ''' </summary>
    Private Shared m_bufTempo As Byte() = Nothing

#End Region




    ''' <summary>
    ''' Libère les informations sensibles présentes en mémoire
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Sub LibererDonneesSensibles()
        ' The IntPtr.Zero check and the reset afterwards make a second call harmless, which
        ' matters because Catch and Finally both call this.
        If m_ptrPwd <> IntPtr.Zero Then
            NativeMethods.ZeroMemory(m_ptrPwd, NativeMethods.MAX_PASSWORD)
            Marshal.FreeHGlobal(m_ptrPwd)
            m_ptrPwd = IntPtr.Zero
        End If

        If m_bufTempo IsNot Nothing Then
            Array.Clear(m_bufTempo, 0, m_bufTempo.Length)
            m_bufTempo = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Reads two bytes per character and stops at the first null character, so the data must
    ''' contain a UTF-16 terminator; an empty password yields an empty SecureString.
    ''' </summary>
    Private Shared Function ConstruireSecureString(data As Byte()) As SecureString
        Dim c As Char
        Dim i As Integer = 0
        Dim ss As New SecureString
        c = BitConverter.ToChar(data, i)

        While c <> ControlChars.NullChar
            ss.AppendChar(c)
            i = i + 2
            c = BitConverter.ToChar(data, i)
        End While

        Return ss
    End Function

    ''' <summary>
    ''' Returns a byte length, not a character count: "abc" stored as 61 00 62 00 63 00 00 00 gives
    ''' 6.
    ''' </summary>
    Private Shared Function LongueurChaine(data As Byte()) As Integer
        Dim c As Char
        Dim i As Integer = 0
        c = BitConverter.ToChar(data, i)
        While c <> ControlChars.NullChar
            i = i + 2
            c = BitConverter.ToChar(data, i)
        End While
        Return i
    End Function

#Region "Appel CredUIPromptForCredentials"

    ''' <summary>
    ''' Every failure, including a cancelled dialog, is caught below and becomes a Nothing result,
    ''' so callers cannot tell a cancel from an error.
    ''' </summary>
    Public Shared Function OuvrirFenetreCredentiels(Parent As IntPtr, _
                                                    Message As String, _
                                                    Titre As String, _
                                                    ByRef NomUtilisateur As String) As SecureString


        Dim registro As NativeMethods.CREDUI_INFO
        Dim retorno As NativeMethods.CredUIReturnCodes
        Dim cantidadSalvar As Integer = 0
        Dim targetName As String = "ComptesNorthwindDemo"
        Dim user As New StringBuilder(NativeMethods.MAX_USER_NAME)
        Dim ptrPwd As IntPtr
        Dim flg As NativeMethods.CREDUI_FLAGS
        Dim b As Byte() = Nothing
        Dim ss As SecureString = Nothing


        Try

            registro.hwndParent = Parent
            registro.pszCaptionText = Titre
            registro.pszMessageText = Message
            registro.cbSize = Marshal.SizeOf(registro)

            ' The dialog is always shown, and DO_NOT_PERSIST keeps the entered credential out of
            ' the user's credential store.
            flg = NativeMethods.CREDUI_FLAGS.DO_NOT_PERSIST Or NativeMethods.CREDUI_FLAGS.ALWAYS_SHOW_UI Or NativeMethods.CREDUI_FLAGS.GENERIC_CREDENTIALS

            ptrPwd = Marshal.AllocHGlobal(NativeMethods.MAX_PASSWORD)
            ' Zeroing first keeps a null terminator inside the buffer, since CredUI writes at most
            ' MAX_PASSWORD \ 2 characters including its own terminator.
            NativeMethods.ZeroMemory(ptrPwd, NativeMethods.MAX_PASSWORD)

            retorno = NativeMethods.CredUIPromptForCredentials(registro, targetName, IntPtr.Zero, 0, user, NativeMethods.MAX_USER_NAME, ptrPwd, NativeMethods.MAX_PASSWORD \ 2, cantidadSalvar, flg)
            ' Set before the result is checked, so the user name reaches the caller even on cancel
            ' or error.
            NomUtilisateur = user.ToString()

            Select Case retorno
                Case NativeMethods.CredUIReturnCodes.NO_ERROR

                    ' VB array bounds are inclusive, so this holds MAX_PASSWORD + 1 bytes; only
                    ' the first MAX_PASSWORD are filled.
                    b = New Byte(NativeMethods.MAX_PASSWORD) {}

                    'On copie ce qui est en zone non managée
                    'pour le mettre en zone managée
                    Marshal.Copy(ptrPwd, b, 0, NativeMethods.MAX_PASSWORD)

                    ' Resetting ptrPwd after freeing keeps Finally from freeing the same block
                    ' again.
                    NativeMethods.ZeroMemory(ptrPwd, NativeMethods.MAX_PASSWORD)
                    Marshal.FreeHGlobal(ptrPwd)
                    ptrPwd = IntPtr.Zero

                    ss = ConstruireSecureString(b)


                    Array.Clear(b, 0, b.Length)
                    b = Nothing

                    Return ss
                Case NativeMethods.CredUIReturnCodes.ERROR_CANCELLED
                    Throw New Exception(MESSAGE_ANNULE)

                Case Else

                    Throw New Exception(MESSAGE_ERREUR_OUVERTURE_FENETRE)
            End Select

        Catch ex As Exception

            ' ss is non-Nothing here only if something failed after it was built.
            If Not ss Is Nothing Then
                ss.Clear()
            End If

            'Libère les données contenues en mémoire
            LibererDonneesSensibles()
            Return Nothing
        Finally
            'Libère les données contenues en mémoire
            LibererDonneesSensibles()
            ' Frees the local buffer when an exception left it allocated.
            If ptrPwd <> IntPtr.Zero Then
                NativeMethods.ZeroMemory(ptrPwd, NativeMethods.MAX_PASSWORD)
                Marshal.FreeHGlobal(ptrPwd)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Unlike OuvrirFenetreCredentiels, this rethrows a SecurityException on cancel or dialog
    ''' error, after wiping the shared buffers.
    ''' </summary>
    Public Shared Function OuvrirFenetreCredentiels2(parent As IntPtr, Message As String, titre As String, ByRef userName As String) As Byte()
        Dim registro As NativeMethods.CREDUI_INFO
        Dim retorno As NativeMethods.CredUIReturnCodes
        Dim cantidadSalvar As Integer = 0
        Dim targetName As String = "ComptesNorthwindDemo"
        Dim user As New StringBuilder(NativeMethods.MAX_USER_NAME)
        Dim flg As NativeMethods.CREDUI_FLAGS
        Dim b As Byte() = Nothing
        Dim longueur As Integer

        Try
            registro.hwndParent = parent
            registro.pszCaptionText = titre
            registro.pszMessageText = Message
            registro.cbSize = Marshal.SizeOf(registro)

            flg = NativeMethods.CREDUI_FLAGS.DO_NOT_PERSIST Or NativeMethods.CREDUI_FLAGS.ALWAYS_SHOW_UI Or NativeMethods.CREDUI_FLAGS.GENERIC_CREDENTIALS

            m_ptrPwd = Marshal.AllocHGlobal(NativeMethods.MAX_PASSWORD)
            NativeMethods.ZeroMemory(m_ptrPwd, NativeMethods.MAX_PASSWORD)

            ' cantidadSalvar receives the save-checkbox state and is not read afterward.
            retorno = NativeMethods.CredUIPromptForCredentials(registro, targetName, IntPtr.Zero, 0, user, NativeMethods.MAX_USER_NAME, m_ptrPwd, NativeMethods.MAX_PASSWORD \ 2, cantidadSalvar, flg)
            userName = user.ToString()

            Select Case retorno
                Case NativeMethods.CredUIReturnCodes.NO_ERROR

                    m_bufTempo = New Byte(NativeMethods.MAX_PASSWORD) {}

                    'On copie ce qui est en zone non managée
                    'pour le mettre en zone managée
                    Marshal.Copy(m_ptrPwd, m_bufTempo, 0, NativeMethods.MAX_PASSWORD)

                    NativeMethods.ZeroMemory(m_ptrPwd, NativeMethods.MAX_PASSWORD)
                    Marshal.FreeHGlobal(m_ptrPwd)
                    m_ptrPwd = IntPtr.Zero

                    ' Trims at the terminator: a 3-character password gives longueur 6, so b has
                    ' bounds 0 to 5, six bytes without the null; an empty password gives an empty
                    ' array.
                    longueur = LongueurChaine(m_bufTempo)
                    b = New Byte(longueur - 1) {}
                    Array.Copy(m_bufTempo, b, longueur)
                    Array.Clear(m_bufTempo, 0, m_bufTempo.Length)
                    m_bufTempo = Nothing

                    'Protection des données en mémoire
                    VelteTec.Securite.DPAPI.Net.ProtectionDPAPIs.ProtegerDonneesEnMemoire(b)

                    Return b
                Case NativeMethods.CredUIReturnCodes.ERROR_CANCELLED
                    Throw New SecurityException(MESSAGE_ANNULE)

                Case Else

                    Throw New SecurityException(MESSAGE_ERREUR_OUVERTURE_FENETRE)
            End Select

        Catch
            'Libère les données contenues en mémoire
            LibererDonneesSensibles()
            ' Rethrowing keeps the original exception, and Finally still runs
            ' LibererDonneesSensibles afterward.
            Throw
        Finally
            'Libère les données contenues en mémoire
            LibererDonneesSensibles()
        End Try

    End Function
#End Region

#Region "TEST"
    Private Shared Function GetBitmap() As Bitmap
        ' The relative file name is resolved against the process's current directory; the returned
        ' Bitmap is the caller's to dispose.
        Dim b As New Bitmap("NorthWind.bmp")

        Return b
    End Function
#End Region

End Class

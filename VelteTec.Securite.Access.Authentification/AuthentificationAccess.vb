Imports System
Imports System.Runtime.CompilerServices
Imports VelteTec.Cryptage
Imports VelteTec.Cryptage.Hashage
Imports VelteTec.Securite
Imports System.Security
Imports System.Security.Permissions
Imports System.Data.OleDb
Imports VelteTec.Fabrique
Imports System.Text


''' <summary>
''' Cette classe permet d'effectuer l'authentification d'un utilisateur lors du démarrage de l'application
''' </summary>
<Serializable()> _
<StrongNameIdentityPermission(SecurityAction.LinkDemand, PublicKey:="0024000004800000A10D0D3E595C2B184341A48D7A290DECF7C9BA1A2161D2C1706FBD7BECD69E1780640E53E7FB8907BBF3ABF7CEE702C8683AC96011AA21BCD071B3F9BE7B32ABD9281E62F30FFBAC924C6AB0047DBBE3ACDBED6848DFC9C7C1F7E932B381AAC43D3AAF464693BB7EB8EFE9DEEF7F98F65A6B7E0C2FAB7661C77224FDFD374C1858509ECAC5F0E51D87B155A941526B4B3DC5DA2CD9F59BDE")> _
Public Class AuthentificationAccess
    Implements IAuthentification, IDisposable

#Region "Déclarations"

    Private Const SQL_HASH As String = "Select Hash from Employees where LastName=?"

    Private Const MESSAGE_ERREUR_IDENTIFICATION As String = _
        "Erreur lors de l'identification"

    ''' <summary>
    ''' Held in fields, not locals, so Dispose can wipe them on every exit path.
    ''' </summary>
    Private m_hashPersistant As Byte()

    Private m_hashTemporaire As Byte()

    Private m_bcnx As Byte()

    Private m_secureString As SecureString

#End Region

#Region "Constructeurs"

    ''' <summary>
    ''' Initialise une nouvelle instance de la classe <see cref="AuthentificationAccess"></see>
    ''' </summary>
    Public Sub New()
        m_hashPersistant = Nothing

        m_hashTemporaire = Nothing

        m_bcnx = Nothing

        m_secureString = Nothing
    End Sub

#End Region

#Region "Implémentation des méthodes de IAuthentification"

    ''' <summary>
    ''' Authentifie un utilisateur en se basant sur son nom d'utilisateur et sur son mot de passe.
    ''' Le mot de passe doit être de type <see cref="SecureString"></see>.
    ''' </summary>
    ''' <param name="NomUtilisateur">Le nom d'utilisateur</param>
    ''' <param name="source">Le mot de passe de type <see cref="SecureString"></see></param>
    ''' <returns>Un booléen si l'utilisateur a pu être authentifié.</returns>
    Public Function Authentifier(ByVal NomUtilisateur As String, ByVal source As SecureString) As Boolean Implements IAuthentification.Authentifier

        Dim i As Integer = 0

        If Not (source Is Nothing) Then

            ' The caller's SecureString is kept so that Dispose can clear it, which empties
            ' the caller's own instance after the call.
            Me.m_secureString = source

        End If

        Try

            Me.m_hashPersistant = Me.interneRecupereLeHash(NomUtilisateur)

            If Not (Me.m_hashPersistant Is Nothing) Then

                Using h As ICryptage = New HashageSimple()

                    Me.m_hashTemporaire = h.CreerHash(Me.m_secureString)


                    i = Me.m_hashTemporaire.Length - 1

                    For index As Integer = 0 To i

                        If Not (Me.m_hashPersistant(index) = Me.m_hashTemporaire(index)) Then

                            Return False

                        End If

                    Next

                End Using


                ' Reached only when every compared byte matched.
                Return True

            End If

            ' An unknown user gives False rather than an exception.
            Return False

        Catch

            ' Dispose runs here and again in Finally; the disposed flag makes the second call
            ' do nothing, so an instance wipes its buffers only once.
            Me.Dispose()

            Throw

        Finally

            Me.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Interroge une source de données (<see cref="OleDbDataAdapter"></see>) pour récupéer
    ''' le hashcode du <see cref="SecureString"></see>. Si le nom d'utilisateur n'existe pas en base,
    ''' One retourne Nothing et un SecurityException est levé si une erreur concernant la connexion à la 
    ''' source de données se produit.
    ''' </summary>
    ''' <param name="NomUtilisateur">Le nom d'utilisateur</param>
    ''' <returns>Le hashcode récupéré ou Nothing si NomUtilisateur est Nothing.</returns>
    Private Function interneRecupereLeHash(ByVal NomUtilisateur As String) As Byte()

        Dim obj As Object = Nothing

        Try

            ' The bytes are decoded as UTF-16 just below, so the provider must return them in
            ' that encoding.
            m_bcnx = FabriqueDeBase.FournisseurChaine.RetrouverChaineCryptee("ChaineConnexion")

            Using conn As New OleDbConnection(Encoding.Unicode.GetString(m_bcnx))

                ' The byte buffer is wiped as soon as the connection has been built from it,
                ' so it is not kept during the query.
                Array.Clear(m_bcnx, 0, m_bcnx.Length)

                m_bcnx = Nothing

                Using cmd As New OleDbCommand()


                    With cmd

                        .CommandText = SQL_HASH

                        ' OLE DB binds "?" placeholders by position, not by name, so this
                        ' parameter's name plays no part in matching. A user name of Nothing
                        ' is sent as an empty string so the query still runs.
                        .Parameters.AddWithValue("@LastName", If(NomUtilisateur, String.Empty))

                        .Connection = conn

                    End With


                    conn.Open()

                    ' ExecuteScalar returns Nothing when no row matches, and DBNull when the row
                    ' has no hash yet; both give Nothing. If several employees share the last
                    ' name, only the first row's hash is used.
                    obj = cmd.ExecuteScalar()

                    If Not (obj Is Nothing OrElse IsDBNull(obj)) Then

                        ' The stored hash is base64 text, e.g. 44 characters decode to 32
                        ' bytes.
                        Return Convert.FromBase64String(CType(obj, String))

                    Else

                        Return Nothing

                    End If

                End Using

            End Using

        Catch ex As OleDbException


            ' Only OLE DB errors are logged and turned into a SecurityException with a generic
            ' message. Other exceptions propagate unchanged.
            My.Application.Log.WriteException(ex, TraceEventType.Critical, "InterneRecuperleHash")

            Throw New SecurityException(MESSAGE_ERREUR_IDENTIFICATION)

        End Try

    End Function

#End Region

#Region "Implémentation de l'interface IDisposable"

    Private disposed As Boolean = False

    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then

                If Not (m_hashPersistant Is Nothing) Then

                    Array.Clear(m_hashPersistant, 0, m_hashPersistant.Length)

                    m_hashPersistant = Nothing

                End If

                If Not (m_hashTemporaire Is Nothing) Then

                    Array.Clear(m_hashTemporaire, 0, m_hashTemporaire.Length)

                    m_hashTemporaire = Nothing

                End If

                If Not (Me.m_bcnx Is Nothing) Then

                    Array.Clear(Me.m_bcnx, 0, Me.m_bcnx.Length)

                    Me.m_bcnx = Nothing

                End If

                If Not (Me.m_secureString Is Nothing) Then

                    Me.m_secureString.Clear()

                    Me.m_secureString = Nothing

                End If

            End If
        End If
        ' Set even when disposing is False, so a later Dispose(True) clears nothing.
        Me.disposed = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Authentifie un utilisateur en se basant sur son nom d'utilisateur et sur son mot de passe
    ''' fourni sous forme de tableau d'octets.
    ''' </summary>
    ''' <param name="NomUtilisateur">Le nom d'utilisateur</param>
    ''' <param name="source">Le mot de passe sous forme de tableau d'octets</param>
    ''' <returns>Un booléen si l'utilisateur a pu être authentifié.</returns>
    ''' <remarks>Le tableau source est effacé après usage. En cas d'erreur, la méthode retourne False.</remarks>
    Public Function Authentifier(ByVal NomUtilisateur As String, ByVal source() As Byte) As Boolean Implements IAuthentification.Authentifier

        Dim i As Integer = 0

        Try

            Me.m_hashPersistant = Me.interneRecupereLeHash(NomUtilisateur)

            If Not (Me.m_hashPersistant Is Nothing) Then

                Using h As ICryptage = New HashageSimple()

                    Me.m_hashTemporaire = h.CreerHash(source)


                    i = Me.m_hashTemporaire.Length - 1

                    For index As Integer = 0 To i

                        If Not (Me.m_hashPersistant(index) = Me.m_hashTemporaire(index)) Then

                            Return False

                        End If

                    Next

                End Using


                Return True

            End If

            Return False

        Catch

            ' The exception is not rethrown, so any failure in this overload ends in False,
            ' including the SecurityException from the lookup.
            If Not (source Is Nothing) Then

                Array.Clear(source, 0, source.Length)

                source = Nothing

            End If

            Me.Dispose()

        Finally

            ' The caller's array is wiped on every path, success included, so callers must not
            ' reuse it after the call.
            If Not (source Is Nothing) Then

                Array.Clear(source, 0, source.Length)

                source = Nothing

            End If

            Me.Dispose()

        End Try

    End Function

End Class

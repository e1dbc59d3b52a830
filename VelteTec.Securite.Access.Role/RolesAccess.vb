Imports VelteTec.Securite
Imports System.Configuration
Imports System.Data
Imports System.Data.OleDb

''' <summary>
''' Role provider for the security framework; it reads the role names stored in RolesDesEmployes
''' for one employee.
''' </summary>
Public Class RolesAccess
    Implements VelteTec.Securite.IRole


    ''' <summary>
    ''' Returns Nothing rather than an empty array when the employee has no roles. Only
    ''' OleDbException is replaced by a generic exception; other errors propagate as thrown.
    ''' </summary>
    Public Function ChargerRoles(ByVal NomUtilisateur As String) As String() Implements IRole.ChargerRoles
        Dim strConnectionString As String
        Dim oConn As OleDbConnection
        Dim param As OleDbParameter
        Dim cmd As OleDbCommand
        Dim reader As OleDbDataReader
        Dim Cpt As Integer
        Dim Roles() As String
        'On alloue une connexion
        Try
            strConnectionString = ConfigurationSettings.AppSettings("ChaineConnexion")
            oConn = New OleDbConnection(strConnectionString)
            param = New OleDbParameter()
            'Définit les propriétés du paramètres du login
            With param
                .ParameterName = "@Employes"
                .OleDbType = OleDbType.BSTR
                .Size = 20
                .SourceColumn = "Employees"
                .Value = NomUtilisateur
            End With
            'Création de la commande qui va lire les rôles
            'de l'utilisateur dans la bd.
            cmd = New OleDbCommand()
            With cmd
                .CommandText = "select NomDuRole from RolesDesEmployes where Employees=@Employes"
                .Parameters.Add(param)
                .Connection = oConn
            End With
            'Exécute la commande
            oConn.Open()
            reader = cmd.ExecuteReader(CommandBehavior.SingleResult)
            'Initialisation de la boucle
            Cpt = 0
            While reader.Read
                ' Grows the array by one slot per row, so Cpt always equals the number of
                ' roles loaded.
                ReDim Preserve Roles(Cpt)
                'Chargement du nom du role
                Roles(Cpt) = reader.GetString(0)
                Cpt = Cpt + 1
            End While

            Return Roles

        Catch OleEx As OleDbException
            'Gestion des erreures liées à la bd.
            Debug.Write(OleEx.Message)
            ' The database message goes only to debug output; callers see just this generic
            ' text.
            Throw New Exception("Erreur lors de l'identification")
        Finally
            ' Each object is checked first because a failure before its creation leaves it
            ' Nothing.
            If Not (oConn Is Nothing) Then
                oConn.Close()
            End If
            If Not (cmd Is Nothing) Then
                cmd.Dispose()
            End If
            If Not (reader Is Nothing) Then
                reader.Close()
            End If
        End Try
    End Function
End Class

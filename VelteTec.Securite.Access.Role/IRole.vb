Namespace Global.VelteTec.Securite

    ''' <summary>
    ''' Charge les rôles d'un utilisateur.
    ''' </summary>
    Public Interface IRole

        Function ChargerRoles(ByVal NomUtilisateur As String) As String()

    End Interface

End Namespace

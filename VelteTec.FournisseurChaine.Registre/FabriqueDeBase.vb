Imports VelteTec.FournisseurChaine
Imports VelteTec.FournisseurChaine.Registre

Namespace Global.VelteTec.Fabrique

    ''' <summary>
    ''' Donne aux composants de sécurité le fournisseur de chaînes : le registre.
    ''' </summary>
    Public NotInheritable Class FabriqueDeBase

        Public Shared ReadOnly Property FournisseurChaine() As IFournisseurChaine
            Get
                Return New WinReg()
            End Get
        End Property

    End Class

End Namespace

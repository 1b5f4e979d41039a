Namespace Tormevo.Model

    ''' <summary>
    ''' Duplicate individual link record, as the view models read it.
    ''' </summary>
    Public Class DuplicateIndividualLink
        Inherits ModelBase

        Public Property DuplicateIndividual As Individual
        Public Property DuplicateIndividualID As Integer
        Public Property IsUnlinked As Boolean

    End Class

End Namespace

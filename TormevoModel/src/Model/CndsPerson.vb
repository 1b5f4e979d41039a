Namespace Tormevo.Model

    ''' <summary>
    ''' Cnds person record, as the view models read it.
    ''' </summary>
    Public Class CndsPerson
        Inherits ModelBase

        Public Property IndividualId As Integer
        Public Property ParticipantId As Integer

    End Class

End Namespace

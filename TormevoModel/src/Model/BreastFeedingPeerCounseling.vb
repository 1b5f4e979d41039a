Namespace Tormevo.Model

    ''' <summary>
    ''' Breast feeding peer counseling record, as the view models read it.
    ''' </summary>
    Public Class BreastFeedingPeerCounseling
        Inherits ModelBase

        Public Property ContactDate As Date?
        Public Property ContactType As Object
        Public Property Instruction As String

    End Class

End Namespace

Namespace Tormevo.Model

    ''' <summary>
    ''' What the CNDS person registry answered to a create, update or look-up: whether it succeeded and
    ''' its message, the person created or found, or the persons that match.
    ''' </summary>
    Public Class CreateCndsPersonResponse

        Public Property IsSuccess As Boolean
        Public Property Message As String
        Public Property CreatedPerson As CndsPerson
        Public Property MatchingPersons As ObservableCollection(Of CndsPerson)
        ''' <summary>The registry refused an update: the individual goes back to the registry's values.</summary>
        Public Property RevertChanges As Boolean

    End Class

End Namespace

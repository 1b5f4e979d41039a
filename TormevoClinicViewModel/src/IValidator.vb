''' <summary>
''' Checks one named value, where a return of Nothing or empty means it passed.
''' </summary>
Public Interface IValidator

    Function Validate(ByVal name As String, ByVal value As Object) As String

End Interface

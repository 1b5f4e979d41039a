''' <summary>
''' Fails null or whitespace-only text with "&lt;name&gt; is Required." and returns Nothing for any
''' other value.
''' </summary>
Public NotInheritable Class RequiredAttribute
    Inherits ValidatorAttribute

#Region " Costructors "

    Public Overrides Function Validate(ByVal name As String, ByVal value As Object) As String
        If (value Is Nothing OrElse value.ToString().Trim().Length = 0) Then
            Return name & " is Required."
        End If
        Return Nothing
    End Function

#End Region


End Class

Imports System.Text.RegularExpressions

Public Class SSNValidatorAttribute
    Inherits ValidatorAttribute

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Dashes anywhere are removed, then exactly nine digits must remain: "123-45-6789" becomes
    ''' "123456789" and passes. Empty or all-dash input passes.
    ''' </summary>
    Public Overrides Function Validate(name As String, value As Object) As String
        If (value Is Nothing) Then
            Return String.Empty
        Else
            Dim ssnValue As String = CType(value, String)
            Dim coreNumberOnly As String = ssnValue

            ' Step 1: remove any dashes in the string.
            If ssnValue.Contains("-") Then
                coreNumberOnly = Regex.Replace(ssnValue, "-", String.Empty)
            End If

            ' Step 2: Validate the core number (any empty value allowed.
            If String.IsNullOrEmpty(coreNumberOnly) Then
                Return Nothing
            Else
                If Regex.IsMatch(coreNumberOnly, "^\d{9}$") Then  ' There must be 9 digits
                    Return Nothing
                Else
                    Return "SSN Is Invalid"
                End If
            End If
        End If
    End Function

End Class

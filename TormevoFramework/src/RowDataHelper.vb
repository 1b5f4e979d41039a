''' <summary>
''' Converts trimmed cell text to typed values. When the text does not parse, each function returns
''' a fallback (Nothing, False, 0 or an empty string) instead of throwing.
''' </summary>
Public Module RowDataHelper
    Public Function GetText(ByVal input As String) As String
        Return input.Trim()
    End Function

    Public Function GetDate(ByVal input As String) As Date?
        Dim dateValue As Date
        Dim success = Date.TryParse(input.Trim(), dateValue)

        If success Then
            Return dateValue
        Else
            Return Nothing
        End If
    End Function

    Public Function GetBoolean(ByVal input As String) As Boolean
        If String.IsNullOrEmpty(input.Trim) Then
            Return False
        End If

        ' Any trimmed text longer than three characters is rejected at once. Only the exact
        ' uppercase forms Y and YES count as true, so "yes" or "y" give False.
        If input.Trim.Length > 3 Then
            'not a valid bool
            Return False
        End If

        If input.Trim = "Y" OrElse input.Trim = "YES" Then
            Return True
        End If

        Return False
    End Function

    Public Function GetDouble(ByVal input As String) As Double
        Dim doubleValue As Double
        Dim success = Double.TryParse(input.Trim(), doubleValue)

        If success Then
            Return doubleValue
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Parses as Integer but returns Double, so "42" comes back as 42.0. Text such as "4.5" fails
    ''' Integer parsing and yields 0.
    ''' </summary>
    Public Function GetInteger(ByVal input As String) As Double
        Dim value As Integer
        Dim success = Integer.TryParse(input.Trim(), value)

        If success Then
            Return value
        Else
            Return 0
        End If
    End Function

    Public Function GetGenderAbbreviation(ByVal input As String) As String
        If String.IsNullOrWhiteSpace(input) Then
            Return String.Empty
        ElseIf input.Trim.StartsWith("M") Then
            Return "M"
        Else
            Return "F"
        End If
    End Function
End Module

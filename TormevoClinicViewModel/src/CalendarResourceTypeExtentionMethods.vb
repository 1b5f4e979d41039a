''' <summary>
''' Turns a CalendarResourceType into display text. Each of the four named members returns its own
''' name. Any other value, such as an integer cast to the enum, returns an empty string.
''' </summary>
Public Module CalendarResourceTypeExtentionMethods

    <Runtime.CompilerServices.Extension()> _
    Public Function DisplayValue(ByVal CalendarResourceTypeEnum As CalendarResourceType) As String
        Select Case CalendarResourceTypeEnum
            Case CalendarResourceType.Undefined
                Return "Undefined"
            Case CalendarResourceType.Staff
                Return "Staff"
            Case CalendarResourceType.Asset
                Return "Asset"
            Case CalendarResourceType.Location
                Return "Location"
            Case Else
                Return ""
        End Select
    End Function

End Module

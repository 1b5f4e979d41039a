Imports Tormevo.Model

Partial Public Class GrowthChartVM

    ''' <summary>The child's anthropometric contacts, oldest first, that the child charts and grid show.</summary>
    Public Property Contacts As New List(Of ChildAnthropometricContactHistoryItem)

    ''' <summary>The woman's anthropometric contacts of m_Pregnancy that the pregnancy chart and grid show.</summary>
    Public Property WomanContacts As New List(Of WomanAnthropometricContactHistoryItem)

    Private Shared Function KilogramsToPounds(Kilograms As Double) As Double
        Return Kilograms * 2.20462262185
    End Function

    Private Shared Function CentimetersToInches(Centimeters As Double) As Double
        Return Centimeters / 2.54
    End Function

End Class

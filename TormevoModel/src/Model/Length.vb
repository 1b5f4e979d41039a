Namespace Tormevo.Model
    ''' <summary>
    ''' Length record, as the view models read it.
    ''' </summary>
    Public Class Length
        Inherits ModelBase

        Public Property TotalCentimeters As Decimal
        Public Property InchFractions As String
        Public Property TotalInches As Decimal
        Public Property TotalLengthInInches As Decimal
    End Class
End Namespace

''' <summary>
''' Area units with County as 1 and Zipcode as 2, and zero has no name.
''' </summary>
Public Enum GeographicAreaUnit
    County = 1
    Zipcode
End Enum

Namespace Tormevo.Model

    ''' <summary>How a food instrument was issued.</summary>
    Public Enum FoodInstrumentIssuedFormat
        NotSet = 0
        Paper = 1
        EBT = 2
    End Enum

End Namespace

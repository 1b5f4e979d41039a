''' <summary>
''' Contract converting a Long to a string and decoding it back.
''' </summary>
Public Interface INumericEncoder

    Function Encode(input As Long) As String
    Function Decode(input As String) As Long
End Interface

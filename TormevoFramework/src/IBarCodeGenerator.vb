''' <summary>
''' Contract producing a prefixed, padded, fixed-length barcode string from a number.
''' </summary>
Public Interface IBarcodeGenerator

    Function GenerateAlphanumericBarcode(ByVal input As Long, ByVal outputPrefix As String, ByVal outputLength As Integer, ByVal paddingCharacter As Char) As String

End Interface

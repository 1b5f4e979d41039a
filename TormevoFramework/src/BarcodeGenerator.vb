Public Class BarcodeGenerator
    Implements IBarcodeGenerator

    Private encoder As INumericEncoder

    Public Sub New(ByVal encoder As INumericEncoder)
        Me.encoder = encoder
    End Sub


    ''' <summary>
    ''' Generate an alphanumeric barcode with the provided input that is padded up to the outputLength
    ''' </summary>
    ''' <param name="input">Numeric input (usually DB ID) used to generate this barcode. Must be greater than 0</param>
    ''' <param name="outputPrefix">String prefix to prepend to the generated barcode value before it is padded</param>
    ''' <param name="outputLength">Desired length of the barcode</param>
    ''' <param name="paddingCharacter">Character to use for padding on the left</param>
    ''' <returns>The generated alphanumeric barcode</returns>
    Public Function GenerateAlphanumericBarcode(ByVal input As Long, ByVal outputPrefix As String, ByVal outputLength As Integer, ByVal paddingCharacter As Char) As String Implements IBarcodeGenerator.GenerateAlphanumericBarcode
        If input < 1 Then
            Throw New ArgumentOutOfRangeException("input", "Input must be greater than 0")
        End If

        If outputLength < 1 Then
            Throw New ArgumentOutOfRangeException("outputLength", "Output length must be greater than 0")
        End If

        Dim output = $"{outputPrefix}{encoder.Encode(input).PadLeft(outputLength - outputPrefix.Length, paddingCharacter)}"

        If output.Length > outputLength Then
            Throw New ArgumentOutOfRangeException("Input value could not be encoded in the requested output length")
        End If

        Return output
    End Function
End Class

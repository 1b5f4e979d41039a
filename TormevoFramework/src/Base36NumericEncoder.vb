Public Class Base36NumericEncoder
    Implements INumericEncoder

    Private Const allowableOutputCharacters As String = "0123456789abcdefghijklmnopqrstuvwxyz"

    ''' <summary>
    ''' Encodes the given number using base 36.
    ''' </summary>
    ''' <param name="input">Number to encode (must be greater than 0)</param>
    ''' <returns>base 36 representation of the input number</returns>
    Public Function Encode(ByVal input As Long) As String Implements INumericEncoder.Encode
        If input < 1 Then
            Throw New ArgumentOutOfRangeException("input", input, "Input must be greater than 0")
        End If

        Dim alphaNumericCharacters = allowableOutputCharacters.ToCharArray
        Dim stack = New Stack(Of Char)
        While (input <> 0)
            stack.Push(alphaNumericCharacters(CInt(input Mod 36)))
            input = input \ 36
        End While

        Return (New String(stack.ToArray)).ToUpper()
    End Function

    ''' <summary>
    ''' Decodes the given base 36 number.
    ''' </summary>
    ''' <returns>decimal representation of the encoded base 36 number</returns>
    Public Function Decode(ByVal input As String) As Long Implements INumericEncoder.Decode
        '. reverse the string for easier evaluation
        Dim characterList = StripPadding(input).ToLower().Reverse()

        '. for each character, starting at the last necessary
        '. character in the list, search the allowable output
        '. characters for that index number and multiply by
        '. an ascending power of 36
        Dim output As Long = 0
        Dim index As Integer = 0
        For Each character As Char In characterList
            output += allowableOutputCharacters.IndexOf(character) * CLng(36 ^ index)
            index += 1
        Next

        Return output
    End Function

    Private Shared Function StripPadding(ByVal input As String) As String
        Return input.TrimStart(New Char() {"0"c})
    End Function
End Class

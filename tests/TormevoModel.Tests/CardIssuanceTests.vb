''' <summary>
''' Checks the Luhn check-digit rule on a valid number, a wrong last digit and a non-digit.
''' </summary>
Public Class CardIssuanceTests

    <Theory>
    <InlineData("79927398713", True)>
    <InlineData("79927398710", False)>
    <InlineData("7992739871x", False)>
    Public Sub CardNumberNeedsItsLuhnCheckDigit(CardNumber As String, IsValid As Boolean)
        Assert.Equal(IsValid, CardIssuance.IsValidLuhnCheckDigit(CardNumber))
    End Sub

End Class

Namespace Tormevo.Model

    ''' <summary>
    ''' Compliance buy search result: result passed between the view models and the data services.
    ''' </summary>
    Public Class ComplianceBuySearchResult

        ''' <summary>The food instrument (or, for EBT, the redemption transaction) found.</summary>
        Public Property ID As Integer
        Public Property MockParticipantID As Integer
        Public Property MockParticipantName As String
        ''' <summary>The food instrument's serial number; 0 for an EBT transaction.</summary>
        Public Property SerialNumber As Integer
        ''' <summary>When it was redeemed (paid); Nothing when it was not.</summary>
        Public Property RedeemedDate As Date?
        Public Property Amount As Decimal
        Public Property FirstUseDate As Date?
        Public Property LastUseDate As Date?

    End Class

End Namespace

Namespace Tormevo.Model

    ''' <summary>
    ''' The kinds of vendor communication template; the vendor communication screens pick their
    ''' print and e-mail templates by it.
    ''' </summary>
    Public Enum CommunicationTemplateType
        Individual = 1
        Denied = 2
        FinalDisqualificationLetter = 3
        PriceSurveyOverpayment = 4
        PriceSurveyOverpaymentEmail = 5
        VendorPeerGroupChange = 6
        VendorTrainingInvite = 7
    End Enum

End Namespace

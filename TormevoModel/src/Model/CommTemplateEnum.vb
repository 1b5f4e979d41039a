Namespace Tormevo.Model

    ''' <summary>
    ''' The notices a communication template is written for (TemplateEnumID). Numbers are the server's IDs;
    ''' the referral letter (35) is passed as a number by its screen.
    ''' </summary>
    Public Enum CommTemplateEnum
        BreastPumpReturnAgreement = 36
    End Enum

End Namespace

Namespace Tormevo.Model

    ''' <summary>
    ''' The notices a communication template is written for (TemplateEnumID). Numbers are the server's IDs;
    ''' the referral letter (35) is passed as a number by its screen.
    ''' </summary>
    Public Enum CommTemplateEnum
        BreastPumpReturnAgreement = 36
        ''' <summary>Tells a family of the nutrition education classes its members were scheduled into.</summary>
        NutritionEducationClassScheduled = 37
    End Enum

End Namespace

Namespace Tormevo.Model
    ''' <summary>
    ''' ScannedDocumentType values the view models compare against.
    ''' </summary>
    Public Enum ScannedDocumentType
        ''' <summary>
        ''' Unknown is the first member, so it is value 0 and the default of an unset field. Each
        ''' later member counts up by one, so inserting a member shifts those after it.
        ''' </summary>
        Unknown
        Intake
        IntakeChild
        IntakeAdult
        ICDCodes
        TxPlan
        Intervention
        WICApplication
        WICApplicationMigrant
        MDHApplication
        FNS799
        DWS2010
        ProofOfIncome
        CACFP4Child
        ProofOfResidency
        ChildGrowth
        ProofOfPregnancy
        MedicalDocumentation
    End Enum
End Namespace

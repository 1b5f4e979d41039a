Namespace Tormevo.Model
    ''' <summary>
    ''' TelehealthDataType values the view models compare against.
    ''' </summary>
    Public Enum TelehealthDataType
        ''' <summary>
        ''' No member sets a value, so each is numbered by its position from zero (Individual 0,
        ''' Appointment 18). Inserting or moving members renumbers those after it, which changes
        ''' what Integer TelehealthDataTypeID fields match.
        ''' </summary>
        Individual
        Woman
        FamilyAssessment
        DocumentType
        FamilyInformation
        FamilyMembers
        Demographics
        Contacts
        GenInfo
        IncomeInformation
        HealthInformation
        DietaryAndHealth
        NutritionDiet
        AnthroLab
        EcoSocial
        DiscussionTopics
        MedicalDocumentation
        Intake
        Appointment
        Diagnosis
        Treatment
        TxGoal
    End Enum
End Namespace

' Appointment kinds are numbered 1 to 4, and each carries a StringEnumValue label that spells its
' name out with spaces and punctuation.
Imports Tormevo.Framework.Attributes

Public Enum SystemDefineAppointmentType
    <StringEnumValue("Initial Certification")> InitialCertification = 1
    <StringEnumValue("Subsequent Certification")> SubsequentCertification
    <StringEnumValue("Food Benefit Issuance")> FoodBenefitIssuance
    <StringEnumValue("Nutrition Education - Individual")> NutritionEducationIndividual
End Enum

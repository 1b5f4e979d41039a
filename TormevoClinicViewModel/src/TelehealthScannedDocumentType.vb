''' <summary>
''' Which kind of scanned document a telehealth portal document is imported as.
''' </summary>
Public Enum TelehealthScannedDocumentType

    ContactScannedDocument
    ChildScannedDocument
    PregnancyScannedDocument
    MedicalDocumentAndEvaluation
End Enum

' Navigation bar kinds in the Events namespace, numbered 0 to 4 in the order declared.
Namespace Events
    Public Enum NavigationBarTypeEnum
        PatientServices
        VendorManagement
        None
        ShowPinned
        ShowUnpinned
    End Enum
End Namespace

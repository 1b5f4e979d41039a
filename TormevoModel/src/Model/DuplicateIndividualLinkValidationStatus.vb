Namespace Tormevo.Model

    ''' <summary>
    ''' The outcome of checking whether two individuals may be linked as duplicates.
    ''' </summary>
    Public Enum DuplicateIndividualLinkValidationStatus
        IsValid
        DuplicateIndividualExistedAsPrimary
        PrimaryIndividualExistedAsDuplicate
        PrimaryIndividualLinked
    End Enum

End Namespace

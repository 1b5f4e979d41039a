Namespace Tormevo.Model
    ''' <summary>
    ''' Why food instruments are voided on the void-and-print screen: to be reprinted as they were,
    ''' or to print new ones in their place.
    ''' </summary>
    Public Enum VoidandPrintFISelectionCriteria
        Reprint = 1
        ToPrintNewFI = 2
    End Enum
End Namespace

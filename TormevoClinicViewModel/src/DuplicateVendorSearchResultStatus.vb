''' <summary>
''' Holds the same three outcomes and values as DuplicateSearchResultStatus but is a separate type,
''' so values must be cast between the two.
''' </summary>
Public Enum DuplicateVendorSearchResultStatus
    NotRun
    [Continue]
    OpenSelected
End Enum

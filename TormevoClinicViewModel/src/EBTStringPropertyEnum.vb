''' <summary>
''' Names ten string fields, from person names and address to bank details, numbered 0 to 9.
''' </summary>
Public Enum EBTStringPropertyEnum
    FirstName
    MiddleName
    LastName
    Email
    StreetAddress1
    StreetAddress2
    City
    BankName
    BankRoutingNumber
    BankAccountNumber

End Enum

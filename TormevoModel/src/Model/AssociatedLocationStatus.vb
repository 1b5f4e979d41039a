Namespace Tormevo.Model

    ''' <summary>
    ''' How many work locations a signing-in user is associated with, and whether the single one is
    ''' the default. The sign-in and password screens branch on it; the short names are the same
    ''' values under the names those screens use.
    ''' </summary>
    Public Enum AssociatedLocationStatus
        None = 0
        ONLY_ONE_ASSOCIATED_LOCATION_SET_AS_DEFAULT = 1
        ONLY_ONE_ASSOCIATED_LOCATION_NOT_SET_AS_DEFAULT = 2
        MULTIPLE_ASSOCIATED_LOCATIONS = 3
        NoLocationsAssociated = None
        ExactlyOne = ONLY_ONE_ASSOCIATED_LOCATION_SET_AS_DEFAULT
        SingleLocation = ONLY_ONE_ASSOCIATED_LOCATION_SET_AS_DEFAULT
        OneAssociatedLocation = ONLY_ONE_ASSOCIATED_LOCATION_SET_AS_DEFAULT
        MoreThanOne = MULTIPLE_ASSOCIATED_LOCATIONS
        MultipleLocations = MULTIPLE_ASSOCIATED_LOCATIONS
        MultipleAssociatedLocations = MULTIPLE_ASSOCIATED_LOCATIONS
    End Enum

End Namespace

Namespace Events
    Public Enum NavigationModes
        ''' <summary>
        ''' Navigation mode where focus is given to field(s) which  has invalid data.
        ''' </summary>
        InErrorFields = 1

        ''' <summary>
        ''' Navigation mode where focus goes to required fields.
        ''' </summary>
        RequiredFields = 2
        ''' <summary>
        ''' Normal takes 3 from the member before it; 0 matches no mode.
        ''' </summary>
        Normal
    End Enum
End Namespace

Namespace Tormevo.Model
    ''' <summary>
    ''' Gender values the view models compare against.
    ''' </summary>
    Public Enum Gender
        Female
        Male
    End Enum
End Namespace

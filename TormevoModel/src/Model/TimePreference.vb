Namespace Tormevo.Model
    ''' <summary>
    ''' Time Preference record, as the view models read it.
    ''' </summary>
    Public Class TimePreference
        Inherits ModelBase

        ''' <summary>The hours the preference stands for.</summary>
        Public Property TimeValue As TimeSlot
        Public Property Clinic As Clinic
        Public Property WicId As String
    End Class
End Namespace

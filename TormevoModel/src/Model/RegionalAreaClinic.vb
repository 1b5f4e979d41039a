Namespace Tormevo.Model
    ''' <summary>
    ''' Regional Area Clinic record, as the view models read it.
    ''' </summary>
    Public Class RegionalAreaClinic
        Inherits ModelBase

        Public Property RegionalAreaID As Integer
        Public Property EffectiveEndDate As Date?
        Public Property EffectiveStartDate As Date
        Public Property ClinicID As Integer
    End Class
End Namespace

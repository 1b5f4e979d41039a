Namespace Tormevo.Model
    ''' <summary>
    ''' Generic Staff Role record, as the view models read it.
    ''' </summary>
    Public Class GenericStaffRole
        Inherits ModelBase

        Public Property SequenceNumber As Integer
        Public Property AppRole As AppRole
        Public Property IsActive As Boolean
        Public Property Clinic As Clinic
    End Class
End Namespace

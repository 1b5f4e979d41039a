Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Training Event History record, as the view models read it.
    ''' </summary>
    Public Class VendorTrainingEventHistory
        Inherits ModelBase

        Public Property VendorID As Integer
        Public Property StaffEventID As Integer
        Public Property Registered As Boolean
        Public Property Attended As Boolean
    End Class
End Namespace

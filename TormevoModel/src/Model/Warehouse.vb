Namespace Tormevo.Model
    ''' <summary>
    ''' Warehouse record, as the view models read it.
    ''' </summary>
    Public Class Warehouse
        Inherits ModelBase

        Public Property LocalAgencyID As Integer?
        Public Property ClinicID As Integer?
        Public Property ProductInventories As List(Of ProductInventory)
        Public Property Name As String
    End Class
End Namespace

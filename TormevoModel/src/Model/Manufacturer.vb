Namespace Tormevo.Model
    ''' <summary>
    ''' Manufacturer record, as the view models read it.
    ''' </summary>
    Public Class Manufacturer
        Inherits ModelBase

        Public Property Address2 As String
        Public Property Address1 As String
        Public Property Name As String
        Public Property City As String
        ''' <summary>
        ''' A lookup object, not plain text like the other address parts.
        ''' </summary>
        Public Property State As Lookup.State
        Public Property Zip As String
        Public Property ctManufacturerTypeID As Integer
        ''' <summary>
        ''' Each call asks the vendor data service from DataServicesFactory afresh; nothing is kept
        ''' on the class, so the list reflects the store at the time of the call.
        ''' </summary>
        Public Shared Function GetAllManufacturers() As List(Of Manufacturer)
            Return DataServicesFactory.GetVendorDataService().GetAllManufacturers()
        End Function
    End Class
End Namespace

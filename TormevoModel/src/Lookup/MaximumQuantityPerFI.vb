Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Maximum quantity per food instrument lookup item.
    ''' </summary>
    Public Class MaximumQuantityPerFI
        Inherits LookupBase

        ''' <summary>The most one food instrument holds.</summary>
        Public Property MaximumQuantity As Decimal

        ''' <summary>Saves the maximum (new when ID is 0); a new one takes its ID.</summary>
        Public Sub SaveOrUpdate()
            ID = DataServicesFactory.GetFoodDataService().SaveMaximumQuantityPerFI(Me)
        End Sub

    End Class

End Namespace

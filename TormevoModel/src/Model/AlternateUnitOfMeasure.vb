Namespace Tormevo.Model

    ''' <summary>
    ''' Alternate unit of measure record, as the view models read it.
    ''' </summary>
    Public Class AlternateUnitOfMeasure
        Inherits ModelBase

        Public Property AlternateUnitOfMeasureDesc As String
        Public Property ConversionFactor As Decimal
        Public Property IsActive As Boolean
        Public Property ctUnitOfMeasureID As Integer


        Public Sub Save()
            ID = DataServicesFactory.GetFoodDataService().SaveAlternateUnitOfMeasure(Me)
        End Sub

    End Class

End Namespace

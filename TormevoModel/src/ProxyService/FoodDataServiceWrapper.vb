Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the food data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class FoodDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.IFoodDataService)
        Implements Model.IFoodDataService

        Public Sub New()
            MyBase.New("FoodService")
        End Sub

    End Class

End Namespace

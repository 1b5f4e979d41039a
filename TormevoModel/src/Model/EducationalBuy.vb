Namespace Tormevo.Model

    ''' <summary>
    ''' Educational buy record, as the view models read it.
    ''' </summary>
    Public Class EducationalBuy
        Inherits ModelBase

        Public Property VendorID As Integer
        Public Property MockParticipantID As Integer
        ''' <summary>The printed instrument of the buy (one per buy).</summary>
        Public Property EducationalBuyDetails As New List(Of EducationalBuyDetail)
        ''' <summary>The food lines on that instrument.</summary>
        Public Property EducationalBuyFoodInstrumentDetails As New List(Of EducationalBuyFoodInstrumentDetail)

        ''' <summary>Saves the buy with its details on the central server and returns it as saved.</summary>
        Public Shared Function InsertOrUpdateEducationalBuy(Buy As EducationalBuy) As EducationalBuy
            Return InsertOrUpdateEducationalBuy(1, Buy)
        End Function

        ''' <summary>Saves the buy with its details on that server (a disconnected clinic's own) and returns it as saved.</summary>
        Public Shared Function InsertOrUpdateEducationalBuy(ServerID As Integer, Buy As EducationalBuy) As EducationalBuy
            Return DataServicesFactory.GetVendorDataService().InsertOrUpdateEducationalBuy(ServerID, Buy)
        End Function

    End Class

    ''' <summary>The instrument printed for an educational buy.</summary>
    Public Class EducationalBuyDetail
        Inherits ModelBase

        Public Property EducationalBuyID As Integer
        Public Property ManualTemplateID As Integer
        Public Property FISerialNumber As Integer
        Public Property FirstUseDate As Date?
        Public Property LastUseDate As Date?
        Public Property ctEBTErrorCodeID As Integer?
        Public Property IsSuccessfullyCommunicated As Boolean
    End Class

    ''' <summary>A food line of an educational buy's instrument; cash value lines are in cents.</summary>
    Public Class EducationalBuyFoodInstrumentDetail
        Inherits ModelBase

        Public Property EducationalBuyID As Integer
        Public Property FoodSubcategoryID As Integer
        Public Property Quantity As Decimal
    End Class

End Namespace

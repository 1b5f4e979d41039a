Namespace Tormevo.Model

    ''' <summary>
    ''' EBT void: the benefits voided from a card, with their details and the dates of the benefit period.
    ''' </summary>
    Public Class EBTVoid
        Inherits ModelBase

        Public Property EBTVoidDetails As New List(Of EBTVoidDetail)
        Public Property FirstUseDate As Date
        Public Property PrintDate As Date

        Public Shared Function GetEBTVoidbyId(ID As Integer) As EBTVoid
            Return DataServicesFactory.GetFoodDataService().GetEBTVoidbyId(ID)
        End Function

    End Class

End Namespace

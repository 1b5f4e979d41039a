Namespace Tormevo.Model

    ''' <summary>
    ''' A message sent to the EBT system for a family (or a foster child), and how it fared. A failed
    ''' one stays in the failure log (FailureLogID) and can be sent again.
    ''' </summary>
    Public Class EBTActivityHistory
        Inherits ModelBase

        Public Property DateTime As Date
        ''' <summary>The EBT error code of the first failure; Nothing when it never failed.</summary>
        Public Property ErrorCode As String
        Public Property FailureLogID As Integer
        Public Property FamilyID As Integer
        Public Property IndividualID As Integer?
        Public Property messageTypeID As Integer
        Public Property Result As Boolean

        Public Shared Function GetAllEBTActivityHistory(FamilyID As Integer) As List(Of EBTActivityHistory)
            Return DataServicesFactory.GetFoodDataService().GetEBTActivityHistory(FamilyID, Nothing)
        End Function

        Public Shared Function GetFosterChildEBTActivityHistory(IndividualID As Integer) As List(Of EBTActivityHistory)
            Return DataServicesFactory.GetFoodDataService().GetEBTActivityHistory(Nothing, IndividualID)
        End Function

        ''' <summary>
        ''' Sends the failed message again; the EBT system's response code ("0000" when accepted),
        ''' or Nothing when no reply came.
        ''' </summary>
        Public Shared Function ReprocessEBTFailures(FailureLogID As Integer, MessageTypeID As Integer) As String
            Return DataServicesFactory.GetFoodDataService().ReprocessEBTFailure(FailureLogID, MessageTypeID)
        End Function

    End Class

End Namespace

Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast component wait list record, as the view models read it.
    ''' </summary>
    Public Class ForecastComponentWaitList
        Inherits ModelBase

        Public Property Name As String
        Public Property ctForecastComponentTypeID As Integer
        Public Property WaitListCriteriaID As Integer
        Public Property ForecastComponentID As Integer

        Public Shared Function GetAllWaitListForecastComponents() As List(Of ForecastComponentWaitList)
            Return DataServicesFactory.GetFinanceDataService().GetAllWaitListForecastComponents()
        End Function

        ''' <summary>Saves the wait list component; a new one takes its ID.</summary>
        Public Sub Save()
            ID = DataServicesFactory.GetFinanceDataService().SaveForecastComponentWaitList(Me)
        End Sub

        ''' <summary>Deletes the component; False when there was none.</summary>
        Public Shared Function DeleteWaitlistForecastComponentbyId(ID As Integer) As Boolean
            Return DataServicesFactory.GetFinanceDataService().DeleteForecastComponentWaitList(ID)
        End Function
    End Class

End Namespace

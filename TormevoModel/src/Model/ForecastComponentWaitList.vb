Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast component wait list record, as the view models read it.
    ''' </summary>
    Public Class ForecastComponentWaitList
        Inherits ForecastComponentBaseClass

        Public Property ctForecastComponentTypeID As Integer
        Public Property WaitListCriteriaID As Integer

        Public Shared Function GetAllWaitListForecastComponents() As List(Of ForecastComponentWaitList)
            Return DataServicesFactory.GetFinanceDataService().GetAllWaitListForecastComponents()
        End Function

        ''' <summary>Saves the wait list component with its ForecastComponent; a new one takes its IDs.</summary>
        Public Sub Save()
            Dim Saved = DataServicesFactory.GetFinanceDataService().SaveForecastComponentWaitList(Me)
            ID = Saved.ID
            ForecastComponentID = Saved.ForecastComponentID
            ForecastComponent = Saved.ForecastComponent
        End Sub

        ''' <summary>Deletes the component; False when there was none.</summary>
        Public Shared Function DeleteWaitlistForecastComponentbyId(ID As Integer) As Boolean
            Return DataServicesFactory.GetFinanceDataService().DeleteForecastComponentWaitList(ID)
        End Function
    End Class

End Namespace

''' <summary>
''' The screen that builds a forecast model from its components; the component screens return
''' here with a fresh instance for the same model ID.
''' </summary>
Public Class BuildForecastModel
    Inherits ViewModelBase

    Public Sub New(Model As Tormevo.Model.ForecastModel)
        ForecastModel = Model
    End Sub

    ''' <summary>Reloads the state agency's forecast model with that ID.</summary>
    Public Sub New(ForecastModelID As Integer)
        Me.New(Tormevo.Model.ForecastModel.GetAllForecastModels(Tormevo.Model.AppUser.SelectedStateAgency.ID).FirstOrDefault(Function(_M) _M.ID = ForecastModelID))
    End Sub

    Public Property ForecastModel As Tormevo.Model.ForecastModel

End Class

Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events

''' <summary>
''' Screen that edits one food package of a food basket (its forecast food prescription): the share
''' of participants on the package and its adjusted price. Save keeps them and goes back to the
''' basket; Cancel goes back without saving.
''' </summary>
Public Class EditDefaultFoodPackages
    Inherits ViewModelBase

    Private ReadOnly m_ForecastComponentFoodPrescription As ForecastComponentFoodPrescription

    Public Sub New(ForecastComponentFoodPrescription As ForecastComponentFoodPrescription)
        MyBase.New()
        m_ForecastComponentFoodPrescription = ForecastComponentFoodPrescription
    End Sub

    Public ReadOnly Property ForecastComponentFoodPrescription As ForecastComponentFoodPrescription
        Get
            Return m_ForecastComponentFoodPrescription
        End Get
    End Property

    Public ReadOnly Property FoodClassificationName As String
        Get
            Return m_ForecastComponentFoodPrescription.FoodClassificationName
        End Get
    End Property

    Public ReadOnly Property CurrentPrice As Decimal
        Get
            Return m_ForecastComponentFoodPrescription.CurrentPrice
        End Get
    End Property

    Public Property AdjustedPrice As Decimal
        Get
            Return m_ForecastComponentFoodPrescription.AdjustedPrice
        End Get
        Set(value As Decimal)
            m_ForecastComponentFoodPrescription.AdjustedPrice = value
            PageIsDirty = True
            RaisePropertyChanged("AdjustedPrice")
        End Set
    End Property

    Public Property ParticipationPercent As Decimal
        Get
            Return m_ForecastComponentFoodPrescription.ParticipationPercent
        End Get
        Set(value As Decimal)
            m_ForecastComponentFoodPrescription.ParticipationPercent = value
            PageIsDirty = True
            ClearValidationErrors("ParticipationPercent")
            If value < 0 OrElse value > 100 Then AddValidationError("ParticipationPercent", "The participation percent must be from 0 to 100.")
            RaisePropertyChanged("ParticipationPercent")
        End Set
    End Property

    Public ReadOnly Property SaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf Save, Function() IsValid)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf Cancel)
        End Get
    End Property

    ''' <summary>Saves the package with the basket's other packages left as they are, then goes back.</summary>
    Private Sub Save()
        If Not IsValid Then Return
        Model.ForecastComponentFoodPrescription.SaveList(New List(Of ForecastComponentFoodPrescription) From {m_ForecastComponentFoodPrescription})
        PageIsDirty = False
        Cancel()
    End Sub

    Private Sub Cancel()
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

End Class

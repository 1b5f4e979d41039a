''' <summary>
''' Popup that confirms voiding farmers market food instruments.
''' </summary>
Public Class ConfirmVoidFarmersMarketFI
    Inherits ViewModelBase

    ''' <summary>
    ''' Holds the collection handed to the second constructor and is never reassigned afterwards, so
    ''' it stays Nothing when the parameterless constructor is used.
    ''' </summary>
    Private m_FarmersMarketFoodInstruments As ObjectModel.ObservableCollection(Of FarmersMarketFoodInstrumentsVM)

    Public Sub New()
    End Sub

    ''' <summary>Asks to confirm voiding these farmers market food instruments.</summary>
    Public Sub New(ByVal FarmersMarketFoodInstruments As ObjectModel.ObservableCollection(Of FarmersMarketFoodInstrumentsVM))
        ' Only the reference is stored, so items the caller adds to or removes from this
        ' collection afterwards show through FarmersMarketFoodInstruments.
        m_FarmersMarketFoodInstruments = FarmersMarketFoodInstruments
    End Sub

    ''' <summary>The farmers market food instruments to void.</summary>
    Public ReadOnly Property FarmersMarketFoodInstruments As ObjectModel.ObservableCollection(Of FarmersMarketFoodInstrumentsVM)
        Get
            Return m_FarmersMarketFoodInstruments
        End Get
    End Property

    Private m_ConfirmationMessage As String
    ''' <summary>
    ''' This class never sets the message itself; it is empty until the caller assigns it.
    ''' </summary>
    Public Property ConfirmationMessage As String
        Get
            Return m_ConfirmationMessage
        End Get
        Set(value As String)
            m_ConfirmationMessage = value
            RaisePropertyChanged("ConfirmationMessage")
        End Set
    End Property

    Private m_IsPopupResultValid As Boolean
    ''' <summary>
    ''' Nothing in this class sets this flag, so it stays False unless the caller or the view sets
    ''' it.
    ''' </summary>
    Public Property IsPopupResultValid As Boolean
        Get
            Return m_IsPopupResultValid
        End Get
        Set(value As Boolean)
            m_IsPopupResultValid = value
            RaisePropertyChanged("IsPopupResultValid")
        End Set
    End Property

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
End Class

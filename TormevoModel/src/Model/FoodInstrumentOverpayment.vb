Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument overpayment record, as the view models read it.
    ''' </summary>
    Public Class FoodInstrumentOverpayment
        Inherits ModelBase
        Implements ComponentModel.INotifyPropertyChanged

        Public Property AmountOverPS As Decimal?
        Public Property CommunicationSent As String
        Public Property EmailSent As String
        Private m_IsSelected As Boolean
        ''' <summary>Ticked to be sent; a change is told to PropertyChanged listeners.</summary>
        Public Property IsSelected As Boolean
            Get
                Return m_IsSelected
            End Get
            Set(value As Boolean)
                If m_IsSelected = value Then Return
                m_IsSelected = value
                RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs("IsSelected"))
            End Set
        End Property
        Public Property PaidDate As Date?
        Public Property PresentmentAmount As Decimal?


        ''' <summary>The food instrument overpaid.</summary>
        Public Property FoodInstrumentID As Integer
        ''' <summary>The serial number of the food instrument overpaid.</summary>
        Public Property SerialNumber As Integer

        Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>The food instrument overpaid; Nothing when there is none.</summary>
        Public Function GetFoodInstrument() As FoodInstrument
            Return DataServicesFactory.GetVendorDataservice().GetOverpaidFoodInstrument(FoodInstrumentID)
        End Function
    End Class

End Namespace

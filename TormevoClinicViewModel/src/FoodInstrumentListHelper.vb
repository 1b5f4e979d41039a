' Wraps one food instrument search result as a selectable list row for settling rejected
' instruments. The constructor loads the instrument's rejection record by ID, then sets a default
' override amount from the rounded presentment and paid amounts. The rejection code and
' description are looked up from the configured rejection reasons using that record's reason ID.
' Changing the selection or the override amount raises a custom event first, then the binding
' notification.
Imports Tormevo.Model

Public Class FoodInstrumentListHelper
    Inherits ViewModelBase

    Private m_OverrideAmount As Decimal
    Private m_SerialNr As Decimal

    Private m_FoodInstrument As FoodInstrumentsSearchHelperVM
    Private m_IsSelected As Boolean
    ''' <summary>
    ''' Loaded once in the constructor and never refreshed; when it is Nothing, RejectionCode and
    ''' RejectionDesc both return Nothing.
    ''' </summary>
    Private m_FIRejection As FoodInstrumentRejection

    Public Event OnSelectionChanged()
    Public Event OnOverrideAmountUpdated()
#Region "Constructor"

    Public Sub New(_foodInstrument As FoodInstrumentsSearchHelperVM)
        m_FoodInstrument = _foodInstrument
        m_FIRejection = FoodInstrumentRejection.GetFoodInstrumentRejectionByFoodInstrumentID(m_FoodInstrument.FoodInstrumentID)

        ' Initialize reads PresentmentAmount and PaidAmount through m_FoodInstrument, so it must
        ' run after that field is assigned.
        Initialize()
    End Sub


    ''' <summary>
    ''' The default override is the unpaid remainder: presentment 25.456 rounds to 25.46 and paid 10
    ''' gives 10.00, so the override starts at 15.46. A missing amount counts as 0.
    ''' </summary>
    Private Sub Initialize()
        ' Set Default OverrideAmount 
        m_OverrideAmount = PresentmentAmount - PaidAmount

        HelpLink = Help.Settlement_of_Rejected_Food_Instruments
    End Sub

#End Region


    Public ReadOnly Property FoodInstrument As FoodInstrumentsSearchHelperVM
        Get
            Return m_FoodInstrument
        End Get
    End Property


    Public ReadOnly Property FoodInstrumentID As Integer
        Get
            Return m_FoodInstrument.FoodInstrumentID
        End Get
    End Property

    Public ReadOnly Property VendorID As Integer?
        Get
            Return m_FoodInstrument.VendorID
        End Get
    End Property

    Public Property [IsSelected] As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(value As Boolean)
            m_IsSelected = value
            ' The custom event fires after the new value is stored, so handlers reading IsSelected
            ' see the updated state.
            RaiseEvent OnSelectionChanged()
            RaisePropertyChanged("IsSelected")
        End Set
    End Property


    Public ReadOnly Property [RejectionCode] As String
        Get
            If m_FIRejection IsNot Nothing Then
                ' FirstOrDefault returns Nothing when no configured reason has a matching ID, so a
                ' rejection with an unknown reason shows no code.
                Return (From _I In Configuration.Current.FIRejectedReasons Where _I.ID = m_FIRejection.lkFIRejectedReasonID Select _I.Code).FirstOrDefault
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property [RejectionDesc] As String
        Get
            If m_FIRejection IsNot Nothing Then
                Return (From _I In Configuration.Current.FIRejectedReasons Where _I.ID = m_FIRejection.lkFIRejectedReasonID Select _I.Name).FirstOrDefault
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property [SerialNr] As Decimal
        Get
            If m_FoodInstrument IsNot Nothing Then
                Return m_FoodInstrument.SerialNumber
            Else
            End If
        End Get
    End Property

    Public ReadOnly Property [PaidAmount] As Decimal?
        Get
            If m_FoodInstrument IsNot Nothing And m_FoodInstrument.PaidAmount IsNot Nothing Then
                ' Rounded to two decimals. A missing paid amount becomes 0 rather than Nothing, so
                ' the subtraction in Initialize always has two values.
                Return Math.Round(m_FoodInstrument.PaidAmount.Value, 2)
            Else
                Return New Decimal?(0)
            End If
        End Get
    End Property

    Public ReadOnly Property [PresentmentAmount] As Decimal?
        Get
            If m_FoodInstrument IsNot Nothing And m_FoodInstrument.PresentmentAmount IsNot Nothing Then
                Return Math.Round(m_FoodInstrument.PresentmentAmount.Value, 2)
            Else
                Return New Decimal?(0)
            End If
        End Get
    End Property

    Public Property [OverrideAmount] As Decimal
        Get
            Return m_OverrideAmount
        End Get
        Set(value As Decimal)
            m_OverrideAmount = value
            ' Raised only through this setter. The default set in Initialize writes the field
            ' directly and does not fire this event.
            RaiseEvent OnOverrideAmountUpdated()
            RaisePropertyChanged("OverrideAmount")
        End Set
    End Property


End Class

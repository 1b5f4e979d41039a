' Presents either a WIC food instrument or a farmers market food instrument as one row for voiding
' and reprinting. The IsFarmersMarket flag decides which of the two the serial number, usage dates
' and issue date are read from. Set the flag and assign the matching instrument before reading any
' of these properties, because each getter dereferences only the chosen field and an unassigned
' one throws. Setting IsVoided notifies bindings and then raises VoidFoodInstrumentsSelected so a
' listener can react.
Imports Microsoft.Practices.Composite.Events
Imports Tormevo.Model
Imports Tormevo.Framework
Imports Tormevo.Framework.ViewModels
Imports Tormevo.Framework.UnitOfWork
Public Class WICFIorFarmersMarketFItoVoidandReprint
    Inherits ViewModelBase
#Region "Private Variables"

    Private m_FoodInstrument As FoodInstrument
    Private m_FarmersmarketFoodInstrumentVM As FarmersMarketFoodInstrument
    Private m_IsVoided As Boolean
    ''' <summary>
    ''' Picks which instrument field the read-only properties read. It defaults to False, so the WIC
    ''' instrument is used unless this is set.
    ''' </summary>
    Private m_IsFarmersMarket As Boolean

#End Region

#Region "Events"
    ''' <summary>
    ''' Raised after every IsVoided assignment and carries no data, so handlers must read IsVoided
    ''' themselves.
    ''' </summary>
    Public Event VoidFoodInstrumentsSelected()

#End Region

#Region "Properties"
    ''' <summary>
    ''' Write-only because only the getters here consult it. Set it before the row is bound so the
    ''' derived values come from the right instrument.
    ''' </summary>
    Public WriteOnly Property IsFarmersMarket As Boolean
        Set(value As Boolean)
            m_IsFarmersMarket = value
        End Set
    End Property
    Public Property FoodInstrumentVM As FoodInstrument
        Get
            Return m_FoodInstrument
        End Get
        Set(value As FoodInstrument)
            m_FoodInstrument = value
        End Set
    End Property

    Public Property FarmersmarketFoodInstrumentVM As FarmersMarketFoodInstrument
        Get
            Return m_FarmersmarketFoodInstrumentVM
        End Get
        Set(value As FarmersMarketFoodInstrument)
            m_FarmersmarketFoodInstrumentVM = value
        End Set
    End Property

    Public ReadOnly Property SerialNumber As Decimal
        Get
            Select Case m_IsFarmersMarket
                Case False
                    Return m_FoodInstrument.SerialNumber
                Case True
                    Return m_FarmersmarketFoodInstrumentVM.SerialNumber
            End Select
        End Get

    End Property

    ''' <summary>
    ''' A missing first-use date comes back as DateTime.MinValue rather than Nothing, so callers
    ''' must treat MinValue as meaning no date. ToDate follows the same rule.
    ''' </summary>
    Public ReadOnly Property FromDate As DateTime
        Get
            Select Case m_IsFarmersMarket
                Case False
                    If m_FoodInstrument.FirstUseDate.HasValue Then
                        Return m_FoodInstrument.FirstUseDate.Value
                    Else
                        Return DateTime.MinValue
                    End If
                Case True
                    If m_FarmersmarketFoodInstrumentVM.FirstUseDate.HasValue Then
                        Return m_FarmersmarketFoodInstrumentVM.FirstUseDate.Value
                    Else
                        Return DateTime.MinValue
                    End If
            End Select
        End Get

    End Property

    Public ReadOnly Property ToDate As DateTime
        Get
            Select Case m_IsFarmersMarket
                Case False
                    If m_FoodInstrument.LastUseDate.HasValue Then
                        Return m_FoodInstrument.LastUseDate.Value
                    Else
                        Return DateTime.MinValue
                    End If
                Case True
                    If m_FarmersmarketFoodInstrumentVM.LastUseDate.HasValue Then
                        Return m_FarmersmarketFoodInstrumentVM.LastUseDate.Value
                    Else
                        Return DateTime.MinValue
                    End If
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Unlike FromDate and ToDate, the nullable value is passed through unchanged, so an instrument
    ''' with no issue date yields Nothing.
    ''' </summary>
    Public ReadOnly Property IssuedDate As Nullable(Of DateTime)
        Get
            Select Case m_IsFarmersMarket
                Case False
                    Return m_FoodInstrument.IssuedDate
                Case True
                    Return m_FarmersmarketFoodInstrumentVM.IssuedDate
            End Select
        End Get

    End Property

    Public Property IsVoided As Boolean
        Get
            Return m_IsVoided
        End Get
        Set(value As Boolean)
            m_IsVoided = value
            ' The field is already updated, so both the binding notification and the event handler
            ' see the new value. Both fire even when the assigned value equals the old one.
            RaisePropertyChanged("IsVoided")
            RaiseEvent VoidFoodInstrumentsSelected()
        End Set
    End Property

#End Region


End Class

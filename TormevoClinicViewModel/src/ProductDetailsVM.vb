' Holds one product row's pricing and rebate inputs for data binding. Only properties with
' explicit setters raise PropertyChanged; auto-properties change silently. SubtotalRebate is
' derived, so the setters of both of its inputs also announce it.
Imports System.ComponentModel
Imports Tormevo.Model

Public Class ProductDetailsVM : Implements INotifyPropertyChanged
#Region "Properties"
    Public Property ID As Integer
    Public Property Category As String
    Public Property SubCategoryDescription As String
    Public Property SubCategoryID As Integer
    Public Property UOM As String


    Public Property PackageSize As Decimal?

    Public Property UPCID As Integer
    Public Property UPCDescription As String

    Private m_WholesalePrice As Decimal?
    Public Property WholesalePrice As decimal?
        Get
            Return m_WholesalePrice
        End Get
        Set(value As decimal?)
            ' A zero price is stored as Nothing, so assigning 0.00 reads back as an empty price;
            ' nonzero values, including negatives, are kept.
            If value.HasValue AndAlso value.Value = 0 Then value = Nothing
            m_WholesalePrice = value
            RaisePropertyChanged("WholesalePrice")
        End Set
    End Property

    Private m_RebateAmount As Decimal
    Public Property RebateAmount As Decimal
        Get
            Return m_RebateAmount
        End Get
        Set(value As Decimal)
            m_RebateAmount = value
            RaisePropertyChanged("RebateAmount")
            ' SubtotalRebate has no setter, so changes to its inputs must raise its notification
            ' for bound totals to refresh.
            RaisePropertyChanged("SubtotalRebate")
        End Set
    End Property

    Private m_Cans As Decimal
    Public Property Cans As Decimal
        Get
            Return m_Cans
        End Get
        Set(value As Decimal)
            m_Cans = value
            RaisePropertyChanged("Cans")
            RaisePropertyChanged("SubtotalRebate")
        End Set
    End Property

    Private m_EffectiveStartDate As Date
    Public Property EffectiveStartDate As Date
        Get
            Return m_EffectiveStartDate
        End Get
        Set(value As Date)
            m_EffectiveStartDate = value
            RaisePropertyChanged("EffectiveStartDate")
        End Set
    End Property

    Public ReadOnly Property RebateCalculations As List(Of Algorithm)
        Get
            ' The lookup runs on every read; nothing is cached in this class.
            Return Algorithm.GetAlgorithmsByAlgorithmDomainID(Model.Lookup.AlgorithmDomain.Domain.FORECAST_COMPONENT_REBATE)
        End Get
    End Property

    Private m_SelectedRebateCalculation As Algorithm
    Public Property SelectedRebateCalculation As Algorithm
        Get
            Return m_SelectedRebateCalculation
        End Get
        Set(value As Algorithm)
            m_SelectedRebateCalculation = value
            RaisePropertyChanged("SelectedRebateCalculation")
        End Set
    End Property

    Public ReadOnly Property SubtotalRebate As Decimal
        Get
            ' Plain decimal product with no rounding: a RebateAmount of 0.25 and Cans of 120 give
            ' 30.00.
            Return RebateAmount * Cans
        End Get
    End Property

#End Region


    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub RaisePropertyChanged(propertyName As String)
        ' RaiseEvent does nothing when no handler is attached, so setters work before any binding
        ' exists.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
End Class

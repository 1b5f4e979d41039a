' Holds one family's food instruments and farmers market instruments, exposes their counts, and
' carries a voiding flag whose setter notifies bindings and then raises an event so listeners can
' react when the void selection changes.
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class DelayedSignatureHelperClass
    Inherits ViewModelBase

    Public Property FamilyId As Integer
    Public Property FamilyWicId As String
    Public Property Name As String
    Public Property PrintedDate As Date?
    Protected Friend Property Instruments As IEnumerable(Of FoodInstrument)
    Protected Friend Property FarmersMarketInstruments As IEnumerable(Of FarmersMarketFoodInstrument)
    ''' <summary>
    ''' Instruments must be assigned before this is read, since Count is taken directly on it.
    ''' </summary>
    Public ReadOnly Property InstrumentsCount As Integer
        Get
            Return Instruments.Count
        End Get
    End Property
    ''' <summary>
    ''' FarmersMarketInstruments likewise must be assigned before this is read.
    ''' </summary>
    Public ReadOnly Property FarmersMarketInstrumentsCount As Integer
        Get
            Return FarmersMarketInstruments.Count
        End Get
    End Property
    Protected Friend Event VoidFoodInstrumentsListChanged()
    Private m_ShouldbeVoided As Boolean
    Public Property ShouldbeVoided As Boolean
        Get
            Return m_ShouldbeVoided
        End Get
        Set(ByVal value As Boolean)
            ' Both notifications fire on every set, even when the value is unchanged, with the
            ' binding notice coming before the list event.
            m_ShouldbeVoided = value
            RaisePropertyChanged(NameOf(ShouldbeVoided))
            RaiseEvent VoidFoodInstrumentsListChanged()
        End Set
    End Property


End Class

''' <summary>
''' Wraps a model item of type T and exposes its ID and LastModifiedBy through it, raising change
''' notifications on writes. The constructor assigns the item through the overridable ReferanceItem
''' property, so derived classes hook setup into InitializeNavigationProperties.
''' </summary>
Public MustInherit Class ReferanceItemBase(Of T As Model.ModelBase)
    Inherits NotifyPropertyChangedBase

    Protected m_ReferanceItem As T


    Public Sub New(ByVal _ReferanceItem As T)

        ReferanceItem = _ReferanceItem
    End Sub

    ''' <summary>
    ''' Setting a non-null item runs InitializeNavigationProperties. Because the constructor sets
    ''' it, overrides run before the derived constructor body and field initializers.
    ''' </summary>
    Public Overridable Property ReferanceItem As T
        Get
            Return m_ReferanceItem
        End Get
        Set(ByVal value As T)
            m_ReferanceItem = value
            If value IsNot Nothing Then
                InitializeNavigationProperties()
            End If
            RaisePropertyChanged()
        End Set
    End Property

    Public Overridable Property ID As Integer
        Get
            ' ID and LastModifiedBy both read through ReferanceItem, so they throw a
            ' NullReferenceException if the item is Nothing, which the constructor accepts.
            Return ReferanceItem.ID
        End Get
        Set(ByVal value As Integer)
            ReferanceItem.ID = value
            RaisePropertyChanged("ID")
        End Set
    End Property

    Public Overridable ReadOnly Property LastModifiedBy() As String
        Get
            Return ReferanceItem.LastModifiedBy
        End Get
    End Property

    ''' <summary>
    ''' Empty by default. It runs again on every non-null assignment, so overrides must tolerate
    ''' repeated calls.
    ''' </summary>
    Public Overridable Sub InitializeNavigationProperties()

    End Sub

End Class

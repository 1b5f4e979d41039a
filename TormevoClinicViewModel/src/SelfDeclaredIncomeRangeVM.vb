' Wraps a SelfDeclaredIncomeRange model for data binding: getters read through to the wrapped
' model, setters write to it and raise change notifications, and equality is by ID.
Imports Tormevo.Model

Public Class SelfDeclaredIncomeRangeVM
    Inherits ViewModelBase

    Private m_SelfDeclaredIncomeRange As SelfDeclaredIncomeRange

    Public Sub New()

    End Sub

    Public Property SelfDeclaredIncomeRange As SelfDeclaredIncomeRange
        Get
            Return m_SelfDeclaredIncomeRange
        End Get
        Set(value As SelfDeclaredIncomeRange)
            m_SelfDeclaredIncomeRange = value
            RaisePropertyChanged("SelfDeclaredIncomeRange")
        End Set
    End Property

    Public Property ID As Integer
        Get
            ' Reads 0 while no model is assigned, but the setters have no such guard, so assign
            ' SelfDeclaredIncomeRange before setting ID or either income.
            Return If(m_SelfDeclaredIncomeRange Is Nothing, 0, m_SelfDeclaredIncomeRange.ID)
        End Get
        Set(value As Integer)
            m_SelfDeclaredIncomeRange.ID = value
            RaisePropertyChanged("ID")
        End Set
    End Property

    Public Property MinIncome As Decimal
        Get
            Return If(m_SelfDeclaredIncomeRange Is Nothing, 0D, m_SelfDeclaredIncomeRange.MinIncome)
        End Get
        Set(value As Decimal)
            m_SelfDeclaredIncomeRange.MinIncome = value
            ' Also notifies RangeText, which is computed from both bounds.
            RaisePropertyChanged("MinIncome", "RangeText")
        End Set
    End Property

    Public Property MaxIncome As Decimal
        Get
            Return If(m_SelfDeclaredIncomeRange Is Nothing, 0D, m_SelfDeclaredIncomeRange.MaxIncome)
        End Get
        Set(value As Decimal)
            m_SelfDeclaredIncomeRange.MaxIncome = value
            RaisePropertyChanged("MaxIncome", "RangeText")
        End Set
    End Property

    Public ReadOnly Property RangeText As String
        Get
            ' N2 gives two decimals with group separators, e.g. 1500 and 3000 show as "1,500.00 -
            ' 3,000.00" in a comma-grouping culture.
            Return MinIncome.ToString("N2") & " - " & MaxIncome.ToString("N2")
        End Get
    End Property

    Public Overrides Function Equals(obj As Object) As Boolean
        ' Two wrappers with no model both report ID 0 and so compare equal.
        If obj Is Nothing OrElse TypeOf obj Is SelfDeclaredIncomeRangeVM = False Then Return False
        Dim staff = DirectCast(obj, SelfDeclaredIncomeRangeVM)
        Return staff.ID = ID
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Hashes ID alone to agree with Equals.
        Return ID.GetHashCode()
    End Function

End Class

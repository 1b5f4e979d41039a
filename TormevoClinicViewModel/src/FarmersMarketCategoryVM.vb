Imports Tormevo.Model

''' <summary>
''' Exposes one farmers-market eligibility category to the view, pairing its coupon check count with
''' its maximum benefit. The constructor derives the check count once from the model's benefit and
''' the coupon denomination. ChangeCouponDenomination then works the other way, keeping the count
''' and rewriting the benefit. The benefit is read from and written to the wrapped model directly,
''' while the WIC and age categories are held in this object's own fields from construction on.
''' </summary>
Public Class FarmersMarketCategoryVM
    Inherits ViewModelBase

    ''' <summary>
    ''' Only the constructor and the NumberOfChecks setter assign this, so a denomination change
    ''' leaves the count as it was.
    ''' </summary>
    Private m_NumberOfChecks As Integer
    Private m_WICCCategory As Lookup.WICCategory
    Private m_FarmersMarketAgeCategory As Model.Lookup.FarmersMarketAgeCategory
    Private m_FarmersMarketCategory As FarmersMarketCategoryEligibility
    Private m_MaximumBenefit As Decimal?
    Public Sub New(ByVal farmersMarketCategory As FarmersMarketCategoryEligibility,
                   ByVal CouponDenomination As Decimal)
        m_FarmersMarketCategory = farmersMarketCategory
        m_WICCCategory = farmersMarketCategory.WICCategory
        m_FarmersMarketAgeCategory = farmersMarketCategory.FarmersMarketAgeCategory

        ' A zero denomination yields zero checks instead of a division by zero.
        If CouponDenomination = 0 Then
            m_NumberOfChecks = 0
        Else
            ' Default Math.Round rounds halves to even: benefit 30 at denomination 4 gives 7.5, so
            ' 8 checks; 25 at 10 gives 2.5, so 2.
            m_NumberOfChecks = Convert.ToInt32(Math.Round(farmersMarketCategory.MaximumBenefit / CouponDenomination, 0))
        End If
    End Sub

    Public Sub ChangeCouponDenomination(ByVal Denomination As Decimal)
        ' The benefit is rebuilt from the check count, e.g. 8 checks at 5 gives 40.
        Me.MaximumBenefit = m_NumberOfChecks * Denomination
    End Sub

    Public Property NumberOfChecks As Integer
        Get
            Return m_NumberOfChecks
        End Get
        Set(value As Integer)
            ' Marked dirty before publishing, so subscribers already see the page as changed.
            PageIsDirty = True
            m_NumberOfChecks = value
            'Publish the Event
            EventAggregatorservice.EventService.GetEvent(Of FarmersMarketSeasonEligibility).Publish(Me)
            RaisePropertyChanged("NumberOfChecks")
            RaisePropertyChanged("MaximumBenefit")
        End Set
    End Property

    Public Property MaximumBenefit As Decimal?
        Get
            ' Reads the model directly, so a change through the model shows here.
            Return m_FarmersMarketCategory.MaximumBenefit
        End Get
        Set(value As Decimal?)
            ' Needs a value; Nothing throws.
            m_FarmersMarketCategory.MaximumBenefit = value.Value
            RaisePropertyChanged("MaximumBenefit")
        End Set
    End Property

    Public Property WICCategory As Lookup.WICCategory
        Get
            Return m_WICCCategory
        End Get
        Set(value As Lookup.WICCategory)
            ' Replaces only this object's copy; the wrapped model's category is not changed.
            m_WICCCategory = value
        End Set
    End Property

    Public Property FarmersMarketAgeCategory As Model.Lookup.FarmersMarketAgeCategory
        Get
            Return m_FarmersMarketAgeCategory
        End Get
        Set(value As Model.Lookup.FarmersMarketAgeCategory)
            m_FarmersMarketAgeCategory = value
        End Set
    End Property
End Class

' Wraps one FoodSubcategoryPricingTier for binding. Properties pass straight through to the model,
' and the text setters trim input and turn Nothing into an empty string. The wrapped model can be
' replaced through PricingTierModel. No property here raises a change notification.
Imports Tormevo.Model
Public Class FoodSubcategoryPricingTierVM
    Inherits ViewModelBase

#Region "Constructors"
    Public Sub New(Model As FoodSubcategoryPricingTier)
        m_PricingTierModel = Model
    End Sub
#End Region

#Region "Properties"
    Public Property PricingTierModel() As FoodSubcategoryPricingTier
        Get
            Return m_PricingTierModel
        End Get
        Set(ByVal value As FoodSubcategoryPricingTier)
            ' Swapping the model raises nothing, so views bound to the other properties keep
            ' showing the old values until refreshed.
            m_PricingTierModel = value
        End Set
    End Property
    Private m_PricingTierModel As FoodSubcategoryPricingTier

    Public ReadOnly Property ID() As Integer?
        Get
            ' Only ID tolerates a missing model and returns Nothing. The other getters dereference
            ' the model and throw NullReferenceException.
            Return m_PricingTierModel?.ID
        End Get
    End Property

    Public Property FoodSubcategoryID() As Integer
        Get
            Return m_PricingTierModel.FoodSubcategoryID
        End Get
        Set(ByVal value As Integer)
            m_PricingTierModel.FoodSubcategoryID = value
        End Set
    End Property

    Public Property TierName() As String
        Get
            Return m_PricingTierModel.TierName
        End Get
        Set(ByVal value As String)
            ' Normalises input: "  Tier A " is stored as "Tier A", and Nothing is stored as "".
            m_PricingTierModel.TierName = If(value Is Nothing, String.Empty, value.Trim)
        End Set
    End Property

    Public Property Description() As String
        Get
            Return m_PricingTierModel.Description
        End Get
        Set(ByVal value As String)
            m_PricingTierModel.Description = If(value Is Nothing, String.Empty, value.Trim)
        End Set
    End Property

    Public ReadOnly Property IsDefault() As Boolean
        Get
            ' Read-only here, so the default tier cannot be changed through this wrapper.
            Return m_PricingTierModel.IsDefault
        End Get
    End Property

    Public Property DisplayOrder() As Integer
        Get
            Return m_PricingTierModel.DisplayOrder
        End Get
        Set(ByVal value As Integer)
            m_PricingTierModel.DisplayOrder = value
        End Set
    End Property

#End Region

End Class

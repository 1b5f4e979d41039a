' Wraps a food category model for binding, exposing its ID, description and display order as
' read-only values. The wrapped model is also exposed as is.
Imports Tormevo.Framework.MVVM
Imports Tormevo.Model

Public Class FoodCategoryVM
    Inherits ViewModelBase

#Region "Member Variables"
    Private m_FoodCategoryModel As FoodCategory
#End Region

#Region "Interface"

    Public ReadOnly Property FoodCategoryModel As FoodCategory
        Get
            Return m_FoodCategoryModel
        End Get
    End Property

    Public ReadOnly Property ID As Integer
        Get
            Return m_FoodCategoryModel.ID
        End Get
    End Property
    Public ReadOnly Property Description As String
        Get
            Return m_FoodCategoryModel.Description
        End Get
    End Property

    ''' <summary>
    ''' Reads .Value, so a category whose display order is Nothing makes this getter throw.
    ''' </summary>
    Public ReadOnly Property DisplayOrder As Integer
        Get
            Return m_FoodCategoryModel.DisplayOrder.Value
        End Get
    End Property

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Rejecting Nothing here lets every getter dereference the model without checks.
    ''' </summary>
    Public Sub New(foodCategoryObj As FoodCategory)
        If (foodCategoryObj Is Nothing) Then
            Throw New ArgumentNullException("foodCategoryObj")
        End If
        m_FoodCategoryModel = foodCategoryObj
    End Sub
#End Region

End Class

' Presents one food's quantities and classification for display and editing. It works on the
' object returned by Food.Clone, not on the argument. Quantity setters write into that object and
' set PageIsDirty, and the Food property hands the edited object back. The text properties walk
' from the food to its subcategory or classification.
Imports Tormevo.Framework.MVVM
Imports Tormevo.Model

Public Class FoodResultHelper
    Inherits ViewModelBase

    Private m_Food As Food
    Public Sub New(ByVal Food As Food)
        m_Food = Food.Clone
    End Sub

#Region "Properties"

    ''' <summary>
    ''' In all three quantity setters a Nothing value is ignored. Clearing a field leaves the
    ''' previous quantity in place and does not mark the page dirty.
    ''' </summary>
    Public Property InitialQuantity As Decimal?
        Get
            Return m_Food.InitialQuantity
        End Get
        Set(value As Decimal?)
            If value.HasValue Then
                m_Food.InitialQuantity = value.Value
                PageIsDirty = True
            End If
        End Set
    End Property

    Public Property MaximumQuantity As Decimal?
        Get
            Return m_Food.MaximumQuantity
        End Get
        Set(value As Decimal?)
            If value.HasValue Then
                m_Food.MaximumQuantity = value.Value
                PageIsDirty = True
            End If
        End Set
    End Property

    Public Property MedicalDocumentationQuantity As Decimal?
        Get
            Return m_Food.MedicalDocumentationQuantity
        End Get
        Set(value As Decimal?)
            If value.HasValue Then
                m_Food.MedicalDocumentationQuantity = value
                PageIsDirty = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the edited object, not the one given to the constructor.
    ''' </summary>
    Public ReadOnly Property Food As Food
        Get
            Return m_Food
        End Get
    End Property

    ''' <summary>
    ''' Fetches through GetFoodSubcategory on every read.
    ''' </summary>
    Public ReadOnly Property UnitOfMeasure As String
        Get
            Return m_Food.GetFoodSubcategory.UnitOfMeasure.Name
        End Get
    End Property

    ''' <summary>
    ''' This and the next two getters call GetFoodClassification on every read and use the
    ''' classification's related records without null checks.
    ''' </summary>
    Public ReadOnly Property WICCategory As String
        Get
            Return m_Food.GetFoodClassification.WICCategory.Name
        End Get
    End Property

    Public ReadOnly Property FoodAgeCategory As String
        Get
            Return m_Food.GetFoodClassification.FoodAgeCategory.Description
        End Get
    End Property

    Public ReadOnly Property FormulaGivenAmount As String
        Get
            Return m_Food.GetFoodClassification.FormulaGivenAmount.Name
        End Get
    End Property

    ''' <summary>
    ''' Converts the flag to "Yes" or "No" text for display.
    ''' </summary>
    Public ReadOnly Property IsMotherOfMultiples As String
        Get
            If m_Food.GetFoodClassification.IsMotherOfMultiples Then
                Return "Yes"
            Else
                Return "No"
            End If
        End Get
    End Property

#End Region


End Class

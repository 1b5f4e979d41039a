' Wraps a UPC model for read-only display of its code, description, package details and related
' names. Most getters that reach a related record check it for Nothing first and then return
' Nothing. Plain fields such as the code, description and quantities pass straight through from
' the model.
Imports Tormevo.Framework.MVVM
Imports Tormevo.Model

Public Class UpcVM
    Inherits ViewModelBase

#Region "Member Variables"
    Private m_UpcModel As UPC
#End Region

#Region "Interface"

    Public ReadOnly Property UpcModel As UPC
        Get
            Return m_UpcModel
        End Get
    End Property

    Public ReadOnly Property ID As Integer
        Get
            Return m_UpcModel.ID
        End Get
    End Property


    ''' <summary>
    ''' Returns Nothing unless both the subcategory and its category are present. AndAlso stops the
    ''' second test from running when the subcategory is missing.
    ''' </summary>
    Public ReadOnly Property FoodCategoryDescription As String
        Get
            If (m_UpcModel.FoodSubcategory IsNot Nothing) AndAlso (m_UpcModel.FoodSubcategory.FoodCategory IsNot Nothing) Then
                Return m_UpcModel.FoodSubcategory.FoodCategory.Description
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property FoodSubcategoryDescription As String
        Get
            If (m_UpcModel.FoodSubcategory IsNot Nothing) Then
                Return m_UpcModel.FoodSubcategory.Description
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Code As String
        Get
            Return m_UpcModel.Code
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            Return m_UpcModel.Description
        End Get
    End Property

    ''' <summary>
    ''' Passes the nullable model value through unchanged, so a missing quantity stays Nothing.
    ''' </summary>
    Public ReadOnly Property BenefitQuantity As Nullable(Of Decimal)
        Get
            Return m_UpcModel.BenefitQuantity
        End Get
    End Property

    Public ReadOnly Property PackageSize As Nullable(Of Decimal)
        Get
            Return m_UpcModel.PackageSize
        End Get
    End Property

    ''' <summary>
    ''' Only the subcategory is checked, and its unit of measure is then read directly.
    ''' </summary>
    Public ReadOnly Property PackageUnitOfMeasureName As String
        Get
            If (m_UpcModel.FoodSubcategory IsNot Nothing) Then
                Return m_UpcModel.FoodSubcategory.UnitOfMeasure.Name
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property ManufacturerName As String
        Get
            If (m_UpcModel.Manufacturer IsNot Nothing) Then
                Return m_UpcModel.Manufacturer.Name
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property IsRequiredForPriceSurvey As Nullable(Of Boolean)
        Get
            Return m_UpcModel.IsRequiredForPriceSurvey
        End Get
    End Property

    ''' <summary>
    ''' The check is on the FoodSubcategory record, but the value comes from the FoodSubcategoryID
    ''' field. The return type is Integer, so Return Nothing yields 0, and callers cannot tell "no
    ''' subcategory" apart from an ID of 0.
    ''' </summary>
    Public ReadOnly Property FoodSubcategoryID As Integer
        Get
            If m_UpcModel.FoodSubcategory IsNot Nothing Then
                Return m_UpcModel.FoodSubcategoryID
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing when the UPC has no pricing tier.
    ''' </summary>
    Public ReadOnly Property PricingTierName As String
        Get
            If (m_UpcModel.FoodSubcategoryPricingTier IsNot Nothing) Then
                Return m_UpcModel.FoodSubcategoryPricingTier.TierName
            Else
                Return Nothing
            End If
        End Get
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Rejecting Nothing here lets the getters read the model itself without a check.
    ''' </summary>
    Public Sub New(upcObj As UPC)
        If (upcObj Is Nothing) Then
            Throw New ArgumentNullException("upcObj")
        End If
        m_UpcModel = upcObj
    End Sub
#End Region

End Class

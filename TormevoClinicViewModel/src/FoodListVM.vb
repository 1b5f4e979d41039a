' Wraps one Food for editing in a food list. Its maximum quantity and medical documentation
' quantity are copied into the view model, and edits stay in those copies rather than being
' written back to the Food. Any edit that differs from the Food's saved value publishes
' FoodListSetPageDirtyEvent. Category and unit of measure are read live from the Food's
' subcategory. Before saving, CheckPreSaveValidation checks the two quantities against each other
' and against an upper bound, and files every error under the MedDocQuantity key.
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class FoodListVM
    Inherits ViewModelBase

#Region "Constructor"

    Sub New(ByVal _Food As Food)
        ListenforErrorChanges = True
        ' m_Food must be set before the two assignments below, because their setters compare
        ' against it. The copied values equal the Food's own, so construction publishes no dirty
        ' event.
        m_Food = _Food
        MaximumQuantity = m_Food.MaximumQuantity
        MedDocQuantity = m_Food.MedicalDocumentationQuantity
    End Sub

#End Region

#Region "Member variables"

    Private m_MaximumQuantity As Decimal
    Private m_MedDocQuantity As Decimal?
    Private m_FoodCategory As FoodCategory
    Private m_Food As Food
    Private m_UnitOfMeasure As Lookup.UnitOfMeasure
#End Region

#Region "Properties"

    Public Property Food As Food
        Get
            Return m_Food
        End Get
        Set(ByVal value As Food)
            m_Food = value
        End Set
    End Property

    Public Overridable Property FoodClassificationID() As Integer
        Get
            Return m_Food.FoodClassificationID
        End Get
        Set(ByVal value As Integer)
            ' Unlike the two quantities, the classification ID is written straight through to the
            ' wrapped Food.
            m_Food.FoodClassificationID = value
        End Set
    End Property

    Public ReadOnly Property FoodCategory As FoodCategory
        Get
            Return m_Food.GetFoodSubcategory.FoodCategory
        End Get
    End Property


    Public Property MaximumQuantity As Decimal
        Get
            Return m_MaximumQuantity
        End Get
        Set(ByVal value As Decimal)
            m_MaximumQuantity = value
            If m_Food.MaximumQuantity <> m_MaximumQuantity Then
                EventAggregatorservice.EventService.GetEvent(Of FoodListSetPageDirtyEvent).Publish(Nothing)
            End If
        End Set
    End Property

    Public Property MedDocQuantity As Decimal?
        Get
            Return m_MedDocQuantity
        End Get
        Set(ByVal value As Decimal?)
            m_MedDocQuantity = value
            ' Nullable.Equals treats Nothing as a value of its own. Clearing a saved value, or
            ' entering one where none was saved, also publishes the dirty event.
            If Not System.Nullable.Equals(m_Food.MedicalDocumentationQuantity, m_MedDocQuantity) Then
                EventAggregatorservice.EventService.GetEvent(Of FoodListSetPageDirtyEvent).Publish(Nothing)
            End If
        End Set
    End Property
    Public ReadOnly Property UnitOfMeasure As Model.Lookup.UnitOfMeasure
        Get
            Return m_Food.GetFoodSubcategory.UnitOfMeasure
        End Get
    End Property

#End Region
    Public Overrides Sub CheckPreSaveValidation()
        Validate("MedDocQuantity")
    End Sub

#Region "Methods"

    Private Sub Validate(ByVal propertyName As String)
        ' Clearing first means a repeated run replaces the property's earlier errors instead of
        ' adding to them.
        ClearValidationErrors(propertyName)

        Select Case propertyName
            Case "MedDocQuantity"
                ' If MedDocQuantity is Nothing, the lifted comparison yields Nothing, which If
                ' treats as False, so an empty value adds no error here or in the bound check. For
                ' example, a maximum of 10 with 8 documented raises this error.
                If MedDocQuantity < MaximumQuantity Then
                    AddValidationError(propertyName, FoodCategory.Description + " " + StringTable.Food.FoodInstrument.ValidationErrorMessages.MedicalDocQtylessThanMaxQuantity, MessageType.Erratum)
                End If

                If MedDocQuantity > 9999.99 Then
                    AddValidationError(propertyName, FoodCategory.Description + " " + StringTable.Food.FoodInstrument.ValidationErrorMessages.MaxFoodCategoryQuantityAllowed, MessageType.Erratum)
                End If
                If MaximumQuantity > 9999.99 Then
                    AddValidationError(propertyName, FoodCategory.Description + " " + StringTable.Food.FoodInstrument.ValidationErrorMessages.MaxFoodCategoryQuantityAllowed, MessageType.Erratum)
                End If
        End Select
    End Sub

#End Region
End Class

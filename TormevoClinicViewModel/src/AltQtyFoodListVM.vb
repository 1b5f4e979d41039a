' Wraps one FoodAlternatingQuantity for editing. The constructor copies its maximum and
' first-month quantities into local fields. Edits change only those fields, and each setter
' compares the new value with the wrapped object's value, publishing
' AltQtyFoodListSetPageDirtyEvent when they differ. Month2Quantity is derived from the two local
' fields. The subcategory is fetched lazily and cached, and it feeds the three display strings.
' CheckPreSaveValidation runs the first-month rules through the inherited error list.
Imports System.ComponentModel
Imports Tormevo.Model
Imports Tormevo.Model.Validation

Public Class AltQtyFoodListVM
    Inherits ViewModelBase

    Sub New(ByVal _AltQty As FoodAlternatingQuantity)
        ListenforErrorChanges = True
        m_AltQty = _AltQty
        ' Assigning through the setters rather than the fields raises the Month2Quantity
        ' notification. The values equal the wrapped object's, so no dirty event fires here.
        Me.MaximumQuantity = m_AltQty.MaximumQuantity
        Me.Month1Quantity = m_AltQty.Month1Quantity

    End Sub

    Public Property AltQtyFood() As FoodAlternatingQuantity
        Get
            Return m_AltQty
        End Get
        Set(ByVal value As FoodAlternatingQuantity)
            m_AltQty = value
        End Set
    End Property

    Public Property FoodClassificationID() As Integer
        Get
            Return m_AltQty.FoodClassificationID
        End Get
        Set(ByVal value As Integer)
            m_AltQty.FoodClassificationID = value
        End Set
    End Property

    Public ReadOnly Property FoodSubcategory() As FoodSubcategory
        Get
            'Lazy load this so it doesn't do an unnecessary DB call by accessing important proeprty values.
            If m_FoodSubcategory Is Nothing And m_AltQty IsNot Nothing AndAlso m_AltQty.FoodSubcategoryID <> 0 Then
                m_FoodSubcategory = FoodSubcategory.GetFoodSubcategory(m_AltQty.FoodSubcategoryID)
            End If
            Return m_FoodSubcategory
        End Get
    End Property

    Public Property MaximumQuantity() As Decimal
        Get
            Return m_MaximumQuantity
        End Get
        Set(ByVal value As Decimal)
            m_MaximumQuantity = value

            ' The comparison is always against the wrapped object's original value. Typing the
            ' original back publishes nothing, but it does not undo an earlier dirty notice.
            If m_AltQty.MaximumQuantity <> m_MaximumQuantity Then
                EventAggregatorService.EventService.GetEvent(Of AltQtyFoodListSetPageDirtyEvent).Publish(Nothing)
            End If

            ' Month2Quantity depends on this value, so bound views must re-read it.
            RaisePropertyChanged("Month2Quantity")
        End Set
    End Property

    Public Property Month1Quantity() As Decimal
        Get
            Return m_Month1Quantity
        End Get
        Set(ByVal value As Decimal)
            m_Month1Quantity = value

            If m_Month1Quantity <> m_AltQty.Month1Quantity Then
                EventAggregatorService.EventService.GetEvent(Of AltQtyFoodListSetPageDirtyEvent).Publish(Nothing)
            End If

            RaisePropertyChanged("Month2Quantity")
        End Set
    End Property


    Public ReadOnly Property Month2Quantity() As Decimal
        Get
            ' Equals 2 × maximum − month 1, so the two months together total twice the maximum.
            ' For example, max 10 and month 1 of 12 gives 10 + (10 − 12) = 8.
            Return m_MaximumQuantity + (m_MaximumQuantity - m_Month1Quantity)
        End Get
    End Property
    Public ReadOnly Property UnitOfMeasureName() As String
        Get
            ' The null check uses the local copy, but the next line re-reads the property. That
            ' returns the same cached object once it is loaded.
            Dim _FoodSubcategory As FoodSubcategory = FoodSubcategory
            If _FoodSubcategory IsNot Nothing Then

                Return FoodSubcategory.UnitOfMeasure.Name
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property FoodCategoryDescription() As String
        Get
            Dim _FoodSubcategory As FoodSubcategory = FoodSubcategory
            If _FoodSubcategory IsNot Nothing Then
                Return FoodSubcategory.FoodCategory.Description
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property FoodSubcategoryDescription() As String
        Get
            Dim _FoodSubcategory As FoodSubcategory = FoodSubcategory
            If _FoodSubcategory IsNot Nothing Then
                Return FoodSubcategory.Description
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Only Month1Quantity has rules. Month2Quantity is derived, so bounding month 1 within (0, 2 ×
    ''' max] keeps month 2 within [0, 2 × max).
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        Validate("Month1Quantity")
    End Sub

    Private Sub Validate(ByVal propertyName As String)

        ' Old messages for the property are cleared first, so a corrected value does not keep
        ' stale errors.
        ClearValidationErrors(propertyName)

        Select Case propertyName
            Case "Month1Quantity"
                If Month1Quantity <= 0 Then
                    AddValidationError(propertyName, FoodSubcategoryDescription + " 1st Month Quantity cannot be less than or equal to 0.", MessageType.Erratum)
                End If

                ' With a maximum of 5, a month-1 value of 10 passes and 10.01 fails.
                If Month1Quantity > (2 * MaximumQuantity) Then
                    AddValidationError(propertyName, FoodSubcategoryDescription + " 1st Month Quantity cannot be greater than twice as large as the Maximum Quantity.", MessageType.Erratum)
                End If
        End Select
    End Sub

#Region "Member Variables"
    Private m_MaximumQuantity As Decimal
    Private m_Month1Quantity As Decimal
    Private m_FoodSubcategory As FoodSubcategory
    Private m_AltQty As FoodAlternatingQuantity
#End Region

End Class

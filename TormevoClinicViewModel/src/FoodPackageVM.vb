' Wraps a food record for editing as a food package, and can be tied to a forecast prescription
' detail that receives the chosen subcategory and quantity. The constructors take the initial
' quantity and subcategory from the food so the grid binding starts with them, and they leave the
' page clean. Choosing a subcategory swaps the wrapped food for the first matching food of the
' same classification. Setting the initial quantity raises a shared validation event and publishes
' a dirty-flag event. Save runs pre-save validation first and writes quantities back only when
' valid.
Imports System.ComponentModel
Imports Tormevo.Model

Public Class FoodPackageVM
    Inherits ViewModelBase

    Delegate Sub ValidateInitialQuantityEventHandler()

    ''' <summary>
    ''' Shared, so one handler hears initial-quantity changes from every instance rather than from a
    ''' single view model.
    ''' </summary>
    Shared Event ValidateInitialQuantity As ValidateInitialQuantityEventHandler

#Region " Fields "

    Private m_Food As Model.Food
    Private m_FoodSubCategories As IList(Of Model.FoodSubcategory)
    Private m_ForecastComponentFoodPrescriptiondetail As Model.ForecastComponentFoodPrescriptionDetail
    Private m_InitialQuantity As Decimal?
    Private m_FoodSubcategory As Model.FoodSubcategory
#End Region

#Region " Constructors "

    Public Sub New(ByVal [Food] As Model.Food)
        ' The view model edits the result of Clone, and Save writes only to that object.
        m_Food = Food.Clone()
        m_InitialQuantity = m_Food.InitialQuantity
        Me.PageIsDirty = False
        ' Set the Food Sub-Category Private variable so that when the Food Package Grid loads the binding knows what Food Sub-Category is selected.
        m_FoodSubcategory = m_Food.GetFoodSubcategory()
    End Sub


    Public Sub New(ByVal food As Model.Food, ByVal forecastComponentFoodPrescriptiondetail As Model.ForecastComponentFoodPrescriptionDetail)
        Me.New(food)

        m_ForecastComponentFoodPrescriptiondetail = forecastComponentFoodPrescriptiondetail
        ' The dirty flag is cleared again after the detail is attached.
        PageIsDirty = False
    End Sub

#End Region

#Region " Public Methods "

    Public Overridable Property FoodClassification() As Model.FoodClassification
        Get
            Return m_Food.GetFoodClassification
        End Get
        Set(ByVal value As Model.FoodClassification)
            m_Food.FoodClassificationID = value.ID
        End Set
    End Property

    Public ReadOnly Property FoodCategory As String
        Get
            Return m_Food.GetFoodSubcategory.FoodCategory.Description
        End Get
    End Property

    Public Property FoodSubcategory As Model.FoodSubcategory
        Get
            Return m_FoodSubcategory
        End Get
        Set(ByVal value As Model.FoodSubcategory)
            m_FoodSubcategory = value

            ' A Nothing value clears the selection but leaves the detail and the wrapped food
            ' unchanged.
            If m_ForecastComponentFoodPrescriptiondetail IsNot Nothing AndAlso value IsNot Nothing Then
                m_ForecastComponentFoodPrescriptiondetail.FoodSubcategoryID = value.ID
            End If

            If value IsNot Nothing Then
                Dim foodsbyFoodClassification = Model.Food.GetFoodsByFoodClassificationID(m_Food.FoodClassificationID)

                ' Picks the first food in the current classification whose subcategory ID matches.
                ' If none matches, m_Food stays as it was, so MaximumQuantity keeps the previous
                ' food's value.
                Dim defaultFood = (From _f In foodsbyFoodClassification Where _f.FoodSubcategoryID = value.ID).FirstOrDefault()

                If defaultFood IsNot Nothing Then
                    m_Food = defaultFood.Clone
                    ' Bound views reread these two properties, which depend on the food that was
                    ' just swapped in.
                    RaisePropertyChanged("DefaultFoodPrescriptionList", "MaximumQuantity")
                End If
            End If
        End Set
    End Property

    Public Property InitialQuantity() As Decimal?
        Get
            Return m_InitialQuantity
        End Get
        Set(ByVal Value As Decimal?)
            m_InitialQuantity = Value

            If m_ForecastComponentFoodPrescriptiondetail IsNot Nothing Then
                ' A cleared quantity is stored as 0 on the detail, while the view model keeps
                ' Nothing.
                m_ForecastComponentFoodPrescriptiondetail.Quantity = If(Value.HasValue, Value.Value, 0)
            End If

            RaiseEvent ValidateInitialQuantity()

            ' Publishes with no payload, so subscribers only learn that something changed.
            EventAggregatorservice.EventService.GetEvent(Of FoodPackageDirtyFlagEvent).Publish(Nothing)
        End Set
    End Property

    Public Property MaximumQuantity() As Decimal
        Get
            Return m_Food.MaximumQuantity
        End Get
        Set(ByVal Value As Decimal)
            m_Food.MaximumQuantity = Value
        End Set
    End Property

    Public Overridable Property MedicalDocumentationQuantity() As Decimal?
        Get
            Return m_Food.MedicalDocumentationQuantity
        End Get
        Set(ByVal value As Decimal?)
            m_Food.MedicalDocumentationQuantity = value
        End Set
    End Property

    Public Property FoodSubCategories() As IList(Of Model.FoodSubcategory)
        Get
            If m_FoodSubCategories Is Nothing Then
                ' Built once from the selected subcategory's category, sorted by description, and
                ' cached. A later change of subcategory does not rebuild it, and a Nothing
                ' subcategory here would throw.
                m_FoodSubCategories = (From o In FoodSubcategory.FoodCategory.ActiveFoodSubcategories Order By o.Description).ToList
            End If
            Return m_FoodSubCategories
        End Get
        Set(ByVal value As IList(Of Model.FoodSubcategory))
            m_FoodSubCategories = value
        End Set
    End Property

    Public ReadOnly Property Food() As Model.Food
        Get
            Return m_Food
        End Get
    End Property

    Public ReadOnly Property ForecastComponentFoodPrescriptionDetail As Model.ForecastComponentFoodPrescriptionDetail
        Get
            Return m_ForecastComponentFoodPrescriptiondetail
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean
        Get
            Return SecurityManager.IsReadOnly(SecuredFeature.FoodPackages, False)
        End Get
    End Property

    Public Overrides Property PageIsReadOnly() As Boolean
        Get
            ' Always False, and the setter ignores values. Security-based read-only state is
            ' exposed through IsReadOnly instead.
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Overrides Sub CheckPreSaveValidation()
        ' Assigning a property to itself runs its setter, so a field the user never touched still
        ' goes through validation. For InitialQuantity this also raises the validation event and
        ' the dirty-flag event.
        If Not HasBeenValidated("InitialQuantity") Then
            Me.InitialQuantity = Me.InitialQuantity
        End If

        If Not HasBeenValidated("MaximumQuantity") Then
            Me.MaximumQuantity = Me.m_Food.MaximumQuantity
        End If
    End Sub

    Public Sub Save()
        CheckPreSaveValidation()

        If Me.IsValid Then
            ' A missing initial quantity is saved as 0.
            m_Food.InitialQuantity = If(Me.InitialQuantity.HasValue, Me.InitialQuantity.Value, 0)
            m_Food.MaximumQuantity = Me.MaximumQuantity

        Else
            Return
        End If
    End Sub

#End Region

End Class

' Wraps a ForecastComponentFoodCategoryInflation record for editing, presenting its integer and
' decimal fields as nullable values where the record's zero means "not entered". Each setter
' writes through to the record, runs the matching Validate case, sets PageIsDirty and raises
' change notification. CheckPreSaveValidation clears every error and reruns the three field
' checks. The selected category is looked up lazily from the record's FoodCategoryID. The
' inflation rate is stored as a fraction and edited as a percentage through InflationRateDisplay.
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class ForecastComponentFoodCategoryInflationHelperClass
    Inherits ViewModelBase

    Private m_ForecastComponentFoodCategoryInflationVM As ForecastComponentFoodCategoryInflation
    Private m_FoodCategoriesList As List(Of FoodCategory)
    Private m_SelectedFoodCategory As FoodCategory

    Public Sub New(forecastComponentFoodCategoryInflation As Model.ForecastComponentFoodCategoryInflation)
        MyBase.New()
        ListenforErrorChanges = True
        m_ForecastComponentFoodCategoryInflationVM = forecastComponentFoodCategoryInflation
        ' The category choices are loaded once, when the helper is built, and are not refreshed
        ' afterwards.
        m_FoodCategoriesList = Model.FoodCategory.GetAllFoodCategories.ToList
    End Sub

    Public Overrides Sub CheckPreSaveValidation()

        ' Clearing everything first drops errors left over from earlier edits, so only the three
        ' checks below decide what remains before saving.
        ClearAllValidationErrors()

        Me.Validate("SelectedFoodCategory")
        Me.Validate("DurationInMonths")
        Me.Validate("InflationRate")

    End Sub

    Private Sub Validate(ByVal propertyName As String)

        Select Case propertyName
            Case "SelectedFoodCategory"
                ClearValidationErrors(propertyName)
                If SelectedFoodCategory Is Nothing Then
                    AddValidationError(propertyName, StringTable.Finance.ForecastComponents.ValidationMessages.FoodCategoryCannotbeNull, MessageType.Erratum)
                End If
                ' Raising the change lets bound controls read the updated error state for this
                ' property.
                Me.RaisePropertyChanged("SelectedFoodCategory")
            Case "DurationInMonths"
                ClearValidationErrors(propertyName)
                ' The getter returns Nothing for a stored 0, so an untouched duration fails here
                ' just as a negative one does.
                If DurationInMonths Is Nothing OrElse DurationInMonths.Value <= 0 Then
                    If SelectedFoodCategory IsNot Nothing Then
                        AddValidationError(propertyName, String.Format(StringTable.Finance.ForecastComponents.ValidationMessages.FoodConstInflationNoDurationCategory, SelectedFoodCategory.Description), MessageType.Erratum)
                    Else
                        AddValidationError(propertyName, StringTable.Finance.ForecastComponents.ValidationMessages.FoodConstInflationNoDuration, MessageType.Erratum)
                    End If
                End If
                Me.RaisePropertyChanged("DurationInMonths")
            Case "InflationRate"
                ' Rate errors are keyed to InflationRateDisplay, the percentage property, because
                ' that is the name raised below and the one edited as a percentage.
                ClearValidationErrors("InflationRateDisplay")
                ' Because the getter maps 0 to Nothing, an entered rate of exactly zero is
                ' reported as missing, while negative rates pass.
                If InflationRate Is Nothing Then
                    If SelectedFoodCategory IsNot Nothing Then
                        AddValidationError("InflationRateDisplay", String.Format(StringTable.Finance.ForecastComponents.ValidationMessages.FoodConstInflationNoInflationCategory, SelectedFoodCategory.Description), MessageType.Erratum)
                    Else
                        AddValidationError("InflationRateDisplay", StringTable.Finance.ForecastComponents.ValidationMessages.FoodConstInflationNoInflation, MessageType.Erratum)
                    End If
                End If
                Me.RaisePropertyChanged("InflationRateDisplay")
        End Select
    End Sub

    Public ReadOnly Property ForecastComponentFoodCategoryInflationVM As ForecastComponentFoodCategoryInflation
        Get
            Return m_ForecastComponentFoodCategoryInflationVM
        End Get
    End Property

    Public Property FoodCategoriesList As List(Of FoodCategory)
        Get
            Return m_FoodCategoriesList
        End Get
        Set(value As List(Of FoodCategory))
            m_FoodCategoriesList = value
        End Set
    End Property

    Public Property InflationRate As Nullable(Of Decimal)
        Get
            ' The record's Decimal cannot hold Nothing, so zero stands for "not entered".
            If m_ForecastComponentFoodCategoryInflationVM.InflationRate = 0 Then
                Return Nothing
            End If
            Return m_ForecastComponentFoodCategoryInflationVM.InflationRate
        End Get
        Set(value As Nullable(Of Decimal))
            If value IsNot Nothing Then
                m_ForecastComponentFoodCategoryInflationVM.InflationRate = value.Value
            Else
                ' Clearing the field stores 0, which the getter reads back as Nothing.
                m_ForecastComponentFoodCategoryInflationVM.InflationRate = 0
            End If
            Validate("InflationRate")
            MyBase.PageIsDirty = True
            Me.RaisePropertyChanged("InflationRateDisplay")
        End Set
    End Property

    Public Property InflationRateDisplay As Nullable(Of Decimal)
        Get
            ' Nothing times 100 stays Nothing; for example, a stored 0.035 is shown as 3.5.
            Return InflationRate * 100D
        End Get
        Set(value As Nullable(Of Decimal))
            If value IsNot Nothing Then
                ' Entering 3.5 stores 0.035 through the InflationRate setter, so validation and
                ' the dirty flag run there rather than here.
                InflationRate = value.Value / 100D
            Else
                InflationRate = Nothing
            End If
        End Set
    End Property

    Public Property DurationInMonths As Nullable(Of Integer)
        Get
            ' Comparing an Integer with Nothing tests against its default of 0, so a duration of 0
            ' is returned as Nothing.
            If m_ForecastComponentFoodCategoryInflationVM.DurationInMonths = Nothing Then
                Return Nothing
            Else
                Return m_ForecastComponentFoodCategoryInflationVM.DurationInMonths
            End If
        End Get
        Set(value As Nullable(Of Integer))
            If value IsNot Nothing Then
                m_ForecastComponentFoodCategoryInflationVM.DurationInMonths = value.Value
            Else
                m_ForecastComponentFoodCategoryInflationVM.DurationInMonths = 0
            End If
            Validate("DurationInMonths")
            MyBase.PageIsDirty = True
            Me.RaisePropertyChanged("DurationInMonths")
        End Set
    End Property

    Public Property SelectedFoodCategory As FoodCategory
        Get
            ' An ID of 0 or less means no category is set; once looked up, the category is cached
            ' in m_SelectedFoodCategory.
            If m_ForecastComponentFoodCategoryInflationVM.FoodCategoryID > 0 AndAlso m_SelectedFoodCategory Is Nothing Then
                m_SelectedFoodCategory = Model.FoodCategory.GetFoodCategory(m_ForecastComponentFoodCategoryInflationVM.FoodCategoryID)
            End If
            Return m_SelectedFoodCategory
        End Get
        Set(value As FoodCategory)
            m_SelectedFoodCategory = value
            ' Only a non-null category updates the record's FoodCategoryID.
            If value IsNot Nothing Then m_ForecastComponentFoodCategoryInflationVM.FoodCategoryID = value.ID
            Validate("SelectedFoodCategory")
            MyBase.PageIsDirty = True
            Me.RaisePropertyChanged("SelectedFoodCategory")
        End Set
    End Property

End Class

' Filters the food instrument types shown in the popup by food category and subcategory, and saves
' the selected types as a new settings record. The category and subcategory commands look up the
' chosen item, build a list of subcategory IDs and pass it to CreateFIList. CreateFIList rebuilds
' VisibleFITypes from FITypes. Saving creates a setting dated today with one link row for each
' selected type, posts a status message and raises SaveButtonPressed. Cancel asks for confirmation
' only when the page is dirty.
Imports System.Windows.Input
Imports Tormevo.Model

Partial Class VendorRiskAnalysisFISettings
    Inherits ViewModelBase

    Public Property Categories As IList(Of FoodCategory)
        Get
            Return m_Categories
        End Get
        Set(value As IList(Of FoodCategory))
            m_Categories = value
            RaisePropertyChanged("Categories")
        End Set
    End Property

    Private m_Categories As IList(Of FoodCategory)

        ''' <summary>
        ''' The setter raises no notification, so code that sets this property raises
        ''' "Subcategories" itself when the view must refresh.
        ''' </summary>
        Public Property Subcategories As IList(Of FoodSubcategory)
            Get
                Return m_Subcategories
            End Get
            Set(value As IList(Of FoodSubcategory))
                m_Subcategories = value
            End Set
        End Property

    Private m_Subcategories As IList(Of FoodSubcategory)

    Public Property SelectedCategory As FoodCategory
        Get
            Return m_SelectedCategory
        End Get
        Set(value As FoodCategory)
            m_SelectedCategory = value
            ' Marks the page dirty, so that a later cancel asks for confirmation before the popup
            ' closes.
            PageIsDirty = True
            RaisePropertyChanged("SelectedCategory")
        End Set
    End Property

    Private m_SelectedCategory As FoodCategory

    Public Property SelectedSubcategory As FoodSubcategory
        Get
            Return m_SelectedSubcategory
        End Get
        Set(value As FoodSubcategory)
            m_SelectedSubcategory = value
            PageIsDirty = True
        End Set
    End Property

    Private m_SelectedSubcategory As FoodSubcategory


    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Private m_ShowPopup As Boolean


    ''' <summary>
    ''' Handle category change
    ''' </summary>

    Private Sub OnCategoryChange(e As Object)



        ' When IsValid from the base is False, the selection and the visible list are left
        ' unchanged.
        If IsValid Then
            Dim _args As EventParameters
            _args = CType(e, EventParameters)

            'Set the current category
            If Not IsNothing(_args.CommandParameter) Then
                ' CommandParameter carries the category ID and is converted with CInt. The same ID
                ' loads both the category and its subcategories.
                SelectedCategory = FoodCategory.GetFoodCategory(CInt(_args.CommandParameter))
                Subcategories = FoodSubcategory.GetFoodSubcategories(CInt(_args.CommandParameter))
                RaisePropertyChanged("Subcategories")
                ' Collects the IDs of every subcategory of the category, so types matching any of
                ' them stay visible. For example, subcategories 4 and 7 give the list {4, 7}.
                Dim matchingSubcats As List(Of Integer) = (From _i In Subcategories
                                                           Select _i.ID).ToList()

                CreateFIList(FITypes, matchingSubcats)
            Else
                ' A cleared category removes the filter, because passing Nothing to CreateFIList
                ' shows every type.
                Subcategories = Nothing
                RaisePropertyChanged("Subcategories")
                CreateFIList(FITypes, Nothing)
            End If
        End If

    End Sub

    Private Sub OnSubcategoryChange(e As Object)
        If IsValid Then
            Dim _args As EventParameters
            _args = CType(e, EventParameters)

            If Not IsNothing(_args.CommandParameter) Then
                SelectedSubcategory = FoodSubcategory.GetFoodSubcategory(CInt(_args.CommandParameter))
                ' A single-ID list narrows the visible types to those tied to just this
                ' subcategory.
                Dim matchingSubcats As New List(Of Integer) From {SelectedSubcategory.ID}
                CreateFIList(FITypes, matchingSubcats)
            Else
                ' When the subcategory is cleared but a category is still chosen, the list falls
                ' back to all of that category's subcategories. If Subcategories is Nothing, the
                ' visible list is left as it was.
                If Not SelectedCategory Is Nothing Then
                    If Not Subcategories Is Nothing Then
                        Dim matchingSubcats As List(Of Integer) = (From _i In Subcategories
                                                                   Select _i.ID).ToList()
                        CreateFIList(FITypes, matchingSubcats)
                    End If
                Else
                    Subcategories = Nothing
                    CreateFIList(FITypes, Nothing)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clears and refills the same ObservableCollection instead of replacing it, so bindings keep
    ''' the same instance and receive collection-change events. A type is kept when at least one of
    ''' its Details has a FoodSubcategoryID in _SubCats. For example, with {4, 7}, a type whose
    ''' details have 2 and 7 is kept, but one with only 3 is dropped. Passing Nothing shows every
    ''' type, while an empty list shows none.
    ''' </summary>
    Private Sub CreateFIList(FIList As List(Of Tormevo.Model.VendorRiskAnalysisFIType), Optional _SubCats As List(Of Integer) = Nothing)
        VisibleFITypes.Clear()

        For Each FoodType As Tormevo.Model.VendorRiskAnalysisFIType In FIList
            If Not _SubCats Is Nothing Then
                Dim _Val = FoodType.Details.Where(Function(_i) _SubCats.Contains(_i.FoodSubcategoryID)).Count
                If _Val > 0 Then
                    VisibleFITypes.Add(FoodType)
                End If
            Else
                VisibleFITypes.Add(FoodType)
            End If
        Next
        RaisePropertyChanged("VisibleFITypes")
    End Sub

    
#Region " Commands "


    ''' <summary>
    ''' Each read of these properties creates a new RelayCommand bound to its handler.
    ''' </summary>
    Public ReadOnly Property SaveSettings As ICommand
        Get
            Return New RelayCommand(AddressOf OnSaveSettings)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property CategoryChange As ICommand
        Get
            Return New RelayCommand(AddressOf OnCategoryChange)
        End Get
    End Property

    Public ReadOnly Property SubcategoryChange As ICommand
        Get
            Return New RelayCommand(AddressOf OnSubcategoryChange)
        End Get
    End Property
#End Region

#Region " Save "

    ''' <summary>
    ''' Save the current settings
    ''' </summary>
    Private Sub OnSaveSettings(NavigateTo As Object)
        'Validation
        ClearAllValidationErrors()

        ' Saves only when ValidateCheck finds no errors; otherwise the error summary is shown and
        ' nothing is saved.
        If ValidateCheck() Then
            'Get list of selected values
            Dim selectedList As List(Of Tormevo.Model.VendorRiskAnalysisFIType) = (From _i In FITypes
                                                                                      Where _i.Selected = True).ToList()
            'Create the FISettings object
            Dim s As VendorRiskAnalysisFISetting = New VendorRiskAnalysisFISetting()
            ' Today() gives the current date with no time part.
            s.EffectiveDate = Today()

            'Loop thru the list
            For Each v As Tormevo.Model.VendorRiskAnalysisFIType In selectedList
                ' Adds one link row per selected type, pairing the type's ID with the new
                ' setting's ID.
                Dim _x As VendorRiskAnalysisFISettingsToFoodInstrumentType = New VendorRiskAnalysisFISettingsToFoodInstrumentType()
                _x.FoodInstrumentTypeID = v.ID
                _x.VendorRiskAnalysisFISettingsID = s.ID
                s.VendorRiskAnalysisFISettingsToFoodInstrumentTypes.Add(_x)
            Next

            ' After the save, the page is marked clean before the popup is closed and listeners
            ' are told through SaveButtonPressed.
            s.Save()
            PostStatusMessage(StringTable.Vendor.InformationalMessages.SaveRiskAnalysisSettingsSuccess, Events.StatusMessageTypeEnum.Informational)
            PageIsDirty = False
            ShowPopup = False
            RaiseEvent SaveButtonPressed()
        Else
            IsValidationErrorSummaryVisible = True
        End If




    End Sub

    Private Sub OnCancel(value As Object)

        ' When the page is dirty, shows a Yes/No/Cancel box and leaves the outcome to
        ' CancelConfirmation; a clean page closes at once.
        If PageIsDirty Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Cancel", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf CancelConfirmation, False)
        Else
            ShowPopup = False

        End If

    End Sub

    Private Sub CancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        ' No discards the changes and closes the popup. Yes saves through the same path as the
        ' save button, and Cancel does nothing, so the popup stays open.
        If e.Result = MessageBoxResult.No Then
            ClearAllValidationErrors()

            ShowValidationErrorSummaryPopup = False
            PageIsDirty = False
            ShowPopup = False
        ElseIf e.Result = MessageBoxResult.Yes Then
            OnSaveSettings(Nothing)
        End If
    End Sub


    ' Validation
    Private Function ValidateCheck() As Boolean
        ' Passes only when the ValidationErrors collection is empty.
        If ValidationErrors.Count = 0 Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region


End Class

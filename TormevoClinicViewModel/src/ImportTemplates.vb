' Drives a template-import screen. It fills one observable list of importable templates from
' per-type source collections, and on import it sorts the selected rows by type and checks them
' before copying. Each type loader removes its own rows from the shared list and re-adds them
' sorted by name, listing all of them or only the enabled ones depending on the show-all flag,
' then refreshes the status line and the import button. Import rebuilds every selection collection
' from scratch, runs the validations, and only when they pass takes the number-based or
' resource-based path chosen by the clinic kind. The number-based path gathers distinct
' appointment types from the chosen templates, then either opens a mapping popup for user-defined
' types or goes straight on to saving.
Imports System.Collections.ObjectModel
Imports Tormevo.Framework.ExtensionMethods
Imports Tormevo.Model
Imports Tormevo.Model.AppointmentModule
Partial Public Class ImportTemplates
    Inherits ViewModelBase


#Region "Private Variables"
    ''' <summary>
    ''' Shared list bound to the view. Each row carries its template type string, which the loaders
    ''' use to find and replace only their own rows.
    ''' </summary>
    Private m_TemplatesVM As ObservableCollection(Of ImportTemplateItems)
    ''' <summary>
    ''' Reset to an empty list at the start of each import run.
    ''' </summary>
    Private m_SelectedMappingAppointmentIDs As List(Of Tuple(Of Integer, Integer?, String))
    ''' <summary>
    ''' Maps template ID to type string; the import routine adds only hours-of-operation selections
    ''' here.
    ''' </summary>
    Private m_SelectedTemplatedIDs As Dictionary(Of Integer, String)
    Private m_SelectedAssetIDs As List(Of Integer)
    Private m_SelectedResourceBasedIDs As Dictionary(Of Integer, List(Of Integer))
    Private m_SelectedNEClassIDs As List(Of Integer)
    Private m_SelectedNumberBasedIDs As List(Of Integer)
    Private m_SelectedSystemDefinedAppointmentTypeIDs As List(Of Integer)
    Private m_SelectedUserDefinedAppointmentTypeIDs As List(Of Integer)
    ''' <summary>
    ''' Chooses which setup path runs after validation passes: false leads to the number-based
    ''' setup, true to the resource-based one.
    ''' </summary>
    Private m_IsResourceBasedClinic As Boolean
    ''' <summary>
    ''' Source of the checked appointment types, which are split into system-defined and
    ''' user-defined ID lists on import.
    ''' </summary>
    Private m_SelectedAppointmentTypeList As List(Of AppointmentTypes)
    Private _ResourceBasedTemplates As ObservableCollection(Of Tormevo.Model.AppointmentTemplateListItem)
    Private _ClassTemplates As ObservableCollection(Of Tormevo.Model.AppointmentTemplateListItem)
    Private _UserDefinedAppointmentTypeIDs As List(Of Integer)
    ''' <summary>
    ''' When true, the loaders list every template of a type; when false, only those whose IsEnabled
    ''' is true.
    ''' </summary>
    Private m_IsCheckShowAll As Boolean
    Private m_MappingAppointmentTypes As List(Of MappingAppoitmentTypeItems)
    ''' <summary>
    ''' These five maps hold ID to name for the selected templates, one map per type, and are
    ''' rebuilt on every import run.
    ''' </summary>
    Private _SourceClinicHoursofOperationTemplatedIDAndName As Dictionary(Of Integer, String)
    Private _SourceClinicAssetTemplatedIDAndName As Dictionary(Of Integer, String)
    Private _SourceClinicNumberbasedTemplatedIDAndName As Dictionary(Of Integer, String)
    Private _SourceClinicResourcebasedTemplatedIDAndName As Dictionary(Of Integer, String)
    Private _SourceClinicClassTemplatedIDAndName As Dictionary(Of Integer, String)
#End Region

#Region "Private Methods"

    Private Sub LoadResourceBasedTemplateData()
        If IsResourceBasedChecked Then
            ' The matches are materialised before removal, because removing from the
            ' ObservableCollection while enumerating a query over it would throw. Clearing first
            ' keeps a reload from listing a template twice.
            Dim _ResourceBasedTemplateItem = (From _item In m_TemplatesVM Where _item.TemplateType = StringValue(TemplateType.ResourceBasedAppointmentTemplate) Select _item).ToList()
            For Each _item In _ResourceBasedTemplateItem
                m_TemplatesVM.Remove(_item)
            Next

            ' Wraps each source item in a new list item, ordered by name, so rows appear
            ' alphabetically within the type.
            Dim ResourceBasedTemplates = (From _RT In _ResourceBasedTemplates Order By _RT.Name Select New AppointmentModule.AppointmentTemplateListItem(_RT)).ToList()
            Dim _ResourceBasedTemplateEnabled = (From _NB In ResourceBasedTemplates Where _NB.IsEnabled = True Select _NB).ToList()

            ' Example: with three templates of which one is disabled, show-all adds three rows;
            ' otherwise it adds two.
            If m_IsCheckShowAll = True Then
                For Each _Template In ResourceBasedTemplates
                    Dim _ImportTemplate As New ImportTemplateItems(_Template, StringValue(TemplateType.ResourceBasedAppointmentTemplate))
                    ' Routes the row's SelectionChanged to OnSelectionChanged, so selection
                    ' changes are seen for every loaded row.
                    AddHandler _ImportTemplate.SelectionChanged, AddressOf OnSelectionChanged
                    m_TemplatesVM.Add(_ImportTemplate)
                Next
            Else
                For Each _Template In _ResourceBasedTemplateEnabled
                    Dim _ImportTemplate As New ImportTemplateItems(_Template, StringValue(TemplateType.ResourceBasedAppointmentTemplate))
                    AddHandler _ImportTemplate.SelectionChanged, AddressOf OnSelectionChanged
                    m_TemplatesVM.Add(_ImportTemplate)
                Next
            End If
        Else
            ' With the filter unchecked, only this type's rows are removed and other types stay in
            ' place.
            Dim _ResourceBasedTemplateItem = (From _item In m_TemplatesVM Where _item.TemplateType = StringValue(TemplateType.ResourceBasedAppointmentTemplate) Select _item).ToList()
            For Each _item In _ResourceBasedTemplateItem
                m_TemplatesVM.Remove(_item)
            Next
        End If
        ' Count and status are refreshed after every change, including when the type was just
        ' removed.
        LoadTemplatesData()
    End Sub

    ''' <summary>
    ''' Same replace-then-reload pattern as the resource-based loader, applied to rows typed as the
    ''' non-employee template.
    ''' </summary>
    Private Sub LoadClassTemplateData()
        If IsClassChecked Then
            Dim _ClassTemplateItem = (From _item In m_TemplatesVM Where _item.TemplateType = StringValue(TemplateType.NonEmployeeTemplate) Select _item).ToList()
            For Each _item In _ClassTemplateItem
                m_TemplatesVM.Remove(_item)
            Next

            Dim _ClassItems = (From _RT In _ClassTemplates Order By _RT.Name Select New AppointmentModule.AppointmentTemplateListItem(_RT)).ToList()
            Dim _ClassItemEnabled = (From _NB In _ClassItems Where _NB.IsEnabled = True Select _NB).ToList()

            If m_IsCheckShowAll = True Then
                For Each _Template In _ClassItems
                    Dim _ImportTemplate As New ImportTemplateItems(_Template, StringValue(TemplateType.NonEmployeeTemplate))
                    AddHandler _ImportTemplate.SelectionChanged, AddressOf OnSelectionChanged
                    m_TemplatesVM.Add(_ImportTemplate)
                Next
            Else
                For Each _Template In _ClassItemEnabled
                    Dim _ImportTemplate As New ImportTemplateItems(_Template, StringValue(TemplateType.NonEmployeeTemplate))
                    AddHandler _ImportTemplate.SelectionChanged, AddressOf OnSelectionChanged
                    m_TemplatesVM.Add(_ImportTemplate)
                Next
            End If

        Else
            Dim _ClassTemplateItem = (From _item In m_TemplatesVM Where _item.TemplateType = StringValue(TemplateType.NonEmployeeTemplate) Select _item).ToList()
            For Each _item In _ClassTemplateItem
                m_TemplatesVM.Remove(_item)
            Next
        End If
        LoadTemplatesData()
    End Sub

    ''' <summary>
    ''' Example: with four rows in the list, the status reads "4 Result(s) Found" and import is
    ''' enabled; with none, import is disabled and the no-results message is posted.
    ''' </summary>
    Private Sub LoadTemplatesData()

        ' While the validation error summary is showing, the button state and status line are left
        ' as they are, but the property change is still raised.
        If IsValidationErrorSummaryVisible = False Then
            If m_TemplatesVM.Count = 0 Then
                IsImportButtonEnabled = False
                PostStatusMessage(StringTable.FamilySearch.NoResultsFound)

            Else
                IsImportButtonEnabled = True
                PostStatusMessage(m_TemplatesVM.Count.ToString() + " Result(s) Found")
            End If
        End If

        RaisePropertyChanged("TemplatesVM")

    End Sub

    ''' <summary>
    ''' Rebuilds all five types. The resource-based loader runs last and ends by counting the whole
    ''' list, so the final status covers every type.
    ''' </summary>
    Private Sub GetTemplateDataShowAllChecked()

        LoadAssetTemplateData()
        LoadClassTemplateData()
        LoadHoursofOperationTemplateData()
        LoadNumberBasedTemplateData()
        LoadResourceBasedTemplateData()

    End Sub

    ''' <summary>
    ''' The selection collections are rebuilt before any validation call, so nothing from an earlier
    ''' run remains. The error summary is updated last, whether or not validation passed.
    ''' </summary>
    Private Sub ImportingTemplatesDestinationSelectedClininc()
        ClearAllValidationErrors()
        m_SelectedMappingAppointmentIDs = New List(Of Tuple(Of Integer, Integer?, String))
        Dim _SelectedItems As List(Of ImportTemplateItems) = TemplatesVM.Where(Function(_item) _item.Selected = True).ToList()
        m_SelectedTemplatedIDs = New Dictionary(Of Integer, String)
        m_SelectedAssetIDs = New List(Of Integer)
        m_SelectedResourceBasedIDs = New Dictionary(Of Integer, List(Of Integer))
        m_SelectedNEClassIDs = New List(Of Integer)
        m_SelectedNumberBasedIDs = New List(Of Integer)
        m_SelectedSystemDefinedAppointmentTypeIDs = New List(Of Integer)
        m_SelectedUserDefinedAppointmentTypeIDs = New List(Of Integer)
        _SourceClinicHoursofOperationTemplatedIDAndName = New Dictionary(Of Integer, String)
        _SourceClinicAssetTemplatedIDAndName = New Dictionary(Of Integer, String)
        _SourceClinicNumberbasedTemplatedIDAndName = New Dictionary(Of Integer, String)
        _SourceClinicResourcebasedTemplatedIDAndName = New Dictionary(Of Integer, String)
        _SourceClinicClassTemplatedIDAndName = New Dictionary(Of Integer, String)
        ' These queries replace the empty lists made just above. An item counts only when Checked,
        ' and IsSystemDefined decides which list it joins.
        Me.m_SelectedSystemDefinedAppointmentTypeIDs = (From _Item In Me.m_SelectedAppointmentTypeList Where (_Item.Checked AndAlso _Item.IsSystemDefined) Select _Item.Id()).ToList
        Me.m_SelectedUserDefinedAppointmentTypeIDs = (From _Item In Me.m_SelectedAppointmentTypeList Where (_Item.Checked AndAlso _Item.IsSystemDefined = False) Select _Item.Id()).ToList
        ' Rows whose type matches none of the five strings are ignored. Dictionary.Add throws on a
        ' repeated key, so two selected rows of one type must not share an ID.
        For Each _item In _SelectedItems
            If _item.TemplateType.Equals(StringValue(TemplateType.AssetTemplate)) Then
                m_SelectedAssetIDs.Add(_item.ID)
                _SourceClinicAssetTemplatedIDAndName.Add(_item.ID, _item.TemplateName)
            ElseIf _item.TemplateType.Equals(StringValue(TemplateType.HoursOfOperationTemplate)) Then
                m_SelectedTemplatedIDs.Add(_item.ID, StringValue(TemplateType.HoursOfOperationTemplate))
                _SourceClinicHoursofOperationTemplatedIDAndName.Add(_item.ID, _item.TemplateName)
            ElseIf _item.TemplateType.Equals(StringValue(TemplateType.NumberBasedAppointmentTemplate)) Then
                m_SelectedNumberBasedIDs.Add(_item.ID)
                _SourceClinicNumberbasedTemplatedIDAndName.Add(_item.ID, _item.TemplateName)
            ElseIf _item.TemplateType.Equals(StringValue(TemplateType.ResourceBasedAppointmentTemplate)) Then
                m_SelectedResourceBasedIDs.Add(_item.ID, New List(Of Integer))
                _SourceClinicResourcebasedTemplatedIDAndName.Add(_item.ID, _item.TemplateName)
            ElseIf _item.TemplateType.Equals(StringValue(TemplateType.NonEmployeeTemplate)) Then
                m_SelectedNEClassIDs.Add(_item.ID)
                _SourceClinicClassTemplatedIDAndName.Add(_item.ID, _item.TemplateName)
            End If
        Next
        ' Cleared here; it is refilled only if the number-based path finds user-defined types.
        _UserDefinedAppointmentTypeIDs = New List(Of Integer)
        CheckPreSaveValidation()
        Validate("AtleastSelectOneTemplate")
        ValidateIfAnyTemplateExist()
        ValidateIfAnyTemplateNamesExist()
        ' IsValid reflects all four checks above; on failure, neither setup path runs.
        If IsValid Then
            If m_IsResourceBasedClinic = False Then
                SetUpNumberbasedTemplateData()
            Else
                SetUpResourcebasedTemplateData()
            End If
        End If
        UpdateValidationErrorSummary()

    End Sub

    ''' <summary>
    ''' Loads each selected number-based template and walks its slots, collecting distinct
    ''' appointment types split by IsSystemDefined.
    ''' </summary>
    Private Sub SetUpNumberbasedTemplateData()
        Dim _UserDefinedAppointmentTypelist As New List(Of Model.AppointmentType)
        Dim _SystemDefinedAppointmentTypelist As New List(Of Model.AppointmentType)
        For Each _item In m_SelectedNumberBasedIDs
            Dim _NumberBasedTemplateData As AppointmentSlotTemplate = Tormevo.Model.AppointmentModule.GetAppointmentSlotTemplate(_item)
            For Each _slot In _NumberBasedTemplateData.TimeSlots
                For Each _name In _slot.AppointmentTypes
                    If Not _name.AppointmentType.IsSystemDefined Then
                        ' The ID list is rebuilt for every type seen, and a type is added only if
                        ' no collected type has the same ID. Example: slots listing user-defined
                        ' types 5, 5 and 7 leave two entries, 5 and 7.
                        Dim _UserDefinedAppointmentTypeIDinList As List(Of Integer) = (From _AT In _UserDefinedAppointmentTypelist Select _AT.ID).ToList()
                        If (_UserDefinedAppointmentTypelist.Count > 0) Then
                            If Not _UserDefinedAppointmentTypeIDinList.Contains(_name.AppointmentTypeID) Then
                                _UserDefinedAppointmentTypelist.Add(_name.AppointmentType)
                            End If
                        ElseIf (_UserDefinedAppointmentTypelist.Count = 0) Then
                            _UserDefinedAppointmentTypelist.Add(_name.AppointmentType)
                        End If
                    Else
                        ' System-defined types get the same ID-based dedup; in the empty-list case
                        ' the code skips building the ID list and adds directly.
                        If _SystemDefinedAppointmentTypelist.Count = 0 Then
                            _SystemDefinedAppointmentTypelist.Add(_name.AppointmentType)
                        Else
                            Dim _SystemDefinedAppointmentTypeIDinList As List(Of Integer) = (From _AT In _SystemDefinedAppointmentTypelist Select _AT.ID).ToList()
                            If Not _SystemDefinedAppointmentTypeIDinList.Contains(_name.AppointmentTypeID) Then
                                _SystemDefinedAppointmentTypelist.Add(_name.AppointmentType)
                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' Only system-defined types are validated here, and a failure stops both the popup and the
        ' save.
        ValidateOnSystemAppointments(_SystemDefinedAppointmentTypelist)

        If IsValid Then
            If _UserDefinedAppointmentTypelist.Count > 0 Then
                ' A new mapping list is started on each run, so earlier mappings do not carry
                ' over.
                m_MappingAppointmentTypes = New List(Of MappingAppoitmentTypeItems)
                _UserDefinedAppointmentTypeIDs = (From _AT In _UserDefinedAppointmentTypelist Select _AT.ID).ToList()
                For Each _item In _UserDefinedAppointmentTypelist
                    ' Each mapping row is tied to the destination clinic's ID and reports edits
                    ' and deletions back through the two handlers.
                    Dim _mappingItems As New MappingAppoitmentTypeItems(_item, SelectedDestinationClinic.ID())
                    AddHandler _mappingItems.UserDefinedAppointmentTypeChanged, AddressOf OnUserDefinedAppointmentTypeChanged
                    AddHandler _mappingItems.UserDefinedAppointmentTypeDeleteChanged, AddressOf OnUserDefinedAppointmentTypeDeleteChanged
                    MappingAppointmentTypes.Add(_mappingItems)
                Next
                RaisePropertyChanged("MappingAppointmentTypes")
                ' The popup lets the user map user-defined types before saving; when there are
                ' none, saving continues directly.
                ShowPopup = True
            Else
                ContinueSave()
            End If
        End If
    End Sub

#End Region

End Class

' Keeps the day and week appointment template lists that a view binds to, for one template
' category and the current clinic. The constructor fetches the category's active templates once
' into a shared cache and splits them by duration type into two lists sorted by name. The ShowAll
' flags switch either list between that active cache and a full list, which is fetched on first
' use and then kept. After a template is saved, UpdateTemplateList patches the bound list, the
' active cache and any full list already loaded, so all of them agree without a reload. Outside
' the constructor, list changes usually replace the collection object and then raise
' PropertyChanged for it, so bindings pick up the new instance.
Imports System.Collections.ObjectModel
Imports Tormevo.Model.AppointmentModule
Imports Tormevo.Model

''' <summary>
''' One instance serves a single TemplateType for its whole lifetime. m_TemplateType is set only in
''' the constructor, so every cache below belongs to that one category.
''' </summary>
Public Class ManageTemplateList
    Inherits ViewModelBase

#Region "Properties & Attributes"

    ''' <summary>
    ''' Most changes rebuild this as a new collection instead of editing it. Code holding an earlier
    ''' reference from DayTemplates should read the property again after a PropertyChanged for it.
    ''' </summary>
    Private m_DayTemplates As ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)
    ''' <summary>
    ''' With ShowAllDayTemplates off, this holds wrappers for day templates taken from the active
    ''' cache. With it on, it holds wrappers for the full day list.
    ''' </summary>
    Public ReadOnly Property DayTemplates As ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)
        Get
            Return m_DayTemplates
        End Get
    End Property
    ''' <summary>
    ''' Week counterpart of m_DayTemplates, built and replaced in the same way.
    ''' </summary>
    Private m_WeekTemplates As ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)
    Public ReadOnly Property WeekTemplates As ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)
        Get
            Return m_WeekTemplates
        End Get
    End Property

    ''' <summary>
    ''' Starts False, so both lists are first built from the active cache.
    ''' </summary>
    Private m_ShowAllDayTemplates As Boolean
    Private m_ShowAllWeekTemplates As Boolean
    Private m_ShowAllMonthTemplates As Boolean
    ''' <summary>
    ''' Not cleared when a list is rebuilt. After a ShowAll toggle wraps the templates anew, it can
    ''' point to an item that is no longer in either collection.
    ''' </summary>
    Private m_SelectedTemplate As AppointmentModule.AppointmentTemplateListItem
    Public Property SelectedTemplate As AppointmentModule.AppointmentTemplateListItem
        Get
            Return m_SelectedTemplate
        End Get
        Set(value As AppointmentModule.AppointmentTemplateListItem)
            ' There is no comparison with the old value, so assigning the same item again still
            ' raises both the PropertyChanged and the SelectedTemplateItemChanged notification.
            m_SelectedTemplate = value
            RaisePropertyChanged("SelectedTemplate")
            RaiseEvent SelectedTemplateItemChanged()
        End Set
    End Property

#End Region
#Region "Events"

    ''' <summary>
    ''' Raised on every assignment to SelectedTemplate, including the one UpdateTemplateList makes
    ''' after it adds a template.
    ''' </summary>
    Public Event SelectedTemplateItemChanged()
    ''' <summary>
    ''' Raised only when IsDayTemplate or IsWeekTemplate goes from False to True. Turning a flag off
    ''' raises nothing.
    ''' </summary>
    Public Event TemplateListExpansionChanged()

#End Region
#Region "Attributes"

    ''' <summary>
    ''' Cache of the category's active templates, filled by GetActiveTemplates. The active-only
    ''' lists filter it, the name check searches it, and UpdateTemplateList adds, renames and
    ''' removes entries to keep it in step with saves.
    ''' </summary>
    Private m_AllActiveTemplates As List(Of Model.AppointmentTemplateListItem)
    ''' <summary>
    ''' Full day list. It stays Nothing until GetDayTemplates first runs with IsActiveOnly False.
    ''' Once loaded, it is reused for the rest of the instance's life and kept current by
    ''' UpdateTemplateList and SyncCachedTemplate rather than fetched again.
    ''' </summary>
    Private m_AllDayTemplates As List(Of Model.AppointmentTemplateListItem)
    ''' <summary>
    ''' Week counterpart of m_AllDayTemplates, loaded lazily by GetWeekTemplates under the same
    ''' rule.
    ''' </summary>
    Private m_AllWeekTemplates As List(Of Model.AppointmentTemplateListItem)
    ''' <summary>
    ''' The day list starts expanded and the week list collapsed. Turning either flag on clears the
    ''' other, so at most one is True, although both can be False.
    ''' </summary>
    Private m_IsDayTemplate As Boolean = True
    Private m_IsWeekTemplate As Boolean = False
    ''' <summary>
    ''' Picks which model fetch functions the load methods call. It is also passed to the model's
    ''' duplicate-name check.
    ''' </summary>
    Private m_TemplateType As TemplateType
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Loads the active cache and both lists right away, so the model calls for the current clinic
    ''' run during construction. Tormevo.Model.Clinic.Current is read here, so it has to be
    ''' available before an instance is created.
    ''' </summary>
    Public Sub New(TemplateOption As TemplateType)
        m_TemplateType = TemplateOption
        GetActiveTemplates(TemplateOption)
    End Sub

    Public Property ShowAllDayTemplates As Boolean
        Get
            Return m_ShowAllDayTemplates
        End Get
        Set(value As Boolean)
            ' The old value is passed as IsActiveOnly, which is the opposite of the new value.
            ' Turning the flag on passes False and shows the full day list; turning it off passes
            ' True and filters the active cache again. Assigning the current value skips the
            ' rebuild.
            If m_ShowAllDayTemplates <> value Then GetDayTemplates(m_TemplateType, m_ShowAllDayTemplates)
            m_ShowAllDayTemplates = value
            ' DayTemplates is raised with the flag because GetDayTemplates replaced the collection
            ' but does not raise anything itself. Both names are raised even when the value did
            ' not change.
            RaisePropertyChanged("ShowAllDayTemplates", "DayTemplates")
        End Set
    End Property

    Public Property ShowAllWeekTemplates As Boolean
        Get
            Return m_ShowAllWeekTemplates
        End Get
        Set(value As Boolean)
            ' Same inversion as the day setter: switching on passes False and shows the full week
            ' list, and switching off passes True.
            If m_ShowAllWeekTemplates <> value Then GetWeekTemplates(m_TemplateType, m_ShowAllWeekTemplates)
            m_ShowAllWeekTemplates = value
            ' WeekTemplates is announced here because GetWeekTemplates swaps the collection
            ' silently.
            RaisePropertyChanged("ShowAllWeekTemplates", "WeekTemplates")
        End Set
    End Property

    Public Property IsDayTemplate As Boolean
        Get
            Return m_IsDayTemplate
        End Get
        Set(value As Boolean)
            ' Only a change from False to True clears the week flag and raises
            ' TemplateListExpansionChanged. Setting False, or setting True when the flag is
            ' already True, just stores the value. For example, with day True and week False,
            ' setting IsDayTemplate to False leaves both False and raises no event.
            If Not m_IsDayTemplate AndAlso value Then
                m_IsDayTemplate = value
                m_IsWeekTemplate = False
                RaiseEvent TemplateListExpansionChanged()
            Else : m_IsDayTemplate = value
            End If
            ' Both names are raised in every case, since the week flag may have just been cleared.
            RaisePropertyChanged("IsDayTemplate", "IsWeekTemplate")
        End Set
    End Property

    Public Property IsWeekTemplate As Boolean
        Get
            Return m_IsWeekTemplate
        End Get
        Set(value As Boolean)
            ' Mirror of IsDayTemplate: turning the week flag on clears the day flag and raises the
            ' expansion event, and any other assignment only stores the value.
            If Not m_IsWeekTemplate AndAlso value Then
                m_IsWeekTemplate = value
                m_IsDayTemplate = False
                RaiseEvent TemplateListExpansionChanged()
            Else : m_IsWeekTemplate = value
            End If
            RaisePropertyChanged("IsWeekTemplate", "IsDayTemplate")
        End Set
    End Property

    ''' <summary>
    ''' Fills m_AllActiveTemplates and rebuilds both bound lists from it. The cases differ only in
    ''' the model function that fetches the active templates for the current clinic. It raises no
    ''' PropertyChanged itself, so callers that use it after construction are responsible for
    ''' notifying and for keeping the list they did not mean to change.
    ''' </summary>
    Private Sub GetActiveTemplates(TemplateOption As TemplateType)
        ' A TemplateType matching none of these five cases changes nothing here. During
        ' construction, that leaves the cache and both lists as Nothing.
        Select Case TemplateOption
            Case TemplateType.Asset

                m_AllActiveTemplates = GetActiveAssetTemplatesListByClinicID(Tormevo.Model.Clinic.Current.ID)

                ' Day and week lists come from the same cache, filtered by duration type, sorted
                ' by name and wrapped one by one. Templates of any other duration type stay in the
                ' cache but appear in neither list.
                m_DayTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _RT In m_AllActiveTemplates
                                                                              Where _RT.AppointmentTemplateDurationTypeID = AppointmentTemplateDurationType.Day
                                                                              Order By _RT.Name
                                                                              Select New AppointmentModule.AppointmentTemplateListItem(_RT)).ToList)

                m_WeekTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _RT In m_AllActiveTemplates
                                                                              Where _RT.AppointmentTemplateDurationTypeID = AppointmentTemplateDurationType.Week
                                                                              Order By _RT.Name
                                                                              Select New AppointmentModule.AppointmentTemplateListItem(_RT)).ToList)
            Case TemplateType.ClinicHours

                ' Only this fetch differs from the Asset case; the split into day and week lists
                ' that follows is the same.
                m_AllActiveTemplates = GetAllActiveClinicHoursTemplatesList(Tormevo.Model.Clinic.Current.ID)

                m_DayTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _RT In m_AllActiveTemplates
                                                                              Where _RT.AppointmentTemplateDurationTypeID = AppointmentTemplateDurationType.Day
                                                                              Order By _RT.Name
                                                                              Select New AppointmentModule.AppointmentTemplateListItem(_RT)).ToList)

                m_WeekTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _RT In m_AllActiveTemplates
                                                                              Where _RT.AppointmentTemplateDurationTypeID = AppointmentTemplateDurationType.Week
                                                                              Order By _RT.Name
                                                                              Select New AppointmentModule.AppointmentTemplateListItem(_RT)).ToList)
            Case TemplateType.Number

                m_AllActiveTemplates = GetActiveNumberBasedAppointmentTemplates(Tormevo.Model.Clinic.Current.ID)

                m_DayTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _RT In m_AllActiveTemplates
                                                                              Where _RT.AppointmentTemplateDurationTypeID = AppointmentTemplateDurationType.Day
                                                                              Order By _RT.Name
                                                                              Select New AppointmentModule.AppointmentTemplateListItem(_RT)).ToList)

                m_WeekTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _RT In m_AllActiveTemplates
                                                                              Where _RT.AppointmentTemplateDurationTypeID = AppointmentTemplateDurationType.Week
                                                                              Order By _RT.Name
                                                                              Select New AppointmentModule.AppointmentTemplateListItem(_RT)).ToList)
            Case TemplateType.Resource

                m_AllActiveTemplates = GetActiveResourceBasedAppointmentTemplates(Tormevo.Model.Clinic.Current.ID)

                m_DayTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _RT In m_AllActiveTemplates
                                                                              Where _RT.AppointmentTemplateDurationTypeID = AppointmentTemplateDurationType.Day
                                                                              Order By _RT.Name
                                                                              Select New AppointmentModule.AppointmentTemplateListItem(_RT)).ToList)

                m_WeekTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _RT In m_AllActiveTemplates
                                                                              Where _RT.AppointmentTemplateDurationTypeID = AppointmentTemplateDurationType.Week
                                                                              Order By _RT.Name
                                                                              Select New AppointmentModule.AppointmentTemplateListItem(_RT)).ToList)
            Case TemplateType.NutritionEducationClass

                m_AllActiveTemplates = GetActiveNutritionEducationClassTemplatesListByClinicID(Tormevo.Model.Clinic.Current.ID)

                m_DayTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _RT In m_AllActiveTemplates
                                                                              Where _RT.AppointmentTemplateDurationTypeID = AppointmentTemplateDurationType.Day
                                                                              Order By _RT.Name
                                                                              Select New AppointmentModule.AppointmentTemplateListItem(_RT)).ToList)

                m_WeekTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _RT In m_AllActiveTemplates
                                                                              Where _RT.AppointmentTemplateDurationTypeID = AppointmentTemplateDurationType.Week
                                                                              Order By _RT.Name
                                                                              Select New AppointmentModule.AppointmentTemplateListItem(_RT)).ToList)
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds m_DayTemplates in one of two modes. With IsActiveOnly True it filters the active
    ''' cache down to day templates. With False it shows the full day list, fetching that list from
    ''' the model on first use. The ShowAllDayTemplates setter always passes the argument, so the
    ''' default of True is not what it relies on.
    ''' </summary>
    Private Sub GetDayTemplates(TemplateOption As TemplateType, Optional IsActiveOnly As Boolean = True)
        Select Case TemplateOption
            Case TemplateType.Asset
                If IsActiveOnly Then
                    m_DayTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _T In m_AllActiveTemplates
                                                                                  Where _T.AppointmentTemplateDurationTypeID = AppointmentTemplateDurationType.Day
                                               Order By _T.Name
                                               Select New AppointmentModule.AppointmentTemplateListItem(_T)).ToList)
                Else

                    ' The fetch runs only while m_AllDayTemplates is Nothing. Later calls reuse
                    ' the list, including entries UpdateTemplateList put there, so toggling
                    ' ShowAll off and on again does not query the model a second time.
                    If m_AllDayTemplates Is Nothing Then m_AllDayTemplates = GetAssetTemplatesListByClinicIDAndDurationType(Tormevo.Model.Clinic.Current.ID, 1, False)

                    ' No duration filter is needed because this list was fetched for day templates
                    ' alone. Each call wraps the models anew instead of reusing the earlier
                    ' wrappers.
                    m_DayTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _T In m_AllDayTemplates
                                                                                  Order By _T.Name
                                                                                    Select New AppointmentModule.AppointmentTemplateListItem(_T)).ToList)
                End If

            Case TemplateType.ClinicHours
                If IsActiveOnly Then
                    ' Gives the same result as the other cases, but written with FindAll and
                    ' method syntax. The outer query only copies the list that is already sorted.
                    m_DayTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _Item In m_AllActiveTemplates.FindAll(Function(template) template.AppointmentTemplateDurationTypeID = AppointmentTemplateDurationType.Day).OrderBy(Function(_T) _T.Name).Select(Function(_T) New AppointmentModule.AppointmentTemplateListItem(_T)).ToList
                                                                                  Select _Item).ToList)
                Else
                    ' This ClinicHours fetch takes the clinic ID and the duration argument only,
                    ' without the third argument the other types pass.
                    If m_AllDayTemplates Is Nothing Then m_AllDayTemplates = GetAllClinicHoursTemplatesListByDurationType(Tormevo.Model.Clinic.Current.ID, 1)
                    m_DayTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _T In m_AllDayTemplates
                                                                                  Order By _T.Name
                                                                                Select New AppointmentModule.AppointmentTemplateListItem(_T)).ToList)
                End If

            Case TemplateType.Number
                If IsActiveOnly Then
                    m_DayTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _T In m_AllActiveTemplates
                                                                                  Where _T.AppointmentTemplateDurationTypeID = AppointmentTemplateDurationType.Day
                                                                                  Order By _T.Name
                                                                                  Select New AppointmentModule.AppointmentTemplateListItem(_T)).ToList)
                Else
                    If m_AllDayTemplates Is Nothing Then m_AllDayTemplates = GetNumberBasedAppointmentTemplateList(Tormevo.Model.Clinic.Current.ID, 1, False)
                    m_DayTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _T In m_AllDayTemplates
                                                                                  Order By _T.Name
                                                                                  Select New AppointmentModule.AppointmentTemplateListItem(_T)).ToList)
                End If

            Case TemplateType.Resource
                If IsActiveOnly Then
                    m_DayTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _T In m_AllActiveTemplates
                                                                                  Where _T.AppointmentTemplateDurationTypeID = AppointmentTemplateDurationType.Day
                                                                                  Order By _T.Name
                                                                                  Select New AppointmentModule.AppointmentTemplateListItem(_T)).ToList)
                Else
                    If m_AllDayTemplates Is Nothing Then m_AllDayTemplates = GetResourceBasedAppointmentTemplateList(Tormevo.Model.Clinic.Current.ID, 1, False)
                    m_DayTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _T In m_AllDayTemplates
                                                                                  Order By _T.Name
                                                                                  Select New AppointmentModule.AppointmentTemplateListItem(_T)).ToList)
                End If
            Case TemplateType.NutritionEducationClass
                If IsActiveOnly Then
                    ' Nutrition class templates are fetched again from the model instead of
                    ' filtered from the cache. The week list that GetActiveTemplates rebuilds
                    ' along the way is put back, so the bound week list stays as it was.
                    Dim _WeekTemplates = m_WeekTemplates
                    ' Besides the cache, this call also replaces m_DayTemplates, which the
                    ' statement two lines down overwrites anyway. Because the cache is fetched
                    ' again, anything UpdateTemplateList added to it is replaced by what the model
                    ' now returns.
                    GetActiveTemplates(TemplateOption)
                    m_WeekTemplates = _WeekTemplates
                    m_DayTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _T In m_AllActiveTemplates
                                                                                  Where _T.AppointmentTemplateDurationTypeID = AppointmentTemplateDurationType.Day
                                                                                  Order By _T.Name
                                                                                  Select New AppointmentModule.AppointmentTemplateListItem(_T)).ToList)
                Else
                    ' Loaded once, like the other types' full lists, and then kept for reuse.
                    If m_AllDayTemplates Is Nothing Then m_AllDayTemplates = GetNutritionEducationClassTemplatesListByClinicIDAndDurationType(Tormevo.Model.Clinic.Current.ID, 1, False)
                    m_DayTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _T In m_AllDayTemplates
                                                                                  Order By _T.Name
                                                                                  Select New AppointmentModule.AppointmentTemplateListItem(_T)).ToList)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Week counterpart of GetDayTemplates. It has the same two modes and the same one-time lazy
    ''' load, here into m_AllWeekTemplates.
    ''' </summary>
    Private Sub GetWeekTemplates(TemplateOption As TemplateType, Optional IsActiveOnly As Boolean = True)
        Select Case TemplateOption
            Case TemplateType.Asset
                If IsActiveOnly Then
                    m_WeekTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _T In m_AllActiveTemplates
                                                                                  Where _T.AppointmentTemplateDurationTypeID = AppointmentTemplateDurationType.Week
                                                                                  Order By _T.Name
                                                                                  Select New AppointmentModule.AppointmentTemplateListItem(_T)).ToList)
                Else
                    If m_AllWeekTemplates Is Nothing Then m_AllWeekTemplates = GetAssetTemplatesListByClinicIDAndDurationType(Tormevo.Model.Clinic.Current.ID, 2, False)
                    m_WeekTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _T In m_AllWeekTemplates
                                                                                  Order By _T.Name
                                                                                  Select New AppointmentModule.AppointmentTemplateListItem(_T)).ToList)
                End If

            Case TemplateType.ClinicHours
                If IsActiveOnly Then
                    ' The extra Order By runs on wrappers that are already in name order, so the
                    ' order stays the same.
                    m_WeekTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _Item In m_AllActiveTemplates.FindAll(Function(template) template.AppointmentTemplateDurationTypeID = AppointmentTemplateDurationType.Week).OrderBy(Function(_T) _T.Name).Select(Function(_T) New AppointmentModule.AppointmentTemplateListItem(_T)).ToList
                                                                                  Select _Item
                                                                                  Order By _Item.Name).ToList)
                Else
                    If m_AllWeekTemplates Is Nothing Then m_AllWeekTemplates = GetAllClinicHoursTemplatesListByDurationType(Tormevo.Model.Clinic.Current.ID, 2)
                    m_WeekTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _T In m_AllWeekTemplates
                                                                                  Order By _T.Name
                                                                                    Select New AppointmentModule.AppointmentTemplateListItem(_T)).ToList)
                End If

            Case TemplateType.Number
                If IsActiveOnly Then
                    m_WeekTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _T In m_AllActiveTemplates
                                                                                  Where _T.AppointmentTemplateDurationTypeID = AppointmentTemplateDurationType.Week
                                                                                  Order By _T.Name
                                                                                  Select New AppointmentModule.AppointmentTemplateListItem(_T)).ToList)
                Else
                    If m_AllWeekTemplates Is Nothing Then m_AllWeekTemplates = GetNumberBasedAppointmentTemplateList(Tormevo.Model.Clinic.Current.ID, 2, False)
                    m_WeekTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _T In m_AllWeekTemplates
                                                                                  Order By _T.Name
                                                                                  Select New AppointmentModule.AppointmentTemplateListItem(_T)).ToList)
                End If

            Case TemplateType.Resource
                If IsActiveOnly Then
                    m_WeekTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _T In m_AllActiveTemplates
                                                                                  Where _T.AppointmentTemplateDurationTypeID = AppointmentTemplateDurationType.Week
                                                                                  Order By _T.Name
                                                                                  Select New AppointmentModule.AppointmentTemplateListItem(_T)).ToList)
                Else
                    If m_AllWeekTemplates Is Nothing Then m_AllWeekTemplates = GetResourceBasedAppointmentTemplateList(Tormevo.Model.Clinic.Current.ID, 2, False)
                    m_WeekTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _T In m_AllWeekTemplates
                                                                                  Order By _T.Name
                                                                                Select New AppointmentModule.AppointmentTemplateListItem(_T)).ToList)
                End If
            Case TemplateType.NutritionEducationClass
                If IsActiveOnly Then
                    ' As in the day case, this reloads all active nutrition class templates and
                    ' puts the bound day list back afterwards.
                    Dim _DayTemplates = m_DayTemplates
                    ' The fetch again replaces the cache and both lists. The saved day list is put
                    ' back next, and the week list is rebuilt from the fresh cache.
                    GetActiveTemplates(TemplateOption)
                    m_DayTemplates = _DayTemplates
                    ' Built straight from the query without ToList. The ObservableCollection
                    ' constructor copies the items from the sequence either way.
                    m_WeekTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _T In m_AllActiveTemplates.FindAll(Function(template) template.AppointmentTemplateDurationTypeID = AppointmentTemplateDurationType.Week)
                                                                                  Order By _T.Name
                                                                                  Select New AppointmentModule.AppointmentTemplateListItem(_T)))
                Else
                    ' First use of the full week list for this type fetches it. After that, the
                    ' cached list is only re-wrapped and sorted.
                    If m_AllWeekTemplates Is Nothing Then m_AllWeekTemplates = GetNutritionEducationClassTemplatesListByClinicIDAndDurationType(Tormevo.Model.Clinic.Current.ID, 2, False)
                    m_WeekTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)((From _T In m_AllWeekTemplates
                                                                                  Order By _T.Name
                                                                                  Select New AppointmentModule.AppointmentTemplateListItem(_T)).ToList)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Returns True when the name is already in use. It first does a case-insensitive search of the
    ''' active cache, which also sees templates added through UpdateTemplateList, and only then asks
    ''' the model for this template type and clinic. Name must not be Nothing, because ToLower is
    ''' called on it.
    ''' </summary>
    Public Function CheckIfTemplateNameIsAlreadyExists(Name As String) As Boolean
        ' Both sides are lower-cased before comparing, so "Clinic A" matches "clinic a". A name
        ' found only outside the active cache is left to the model check below.
        If m_AllActiveTemplates.Any(Function(_T) String.Equals(Name.ToLower, _T.Name.ToLower)) Then
            Return True
        Else
            ' The name passed to the model is already lower-cased, so the model receives the same
            ' form that was compared locally.
            Return Tormevo.Model.AppointmentModule.CheckIfTemplateNameIsAlreadyExists(Name.ToLower, m_TemplateType, Tormevo.Model.Clinic.Current.ID)
        End If
    End Function

    ''' <summary>
    ''' Applies one saved template to the caches and the bound list without a reload. The duration
    ''' type picks the day or week side, and the matching ShowAll flag decides whether the template
    ''' is looked up in the full list or in the bound active list. A template that is not found is
    ''' added and selected; one that is found is renamed, enabled or disabled in place, and the list
    ''' is sorted by name again. Any duration type other than Day takes the week path.
    ''' </summary>
    Public Sub UpdateTemplateList(TemplateItem As AppointmentModule.AppointmentTemplateListItem)

        Dim ExistingItem As AppointmentModule.AppointmentTemplateListItem = Nothing

        If TemplateItem.AppointmentTemplateDurationTypeID = AppointmentTemplateDurationType.Day Then
            ' When the full view is on, the setter has already run GetDayTemplates with False.
            ' That load is what fills m_AllDayTemplates for the lookup below.
            If (ShowAllDayTemplates) Then
                ' The wrapper is built around the cached model, which still holds the values from
                ' before this save. SingleOrDefault throws if two cached entries share the ID, and
                ' returns Nothing for a new template.
                ExistingItem = (From _T In m_AllDayTemplates
                                Where _T.ID = TemplateItem.ID).Select(Function(_T) New AppointmentModule.AppointmentTemplateListItem(_T)).SingleOrDefault
                If ExistingItem Is Nothing Then
                    ' A new template is added to the full list, the active cache and the bound
                    ' list, whatever its IsEnabled value.
                    m_AllDayTemplates.Add(TemplateItem.AppointmentTemplateListItemModel)
                    m_AllActiveTemplates.Add(TemplateItem.AppointmentTemplateListItemModel)
                    m_DayTemplates.Add(TemplateItem)
                    ' The item is appended first, then the collection is replaced by a copy sorted
                    ' by name. That puts the new template in alphabetical position, which is why
                    ' DayTemplates has to be announced again.
                    m_DayTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)(m_DayTemplates.OrderBy(Function(_T) _T.Name).ToList)
                    RaisePropertyChanged("DayTemplates")


                    ' Selecting the new item raises SelectedTemplateItemChanged. The Return then
                    ' skips the update path below.
                    SelectedTemplate = TemplateItem
                    Return
                End If

                ' Only two kinds of change are applied: a name change beyond letter case, or a
                ' change to IsEnabled. Renaming "Morning" to "morning" leaves every list
                ' untouched.
                If Not String.Equals(ExistingItem.Name.ToLower, TemplateItem.Name.ToLower) OrElse Not Object.Equals(ExistingItem.IsEnabled, TemplateItem.IsEnabled) Then
                    Dim _AppointmentTemplateListItem As AppointmentModule.AppointmentTemplateListItem

                    ' The active cache follows IsEnabled. Going from disabled to enabled adds the
                    ' model, enabled to disabled removes the cached entry, enabled on both sides
                    ' renames it, and disabled on both sides leaves the cache alone. Single throws
                    ' unless the active cache holds exactly one entry with that ID.
                    If ExistingItem.IsEnabled = Not True AndAlso TemplateItem.IsEnabled = True Then
                        m_AllActiveTemplates.Add(TemplateItem.AppointmentTemplateListItemModel)
                    ElseIf ExistingItem.IsEnabled = True AndAlso TemplateItem.IsEnabled = Not True Then
                        Dim _AppointmentTemplateListItem_Model = m_AllActiveTemplates.Where(Function(_T) _T.ID = TemplateItem.ID).Single
                        m_AllActiveTemplates.Remove(_AppointmentTemplateListItem_Model)
                    ElseIf ExistingItem.IsEnabled AndAlso TemplateItem.IsEnabled Then
                        Dim _ActiveModel = m_AllActiveTemplates.Where(Function(_T) _T.ID = TemplateItem.ID).Single
                        _ActiveModel.Name = TemplateItem.Name
                    End If

                    ' The bound list was built from the full day list, so the shown item is
                    ' expected to be there; Single throws if it is not. The item is updated in
                    ' place before the list is sorted again.
                    _AppointmentTemplateListItem = m_DayTemplates.Where(Function(_T) _T.ID = TemplateItem.ID).Single
                    _AppointmentTemplateListItem.Name = TemplateItem.Name
                    _AppointmentTemplateListItem.IsEnabled = TemplateItem.IsEnabled

                    ' The cached model is updated only here, after the checks above have read the
                    ' old values through ExistingItem.
                    Dim AppointmentTemplateListItemModel = m_AllDayTemplates.Where(Function(_T) _T.ID = TemplateItem.ID).Single
                    AppointmentTemplateListItemModel.Name = TemplateItem.Name
                    AppointmentTemplateListItemModel.IsEnabled = TemplateItem.IsEnabled
                    ' Sorted again because the name may have changed. The collection is replaced,
                    ' so it is announced.
                    m_DayTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)(m_DayTemplates.OrderBy(Function(_T) _T.Name).ToList)
                    RaisePropertyChanged("DayTemplates")
                End If
            Else
                ' Without ShowAll, the bound list holds templates taken from the active cache, so
                ' it is searched directly. A disabled template that is not shown falls into the
                ' branch for new templates.
                ExistingItem = m_DayTemplates.SingleOrDefault(Function(T) T.ID = TemplateItem.ID)
                If ExistingItem Is Nothing Then
                    ' If the full day list was ever loaded, it learns of the template here too, so
                    ' switching ShowAll on later still shows it. When that list was never loaded,
                    ' this call does nothing.
                    SyncCachedTemplate(m_AllDayTemplates, TemplateItem)
                    m_AllActiveTemplates.Add(TemplateItem.AppointmentTemplateListItemModel)
                    m_DayTemplates.Add(TemplateItem)
                    m_DayTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)(m_DayTemplates.OrderBy(Function(_T) _T.Name).ToList)
                    RaisePropertyChanged("DayTemplates")

                    SelectedTemplate = TemplateItem
                    Return
                End If

                ' A template that stays enabled is renamed in the bound list and in the active
                ' cache. The bound item is changed directly, and the sort below moves it to its
                ' new place.
                If ExistingItem.IsEnabled AndAlso TemplateItem.IsEnabled Then
                    Dim AppointmentTemplateListItemModel As Model.AppointmentTemplateListItem

                    ExistingItem.Name = TemplateItem.Name

                    AppointmentTemplateListItemModel = m_AllActiveTemplates.Where(Function(_T) _T.ID = TemplateItem.ID).Single
                    AppointmentTemplateListItemModel.Name = TemplateItem.Name

                ElseIf ExistingItem.IsEnabled AndAlso Not TemplateItem.IsEnabled Then

                    ' Disabling removes the template from both the bound list and the active
                    ' cache, so the active-only view stops showing it. A template that was not
                    ' enabled before changes neither list.
                    m_DayTemplates.Remove(ExistingItem)

                    Dim AppointmentTemplateListItemModel = m_AllActiveTemplates.Where(Function(_T) _T.ID = TemplateItem.ID).Single

                    m_AllActiveTemplates.Remove(AppointmentTemplateListItemModel)

                End If
                ' The full-list cache is updated only now, since it may share the model that
                ' ExistingItem reads and the checks above need the old values.
                SyncCachedTemplate(m_AllDayTemplates, TemplateItem)

                ' The list is rebuilt and announced even when neither branch above changed
                ' anything.
                m_DayTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)(m_DayTemplates.OrderBy(Function(_T) _T.Name).ToList)
                RaisePropertyChanged("DayTemplates")
            End If


        Else
            ' The week side repeats the day logic, using m_AllWeekTemplates, m_WeekTemplates and
            ' ShowAllWeekTemplates in place of the day members.
            If ShowAllWeekTemplates Then
                Dim _AllWeekTemplates = From _T In m_AllWeekTemplates
                                        Where _T.ID = TemplateItem.ID
                ' Wraps the cached week model as it was before this save. The result is Nothing
                ' when the template is new, and SingleOrDefault throws on a duplicated ID.
                ExistingItem = _AllWeekTemplates.Select(Function(_T) New AppointmentModule.AppointmentTemplateListItem(_T)).SingleOrDefault
                If ExistingItem Is Nothing Then

                    ' As on the day side, a new week template goes into the full list, the active
                    ' cache and the bound list regardless of IsEnabled.
                    m_AllWeekTemplates.Add(TemplateItem.AppointmentTemplateListItemModel)
                    m_AllActiveTemplates.Add(TemplateItem.AppointmentTemplateListItemModel)

                    m_WeekTemplates.Add(TemplateItem)
                    m_WeekTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)(m_WeekTemplates.OrderBy(Function(_T) _T.Name).ToList)
                    RaisePropertyChanged("WeekTemplates")

                    ' The new week template becomes the selection, which raises
                    ' SelectedTemplateItemChanged before returning.
                    SelectedTemplate = TemplateItem
                    Return
                End If

                ' Same test as on the day side: a name change that ignores letter case, or an
                ' IsEnabled change.
                If Not String.Equals(ExistingItem.Name.ToLower, TemplateItem.Name.ToLower) OrElse Not Object.Equals(ExistingItem.IsEnabled, TemplateItem.IsEnabled) Then
                    Dim _AppointmentTemplateListItem As AppointmentModule.AppointmentTemplateListItem
                    Dim AppointmentTemplateListItemModel As Model.AppointmentTemplateListItem

                    ' The active cache is kept in step exactly as for day templates, and Single
                    ' throws unless there is one matching entry.
                    If ExistingItem.IsEnabled = Not True AndAlso TemplateItem.IsEnabled = True Then
                        m_AllActiveTemplates.Add(TemplateItem.AppointmentTemplateListItemModel)
                    ElseIf ExistingItem.IsEnabled = True AndAlso TemplateItem.IsEnabled = Not True Then
                        Dim AppointmentTemplateListItem_Model = m_AllActiveTemplates.Where(Function(_T) _T.ID = TemplateItem.ID).Single
                        m_AllActiveTemplates.Remove(AppointmentTemplateListItem_Model)
                    ElseIf ExistingItem.IsEnabled AndAlso TemplateItem.IsEnabled Then
                        Dim _ActiveModel = m_AllActiveTemplates.Where(Function(_T) _T.ID = TemplateItem.ID).Single
                        _ActiveModel.Name = TemplateItem.Name
                    End If

                    ' Updated in place before the sort; Single expects the template to be in the
                    ' bound list built from the full week list.
                    _AppointmentTemplateListItem = m_WeekTemplates.Where(Function(_T) _T.ID = TemplateItem.ID).Single
                    _AppointmentTemplateListItem.Name = TemplateItem.Name
                    _AppointmentTemplateListItem.IsEnabled = TemplateItem.IsEnabled
                    ' The full week list is updated only after the checks that read the old
                    ' values.
                    AppointmentTemplateListItemModel = m_AllWeekTemplates.Where(Function(_T) _T.ID = TemplateItem.ID).Single
                    AppointmentTemplateListItemModel.Name = TemplateItem.Name
                    AppointmentTemplateListItemModel.IsEnabled = TemplateItem.IsEnabled
                    m_WeekTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)(m_WeekTemplates.OrderBy(Function(_T) _T.Name).ToList)
                    RaisePropertyChanged("WeekTemplates")
                End If
            Else
                ' Searches the bound week list, which in this mode comes from the active cache.
                ' Anything not found is added as new and selected.
                ExistingItem = m_WeekTemplates.SingleOrDefault(Function(T) T.ID = TemplateItem.ID)
                If ExistingItem Is Nothing Then
                    ' Keeps the full week list current if it has been loaded, so a later ShowAll
                    ' view includes this template.
                    SyncCachedTemplate(m_AllWeekTemplates, TemplateItem)
                    m_AllActiveTemplates.Add(TemplateItem.AppointmentTemplateListItemModel)
                    m_WeekTemplates.Add(TemplateItem)
                    m_WeekTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)(m_WeekTemplates.OrderBy(Function(_T) _T.Name).ToList)
                    RaisePropertyChanged("WeekTemplates")

                    SelectedTemplate = TemplateItem
                    Return
                End If

                ' A template that stays enabled is renamed in place in the bound list and in the
                ' active cache.
                If ExistingItem.IsEnabled AndAlso TemplateItem.IsEnabled Then
                    Dim AppointmentTemplateListItemModel As Model.AppointmentTemplateListItem

                    ExistingItem.Name = TemplateItem.Name

                    AppointmentTemplateListItemModel = m_AllActiveTemplates.Where(Function(_T) _T.ID = TemplateItem.ID).Single
                    AppointmentTemplateListItemModel.Name = TemplateItem.Name

                ElseIf ExistingItem.IsEnabled AndAlso Not TemplateItem.IsEnabled Then
                    ' A template that is being disabled leaves both the bound list and the active
                    ' cache.
                    m_WeekTemplates.Remove(ExistingItem)

                    Dim AppointmentTemplateListItemModel = m_AllActiveTemplates.Where(Function(_T) _T.ID = TemplateItem.ID).Single

                    m_AllActiveTemplates.Remove(AppointmentTemplateListItemModel)

                End If
                ' Runs after the checks, since ExistingItem may read the same cached model, which
                ' still needs its old values.
                SyncCachedTemplate(m_AllWeekTemplates, TemplateItem)

                ' Sorted again and announced whether or not anything above changed.
                m_WeekTemplates = New ObservableCollection(Of AppointmentModule.AppointmentTemplateListItem)(m_WeekTemplates.OrderBy(Function(_T) _T.Name).ToList)
                RaisePropertyChanged("WeekTemplates")
            End If

        End If
    End Sub

    ''' <summary>
    ''' Keeps a loaded full template list current with an added or changed template.
    ''' </summary>
    Private Sub SyncCachedTemplate(Cache As List(Of Model.AppointmentTemplateListItem), TemplateItem As AppointmentModule.AppointmentTemplateListItem)
        ' A list that has not been loaded is left alone. It will be fetched whole from the model
        ' when it is first needed.
        If Cache Is Nothing Then Return
        ' SingleOrDefault throws if the cache holds the same ID twice.
        Dim CachedModel = Cache.SingleOrDefault(Function(_T) _T.ID = TemplateItem.ID)
        ' An unknown ID is appended without sorting. Order comes later, when a bound list is built
        ' from the cache or sorted after an update.
        If CachedModel Is Nothing Then
            Cache.Add(TemplateItem.AppointmentTemplateListItemModel)
        Else
            ' Only the name and the enabled state are copied into an existing cached model.
            CachedModel.Name = TemplateItem.Name
            CachedModel.IsEnabled = TemplateItem.IsEnabled
        End If
    End Sub

#End Region


End Class

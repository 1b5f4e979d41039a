' View model behind a family's detailed care plan screen, and the builder of a printable WPF
' FlowDocument summarising that family. The constructor takes the current family from the
' navigation manager and wraps each of its individuals in an IndividualDetailedCarePlanVM. Most of
' the section visibility flags pass their value down to each of those child view models. The
' document is built on the first IsExpanded change: LoadFlowDocument creates m_FlowDoc and runs
' SetHeader and then SetEcoSocial, which both append to that shared document and read the shared
' m_Family. PrintCommand sends the built document to a printer and then rebuilds it.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports Tormevo.Clinic.ViewModel.ParticipantProcessHelpers
Imports System.Collections.Generic
Imports System.Linq

Public Class CarePlanDetailedVM
    Inherits Tormevo.Clinic.ViewModel.ViewModelBase

    ''' <summary>
    ''' Family the screen describes, read directly by the constructor and the document builders;
    ''' only the Family property getter refreshes it from the cache.
    ''' </summary>
    Dim m_Family As Tormevo.Model.Family
    Dim m_Individuals As List(Of Tormevo.Model.Individual)
    Dim m_FamilyEcoSocialSummary As FamilyEcoSocialSummaryControl
    Dim m_GoalsContactSummary As SummaryControlVM
    Dim m_ReferralsContactSummary As SummaryControlVM
    Dim m_NutritionEducationContactSummary As SummaryControlVM
    Dim m_FamilySummaryStatement As CarePlanNCStatementControlVM

    Dim m_IndividualVM As IndividualDetailedCarePlanVM
    ''' <summary>
    ''' Created here so the constructor can add to it at once; the child view models the Show*Group
    ''' setters update.
    ''' </summary>
    Dim m_IndividualVMs As New ObservableCollection(Of IndividualDetailedCarePlanVM)

    Dim m_FamilyPhone As String
    Dim m_PrimaryLanguage As String
    Dim m_HouseholdComposition As String
    Dim m_PrimaryCaretaker As String
    Dim m_PrimaryCareTakerRelationship As String

    ''' <summary>
    ''' Document shown and printed; a new instance replaces it each time LoadFlowDocument runs.
    ''' </summary>
    Dim m_FlowDoc As FlowDocument
    Dim m_FamilyFlowDocument As PrintPreviewTemplate
    Dim m_IsLoaded As Boolean
    Dim m_IsExpanded As Boolean
    ''' <summary>
    ''' Created with the class and never shown to the user; LoadFlowDocument reads page width and
    ''' height from this dialog, not from the one OnPrint shows.
    ''' </summary>
    Dim prntDialog As New PrintDialog

    Event IsExpandedChanged()

    ''' <summary>
    ''' Besides the normal change notification, the setter raises IsExpandedChanged on every
    ''' assignment, even with an unchanged value; OnIsExpandedChanged uses that to build the
    ''' document once.
    ''' </summary>
    Public Property IsExpanded() As Boolean
        Get
            Return m_IsExpanded
        End Get
        Set(value As Boolean)
            m_IsExpanded = value
            RaisePropertyChanged("IsExpanded")
            RaiseEvent IsExpandedChanged()
        End Set
    End Property
    ''' <summary>
    ''' Set by OnIsExpandedChanged through the field, so that first build raises no IsLoaded
    ''' notification.
    ''' </summary>
    Public Property IsLoaded() As Boolean
        Get
            Return m_IsLoaded
        End Get
        Set(value As Boolean)
            m_IsLoaded = value
            RaisePropertyChanged("IsLoaded")
        End Set
    End Property
    Public Property FlowDoc() As System.Windows.Documents.FlowDocument
        Get
            Return m_FlowDoc
        End Get
        Set(value As FlowDocument)
            m_FlowDoc = value
            RaisePropertyChanged("FlowDoc")
        End Set
    End Property

    Private m_ShowEcoSocialGroup As Boolean = True
    ''' <summary>
    ''' Stores the flag, copies it to every child view model, then raises change for the collection
    ''' as well, so bindings that read the children see the new value. The next seven Show*Group
    ''' properties follow the same pattern.
    ''' </summary>
    Public Property ShowEcoSocialGroup As Boolean
        Set(value As Boolean)
            m_ShowEcoSocialGroup = value
            For Each vm In IndividualDetailedVMs
                vm.ShowEcoSocialGroup = value
            Next
            RaisePropertyChanged("IndividualDetailedVMs")
            RaisePropertyChanged("ShowEcoSocialGroup")
        End Set
        Get
            Return m_ShowEcoSocialGroup
        End Get
    End Property


    Private m_ShowAnthroGroup As Boolean = True
    Public Property ShowAnthroGroup As Boolean
        Set(value As Boolean)
            m_ShowAnthroGroup = value
            For Each vm In IndividualDetailedVMs
                vm.ShowAnthroGroup = value
            Next
            RaisePropertyChanged("IndividualDetailedVMs")
            RaisePropertyChanged("ShowAnthroGroup")
        End Set
        Get
            Return m_ShowAnthroGroup
        End Get
    End Property

    Private m_ShowClinicalGroup As Boolean = True
    Public Property ShowClinicalGroup As Boolean
        Set(value As Boolean)
            m_ShowClinicalGroup = value
            For Each vm In IndividualDetailedVMs
                vm.ShowClinicalGroup = value
            Next
            RaisePropertyChanged("IndividualDetailedVMs")
            RaisePropertyChanged("ShowClinicalGroup")
        End Set
        Get
            Return m_ShowClinicalGroup
        End Get
    End Property

    Private m_ShowDietGroup As Boolean = True
    Public Property ShowDietGroup As Boolean
        Set(value As Boolean)
            m_ShowDietGroup = value
            For Each vm In IndividualDetailedVMs
                vm.ShowDietGroup = value
            Next
            RaisePropertyChanged("IndividualDetailedVMs")
            RaisePropertyChanged("ShowDietGroup")
        End Set
        Get
            Return m_ShowDietGroup
        End Get
    End Property

    Private m_ShowGoalsGroup As Boolean = True
    Public Property ShowGoalsGroup As Boolean
        Set(value As Boolean)
            m_ShowGoalsGroup = value
            For Each vm In IndividualDetailedVMs
                vm.ShowGoalsGroup = value
            Next
            RaisePropertyChanged("IndividualDetailedVMs")
            RaisePropertyChanged("ShowGoalsGroup")
        End Set
        Get
            Return m_ShowGoalsGroup
        End Get
    End Property

    Private m_ShowNutritionEducationGroup As Boolean = True
    Public Property ShowNutritionEducationGroup As Boolean
        Set(value As Boolean)
            m_ShowNutritionEducationGroup = value
            For Each vm In IndividualDetailedVMs
                vm.ShowNutritionEducationGroup = value
            Next
            RaisePropertyChanged("IndividualDetailedVMs")
            RaisePropertyChanged("ShowNutritionEducationGroup")
        End Set
        Get
            Return m_ShowNutritionEducationGroup
        End Get
    End Property

    Private m_ShowCarePlanGroup As Boolean = True
    Public Property ShowCarePlanGroup As Boolean
        Set(value As Boolean)
            m_ShowCarePlanGroup = value
            For Each vm In IndividualDetailedVMs
                vm.ShowCarePlanGroup = value
            Next
            RaisePropertyChanged("IndividualDetailedVMs")
            RaisePropertyChanged("ShowCarePlanGroup")
        End Set
        Get
            Return m_ShowCarePlanGroup
        End Get
    End Property

    Private m_ShowRiskFactorsGroup As Boolean = True
    Public Property ShowRiskFactorsGroup As Boolean
        Set(value As Boolean)
            m_ShowRiskFactorsGroup = value
            For Each vm In IndividualDetailedVMs
                vm.ShowRiskFactorsGroup = value
            Next
            RaisePropertyChanged("IndividualDetailedVMs")
            RaisePropertyChanged("ShowRiskFactorsGroup")
        End Set
        Get
            Return m_ShowRiskFactorsGroup
        End Get
    End Property

    Private m_ShowReferalsGroup As Boolean = True
    ''' <summary>
    ''' This flag and the two that follow apply to this view model only and are not passed to the
    ''' child view models.
    ''' </summary>
    Public Property ShowReferalsGroup As Boolean
        Set(value As Boolean)
            m_ShowReferalsGroup = value
            RaisePropertyChanged("ShowReferalsGroup")
        End Set
        Get
            Return m_ShowReferalsGroup
        End Get
    End Property

    Private m_ShowFamilyGroup As Boolean = True
    Public Property ShowFamilyGroup As Boolean
        Set(value As Boolean)
            m_ShowFamilyGroup = value
            RaisePropertyChanged("ShowFamilyGroup")
        End Set
        Get
            Return m_ShowFamilyGroup
        End Get
    End Property

    Private m_ShowIndividualGroup As Boolean = True
    Public Property ShowIndividualGroup As Boolean
        Set(value As Boolean)
            m_ShowIndividualGroup = value
            RaisePropertyChanged("ShowIndividualGroup")
        End Set
        Get
            Return m_ShowIndividualGroup
        End Get
    End Property

    Public Property PrimaryCareTakerRelationship() As String
        Get
            Return m_PrimaryCareTakerRelationship
        End Get
        Set(value As String)
            m_PrimaryCareTakerRelationship = value
            RaisePropertyChanged("PrimaryCareTakerRelationship")
        End Set
    End Property

    Public Property PrimaryCaretaker() As String
        Get
            Return m_PrimaryCaretaker
        End Get
        Set(value As String)
            m_PrimaryCaretaker = value
            RaisePropertyChanged("PrimaryCaretaker")
        End Set
    End Property

    Public Property HouseholdComposition() As String
        Get
            Return m_HouseholdComposition
        End Get
        Set(value As String)
            m_HouseholdComposition = value
            RaisePropertyChanged("HouseholdComposition")
        End Set
    End Property

    Public Property PrimaryLanguage() As String
        Get
            Return m_PrimaryLanguage
        End Get
        Set(value As String)
            m_PrimaryLanguage = value
            RaisePropertyChanged("PrimaryLanguage")
        End Set
    End Property

    Public Property FamilyPhone() As String
        Get
            Return m_FamilyPhone
        End Get
        Set(value As String)
            m_FamilyPhone = value
            RaisePropertyChanged("FamilyPhone")
        End Set
    End Property

    ''' <summary>
    ''' Each read after a family is set looks the family up again in Tormevo.Model.Cache by its ID
    ''' and keeps the result, so callers get the cached instance rather than the one first assigned;
    ''' a Nothing family stays Nothing and skips the lookup.
    ''' </summary>
    Public Property Family As Tormevo.Model.Family
        Get
            If m_Family IsNot Nothing Then
                m_Family = Tormevo.Model.Cache.Retrieve(Of Tormevo.Model.Family)(m_Family.ID)
            End If
            Return m_Family
        End Get
        Set(value As Tormevo.Model.Family)
            m_Family = value
        End Set
    End Property

    Public Property Individuals As List(Of Tormevo.Model.Individual)
        Get
            Return m_Individuals
        End Get
        Set(value As List(Of Tormevo.Model.Individual))
            m_Individuals = value
        End Set
    End Property

    Public Property IndividualDetailedVM As IndividualDetailedCarePlanVM
        Get
            Return m_IndividualVM
        End Get
        Set(value As IndividualDetailedCarePlanVM)
            m_IndividualVM = value
        End Set
    End Property

    ''' <summary>
    ''' Replacing the collection raises no change notification, so bindings keep the old collection
    ''' until something else raises IndividualDetailedVMs.
    ''' </summary>
    Public Property IndividualDetailedVMs As ObservableCollection(Of IndividualDetailedCarePlanVM)
        Get
            Return m_IndividualVMs
        End Get
        Set(value As ObservableCollection(Of IndividualDetailedCarePlanVM))
            m_IndividualVMs = value
        End Set
    End Property

    Public Property GoalsContactSummary As SummaryControlVM
        Get
            Return m_GoalsContactSummary
        End Get
        Set(value As SummaryControlVM)
            m_GoalsContactSummary = value
        End Set
    End Property

    Public Property FamilyEcoSocialSummary As FamilyEcoSocialSummaryControl
        Get
            Return m_FamilyEcoSocialSummary
        End Get
        Set(value As FamilyEcoSocialSummaryControl)
            m_FamilyEcoSocialSummary = value
        End Set
    End Property

    Public Property ReferralsContactSummary As SummaryControlVM
        Get
            Return m_ReferralsContactSummary
        End Get
        Set(value As SummaryControlVM)
            m_ReferralsContactSummary = value
        End Set
    End Property

    Public Property NutritionEducationContactSummary As SummaryControlVM
        Get
            Return m_NutritionEducationContactSummary
        End Get
        Set(value As SummaryControlVM)
            m_NutritionEducationContactSummary = value
        End Set
    End Property

    Public Property FamilySummaryStatement As CarePlanNCStatementControlVM
        Get
            Return m_FamilySummaryStatement
        End Get
        Set(value As CarePlanNCStatementControlVM)
            m_FamilySummaryStatement = value
            RaisePropertyChanged("FamilySummaryStatement")
        End Set
    End Property

    Dim m_ShowFilter As Boolean = True
    Public Property ShowFilter As Boolean
        Set(value As Boolean)
            m_ShowFilter = value
            RaisePropertyChanged("ShowFilter")
        End Set
        Get
            Return m_ShowFilter
        End Get
    End Property

    Public Property FamilyFlowDocument As PrintPreviewTemplate
        Get
            Return m_FamilyFlowDocument
        End Get
        Set(value As PrintPreviewTemplate)
            m_FamilyFlowDocument = value
            RaisePropertyChanged("FamilyFlowDocument")
        End Set
    End Property

    ''' <summary>
    ''' The handler is attached before anything else so that any later IsExpanded assignment
    ''' triggers the lazy document build.
    ''' </summary>
    Public Sub New()
        AddHandler IsExpandedChanged, AddressOf OnIsExpandedChanged
        ' Uses the navigation manager's current family as is; if there is none, AllIndividuals
        ' below throws.
        m_Family = ParticipantServicesNavigationManager.Current.CurrentFamily
        HelpLink = Help.Care_Plan_Detail
        Initialize()

        ' Child view models are created in the family's individual order and receive the page's
        ' read-only state as it stands at construction.
        Individuals = m_Family.AllIndividuals.ToList
        For i = 0 To Individuals.Count - 1
            Dim individual = New IndividualDetailedCarePlanVM(Individuals(i), PageIsReadOnly)
            IndividualDetailedVMs.Add(individual)
        Next
    End Sub

    Private Sub OnCancel(ByVal NavigateTo As Object)
        ' Asks the navigation manager to go back by publishing its event with no payload; the
        ' command parameter is ignored.
        EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub
    ''' <summary>
    ''' Each read returns a new RelayCommand bound to OnPrint; CancelCommand does the same for
    ''' OnCancel.
    ''' </summary>
    Public ReadOnly Property PrintCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnPrint)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' Puts both flags back to False through the fields, so no change notifications are raised.
    ''' </summary>
    Private Sub Initialize()
        m_IsExpanded = False
        m_IsLoaded = False
    End Sub

    ''' <summary>
    ''' Expects FlowDoc to be already built by the first IsExpanded change; the cast works because
    ''' FlowDocument implements IDocumentPaginatorSource.
    ''' </summary>
    Private Sub OnPrint(ByVal Param)
        Dim prntDialog = New PrintDialog
        If prntDialog.ShowDialog() = True Then
            prntDialog.PrintDocument(CType(FlowDoc, IDocumentPaginatorSource).DocumentPaginator, "A Flow Document")

            ' Builds a fresh document and raises FlowDoc after printing, so the on-screen view
            ' shows a new instance.
            LoadFlowDocument()
        End If
    End Sub

    ''' <summary>
    ''' Runs on each IsExpandedChanged, but the flag check limits the document build to the first of
    ''' them; later expand or collapse changes reuse the document.
    ''' </summary>
    Private Sub OnIsExpandedChanged()
        If m_IsLoaded = False Then
            Me.LoadFlowDocument()
            Me.m_IsLoaded = True
        End If
    End Sub

    ''' <summary>
    ''' Order matters: SetHeader and SetEcoSocial append blocks to m_FlowDoc, so it must be created
    ''' first, and the heading must come before the eco-social table.
    ''' </summary>
    Private Sub LoadFlowDocument()
        m_FlowDoc = New FlowDocument
        SetHeader()
        SetEcoSocial()
        ' Page size comes from the printable area of the class's print dialog, in WPF
        ' device-independent units of 1/96 inch.
        m_FlowDoc.PageHeight = prntDialog.PrintableAreaHeight
        m_FlowDoc.PageWidth = prntDialog.PrintableAreaWidth
        ' At 96 units per inch the top margin is one inch and the other sides half an inch.
        m_FlowDoc.PagePadding = New Thickness(48, 96, 48, 48)

        m_FlowDoc.ColumnGap = 1
        m_FlowDoc.ColumnRuleWidth = 1
        ' Makes a single column fill the width inside the padding; for example a page width of 816
        ' gives 816 - 1 - 48 - 48 = 719.
        m_FlowDoc.ColumnWidth = m_FlowDoc.PageWidth - m_FlowDoc.ColumnGap - m_FlowDoc.PagePadding.Left - m_FlowDoc.PagePadding.Right

        ' m_FlowDoc was replaced through the field, so the view gets the change notification here.
        RaisePropertyChanged("FlowDoc")

    End Sub
    ''' <summary>
    ''' Appends the title and a header table to m_FlowDoc, and fills the household composition,
    ''' phone, caretaker and language fields through their fields, which raises no notifications for
    ''' those properties.
    ''' </summary>
    Private Sub SetHeader()
        'create the Header
        Dim p As Paragraph = New Paragraph
        p.FontSize = 18
        p.TextAlignment = System.Windows.TextAlignment.Center
        p.TextDecorations = TextDecorations.Underline
        p.Inlines.Add(New Bold(New Run("Family Detailed Care Plan Summary")))
        m_FlowDoc.Blocks.Add(p)

        Dim tHeader As Table = New Table
        m_FlowDoc.Blocks.Add(tHeader)
        tHeader.FontSize = 12
        ' Five columns are declared; each row below fills them left to right with label and value
        ' cells.
        For columnIndex As Integer = 0 To 4
            tHeader.Columns.Add(New TableColumn())
        Next
        tHeader.RowGroups.Add(New TableRowGroup())
        Dim tr As TableRow = New TableRow()

        'add a group of rows to the header table
        tHeader.RowGroups(0).Rows.Add(New TableRow())

        'create the Row
        tr = tHeader.RowGroups(0).Rows(0)
        tr.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Family Members:")))))
        ' Family members are listed one per line with no bullet and no indentation, in
        ' AllIndividuals order.
        Dim listFamilyMembers As List = New List
        listFamilyMembers.MarkerStyle = TextMarkerStyle.None
        listFamilyMembers.Margin = New Thickness(0, 0, 0, 0)
        listFamilyMembers.Padding = New Thickness(0, 0, 0, 0)
        For Each individual In m_Family.AllIndividuals
            Dim member As New Paragraph(New Run(individual.FullName))
            listFamilyMembers.ListItems.Add(New ListItem(member))
        Next

        tr.Cells.Add(New TableCell(listFamilyMembers))

        tr.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Family Address:")))))
        Dim Address As Paragraph = New Paragraph
        Address.Inlines.Add(New Run(m_Family.PhysicalAddress.StreetAddress1))
        ' The second address line starts with two spaces; it reads City, State and ZipCode without
        ' a null check, so an address missing a city or state throws here.
        Dim City As String = "  " & m_Family.PhysicalAddress.City.ToString & ", " & m_Family.PhysicalAddress.State.Abbreviation.ToString & " " & m_Family.PhysicalAddress.ZipCode
        Address.Inlines.Add(New Run(City))
        tr.Cells.Add(New TableCell(Address))

        tHeader.RowGroups(0).Rows.Add(New TableRow())
        tr = tHeader.RowGroups(0).Rows(1)
        tr.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Household Composition:")))))
        ' Infants and children are both counted as children; every other individual counts as an
        ' adult, whatever their category.
        Dim wicChildCount = m_Family.AllIndividuals.Where(Function(_ind) _ind.GetWICCategory = Model.WicCategory.Infant).Count
        Dim childCount = m_Family.AllIndividuals.Where(Function(_ind) _ind.GetWICCategory = Model.WicCategory.Child).Count
        childCount += wicChildCount
        ' Example: 5 individuals with 1 infant and 2 children give childCount 3 and adultCount 2,
        ' which yields "2 Adults   3 Children".
        Dim adultCount = m_Family.AllIndividuals.Count - childCount
        Dim adults As String
        Dim children As String

        ' Singular only when the count is exactly 1; zero takes the plural, as in "0 Children".
        If adultCount = 1 Then
            adults = adultCount & " Adult   "
        Else
            adults = adultCount & " Adults   "
        End If

        If childCount = 1 Then
            children = childCount & " Child"
        Else
            children = childCount & " Children"
        End If

        ' The three spaces at the end of the adults text separate it from the children text.
        m_HouseholdComposition = adults & children
        tr.Cells.Add(New TableCell(New Paragraph(New Run(m_HouseholdComposition))))


        tr.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Primary Telephone:")))))

        ' Formats the number as (area) prefix-line, for example 1234567890 becomes (123) 456-7890;
        ' without a primary telephone the field keeps whatever value it held before.
        If m_Family.PrimaryTelephone IsNot Nothing Then
            m_FamilyPhone = "(" & Left(m_Family.PrimaryTelephone.Number.ToString, 3) & ") " _
                & Mid(m_Family.PrimaryTelephone.Number.ToString, 4, 3) & "-" _
                & Right(m_Family.PrimaryTelephone.Number.ToString, 4)
        End If

        tr.Cells.Add(New TableCell(New Paragraph(New Run(m_FamilyPhone))))

        tHeader.RowGroups(0).Rows.Add(New TableRow())
        tr = tHeader.RowGroups(0).Rows(2)
        ' Requires LanguageSpoken to be set, since Name is read without a check.
        m_PrimaryLanguage = m_Family.LanguageSpoken.Name.ToString
        ' Without a caretaker, m_PrimaryCaretaker keeps its earlier value instead of being
        ' cleared.
        If m_Family.CareTaker IsNot Nothing Then
            m_PrimaryCaretaker = m_Family.CareTaker.FullName
        End If
        tr.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Primary Caretaker:")))))
        tr.Cells.Add(New TableCell(New Paragraph(New Run(m_PrimaryCaretaker))))
        tr.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Primary Language:")))))
        tr.Cells.Add(New TableCell(New Paragraph(New Run(m_PrimaryLanguage))))

    End Sub
    ''' <summary>
    ''' Appends an "Eco-Social" heading and a two-row table of label and value pairs; it must run
    ''' after SetHeader so the section follows the header.
    ''' </summary>
    Private Sub SetEcoSocial()
        Dim p As Paragraph = New Paragraph
        p.FontSize = 16
        p.TextAlignment = System.Windows.TextAlignment.Left
        p.TextDecorations = TextDecorations.Underline
        p.Inlines.Add(New Bold(New Run("Eco-Social")))
        m_FlowDoc.Blocks.Add(p)

        Dim tEcoSocial As Table = New Table
        m_FlowDoc.Blocks.Add(tEcoSocial)
        tEcoSocial.FontSize = 12
        For columnIndex As Integer = 0 To 8
            tEcoSocial.Columns.Add(New TableColumn())
        Next
        tEcoSocial.RowGroups.Add(New TableRowGroup())
        Dim tr As TableRow = New TableRow()

        tEcoSocial.RowGroups(0).Rows.Add(New TableRow())

        'create the Row
        tr = tEcoSocial.RowGroups(0).Rows(0)
        Dim housing As String
        ' A missing homeless status is shown as an empty cell rather than throwing.
        If m_Family.HomelessStatus IsNot Nothing Then
            housing = m_Family.HomelessStatus.Name
        Else
            housing = ""
        End If

        tr.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Homeless:")))))
        tr.Cells.Add(New TableCell(New Paragraph(New Run(housing))))
        tr.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Foster Care:")))))
        ' The Boolean appears as its ToString text, "True" or "False".
        tr.Cells.Add(New TableCell(New Paragraph(New Run(m_Family.IsFoster.ToString))))
        tr.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Smoker in Household:")))))
        ' This value cell is left blank, as are the food stamps, migrant, water supply, food
        ' security and food preparation values.
        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
        tr.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Food Stamps:")))))
        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))

        tEcoSocial.RowGroups(0).Rows.Add(New TableRow())
        tr = tEcoSocial.RowGroups(0).Rows(1)
        tr.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Migrant:")))))
        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
        tr.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Water Supply:")))))
        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
        tr.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Food Security:")))))
        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))
        tr.Cells.Add(New TableCell(New Paragraph(New Bold(New Run("Food Preparation and Storage Capacity:")))))
        tr.Cells.Add(New TableCell(New Paragraph(New Run(""))))

    End Sub

    ''' <summary>
    ''' Appends an underlined, bold "Goals" heading at size 16; like the three methods that follow,
    ''' it needs m_FlowDoc to exist already.
    ''' </summary>
    Private Sub SetGoals()
        Dim p As Paragraph = New Paragraph
        p.FontSize = 16
        p.TextAlignment = System.Windows.TextAlignment.Left
        p.TextDecorations = TextDecorations.Underline
        p.Inlines.Add(New Bold(New Run("Goals")))
        m_FlowDoc.Blocks.Add(p)

    End Sub

    ''' <summary>
    ''' Appends a "Referrals" heading in the same style as SetGoals, after whatever blocks m_FlowDoc
    ''' already holds.
    ''' </summary>
    Private Sub SetReferrals()
        Dim p As Paragraph = New Paragraph
        p.FontSize = 16
        p.TextAlignment = System.Windows.TextAlignment.Left
        p.TextDecorations = TextDecorations.Underline
        p.Inlines.Add(New Bold(New Run("Referrals")))
        m_FlowDoc.Blocks.Add(p)
    End Sub

    ''' <summary>
    ''' Appends a "Nutrition Education" heading styled the same way; it adds no content under it.
    ''' </summary>
    Private Sub SetNutritionEducation()
        Dim p As Paragraph = New Paragraph
        p.FontSize = 16
        p.TextAlignment = System.Windows.TextAlignment.Left
        p.TextDecorations = TextDecorations.Underline
        p.Inlines.Add(New Bold(New Run("Nutrition Education")))
        m_FlowDoc.Blocks.Add(p)
    End Sub

    ''' <summary>
    ''' Appends a "Care Plan Statement" heading styled like the other section headings, to the end
    ''' of the current m_FlowDoc.
    ''' </summary>
    Private Sub SetCarePlanStatement()
        Dim p As Paragraph = New Paragraph
        p.FontSize = 16
        p.TextAlignment = System.Windows.TextAlignment.Left
        p.TextDecorations = TextDecorations.Underline
        p.Inlines.Add(New Bold(New Run("Care Plan Statement")))
        m_FlowDoc.Blocks.Add(p)
    End Sub

End Class

' A view model for the clinical summary panel of one individual. The constructor reads the WIC
' category once and sets the infant, child, pregnant or postpartum flags. For women it also fills
' the pregnancy history and copies the pregnancy details and condition lists from the current
' application. The flags are set only in the constructor and raise no change notifications. The
' Navigate command is enabled by the URL property and a security check. Running it with
' "RiskContact" publishes a navigation request to the risk contact view.
Imports System.Collections.ObjectModel
Imports System.Windows.Input

Public Class ClinicalSummaryControl
    Inherits ViewModelBase

#Region "Members"
    ''' <summary>
    ''' Kept for the navigation access check and the pregnancy history lookup.
    ''' </summary>
    Private m_Individual As Model.Individual
    Private m_RiskContentControls As New ObservableCollection(Of RiskContentControl)
    Private m_Type As String
    Private m_URL As String
    ''' <summary>
    ''' Exposed as IsVisible and true unless a caller changes it.
    ''' </summary>
    Private m_IsContactVisible As Boolean = True
    Private m_IsInfant As Boolean = False
    Private m_IsChild As Boolean = False
    Private m_IsPregnant As Boolean = False
    Private m_IsPostPartum As Boolean = False
    Private m_PregnancyHistoryItems As ObservableCollection(Of PregnancyHistoryItemView)
    ''' <summary>
    ''' These dates keep Date's default (Date.MinValue) when the pregnancy has no value for them or
    ''' no pregnancy is found.
    ''' </summary>
    Private m_FirstPrenatalHealthcareVisit As Date
    Private m_EstimatedDeliveryDate As Date
    Private m_Gravida As String
    Private m_Pregnancy As Model.Pregnancy
    Private m_Para As String
    Private m_MedicalConditions As ObservableCollection(Of Model.WomanMedicalHealthCondition)
    Private m_PregnancyMedicalConditions As ObservableCollection(Of Model.WomanPregnancyInducedHealthCondition)
    Private m_PregnancyHistoryVisible As Boolean = False
#End Region
#Region "Public Properties"
    Public Property PregnancyMedicalConditions() As ObservableCollection(Of Model.WomanPregnancyInducedHealthCondition)
        Get
            Return m_PregnancyMedicalConditions
        End Get
        Set(ByVal value As ObservableCollection(Of Model.WomanPregnancyInducedHealthCondition))
            m_PregnancyMedicalConditions = value
            RaisePropertyChanged("PregnancyMedicalConditions")
        End Set
    End Property

    Public Property MedicalConditions() As ObservableCollection(Of Model.WomanMedicalHealthCondition)
        Get
            Return m_MedicalConditions
        End Get
        Set(ByVal value As ObservableCollection(Of Model.WomanMedicalHealthCondition))
            m_MedicalConditions = value
            RaisePropertyChanged("MedicalConditions")
        End Set
    End Property

    Public Property Para() As String
        Get
            Return m_Para
        End Get
        Set(ByVal value As String)
            m_Para = value
            RaisePropertyChanged("Para")
        End Set
    End Property

    Public Property Pregnancy() As Model.Pregnancy
        Get
            Return m_Pregnancy
        End Get
        Set(ByVal value As Model.Pregnancy)
            m_Pregnancy = value
            RaisePropertyChanged("Pregnancy")
        End Set
    End Property

    Public Property Gravida() As String
        Get
            Return m_Gravida
        End Get
        Set(ByVal value As String)
            m_Gravida = value
            RaisePropertyChanged("Gravida")
        End Set
    End Property
    Public Property EstimatedDeliveryDate() As Date
        Get
            Return m_EstimatedDeliveryDate
        End Get
        Set(ByVal value As Date)
            m_EstimatedDeliveryDate = value
            RaisePropertyChanged("EstimatedDeliveryDate")
        End Set
    End Property
    Public Property FirstPrenatalHealthcareVisit() As Date
        Get
            Return m_FirstPrenatalHealthcareVisit
        End Get
        Set(ByVal value As Date)
            m_FirstPrenatalHealthcareVisit = value
            RaisePropertyChanged("FirstPrenatalHealthcareVisit")
        End Set
    End Property
    ''' <summary>
    ''' Type and URL raise no change notification, so a change made after the view has read them
    ''' does not reach the view.
    ''' </summary>
    Public Property Type() As String
        Get
            Return m_Type
        End Get
        Set(ByVal value As String)
            m_Type = value
        End Set
    End Property
    Public Property URL() As String
        Get
            Return m_URL
        End Get
        Set(ByVal value As String)
            m_URL = value
        End Set
    End Property
    Public Property IsVisible() As Boolean
        Get
            Return m_IsContactVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsContactVisible = value
        End Set
    End Property
    ''' <summary>
    ''' These flags are set from the constructor through their fields; the setters raise no change
    ''' notification either.
    ''' </summary>
    Public Property IsInfant() As Boolean
        Get
            Return m_IsInfant
        End Get
        Set(ByVal value As Boolean)
            m_IsInfant = value
        End Set
    End Property
    Public Property IsChild() As Boolean
        Get
            Return m_IsChild
        End Get
        Set(ByVal value As Boolean)
            m_IsChild = value
        End Set
    End Property
    Public Property IsPregnant() As Boolean
        Get
            Return m_IsPregnant
        End Get
        Set(ByVal value As Boolean)
            m_IsPregnant = value
        End Set
    End Property
    Public Property IsPostPartum() As Boolean
        Get
            Return m_IsPostPartum
        End Get
        Set(ByVal value As Boolean)
            m_IsPostPartum = value
        End Set
    End Property
    Public Property RiskContentControls() As ObservableCollection(Of RiskContentControl)
        Get
            Return m_RiskContentControls
        End Get
        Set(ByVal value As ObservableCollection(Of RiskContentControl))
            m_RiskContentControls = value
        End Set
    End Property
    ''' <summary>
    ''' The setter does not notify, so UpdatePregnancyHistoryItems raises the change itself after
    ''' replacing the collection.
    ''' </summary>
    Public Property PreviousPregnancies() As ObservableCollection(Of PregnancyHistoryItemView)
        Get
            Return m_PregnancyHistoryItems
        End Get
        Set(ByVal value As ObservableCollection(Of PregnancyHistoryItemView))
            m_PregnancyHistoryItems = value
        End Set
    End Property

    Public Property PregnancyHistoryVisible() As Boolean
        Get
            Return m_PregnancyHistoryVisible
        End Get
        Set(ByVal value As Boolean)
            m_PregnancyHistoryVisible = value
            RaisePropertyChanged("PregnancyHistoryVisible")
        End Set
    End Property
#End Region

#Region "Constructor"
    Public Sub New(ByVal Individual As Model.Individual)
        m_Individual = Individual
        ' The category is read once here and drives every flag set below.
        Dim WICCategory As Model.WicCategory = Individual.GetWICCategory()

        ' Categories other than pregnant or the postpartum variants set no flag, but the pregnancy
        ' history is still loaded for any woman.
        If Individual.IsWoman() Then
            ' This must run before the visibility check because it fills PreviousPregnancies.
            ' The history shows whenever at least one past pregnancy is on record.
            UpdatePregnancyHistoryItems()
            PregnancyHistoryVisible = (PreviousPregnancies.Count > 0)
            Select Case WICCategory
                Case Model.WicCategory.Pregnant
                    m_IsPregnant = True
                    ' Details are copied only when the application and its pregnancy both exist;
                    ' otherwise Gravida, Para and both condition lists stay Nothing.
                    If m_Individual.Application IsNot Nothing AndAlso m_Individual.Application.Pregnancy IsNot Nothing Then
                        m_Pregnancy = m_Individual.Application.Pregnancy
                        If m_Pregnancy.Gravida.HasValue Then
                            ' Only a value that is present is turned into text, for example a
                            ' Gravida of 3 becomes "3"; no value leaves the string Nothing.
                            m_Gravida = m_Pregnancy.Gravida.ToString
                        End If
                        If m_Pregnancy.Para.HasValue Then
                            m_Para = m_Pregnancy.Para.ToString
                        End If

                        If m_Pregnancy.FirstPrenatalHealthcareVisit.HasValue Then
                            m_FirstPrenatalHealthcareVisit = m_Pregnancy.FirstPrenatalHealthcareVisit.Value
                        End If
                        ' The lists are copied into new ObservableCollections, so later changes to
                        ' the pregnancy's own lists do not show here.
                        m_MedicalConditions = New ObservableCollection(Of Model.WomanMedicalHealthCondition)(m_Pregnancy.WomanMedicalHealthConditions)
                        m_PregnancyMedicalConditions = New ObservableCollection(Of Model.WomanPregnancyInducedHealthCondition)(m_Pregnancy.WomanPregnancyInducedHealthConditions)
                    End If
                ' The postpartum case copies only the two condition lists; Pregnancy, Gravida,
                ' Para and the first visit date are left unset.
                Case Model.WicCategory.PostpartumOrBreastfeeding, Model.WicCategory.Postpartum
                    m_IsPostPartum = True
                    If m_Individual IsNot Nothing Then
                        If m_Individual.Application IsNot Nothing Then
                            If m_Individual.Application.Pregnancy IsNot Nothing Then
                                m_MedicalConditions = New ObservableCollection(Of Model.WomanMedicalHealthCondition)(m_Individual.Application.Pregnancy.WomanMedicalHealthConditions)
                                m_PregnancyMedicalConditions = New ObservableCollection(Of Model.WomanPregnancyInducedHealthCondition)(m_Individual.Application.Pregnancy.WomanPregnancyInducedHealthConditions)
                            End If
                        End If
                    End If
            End Select
        ElseIf Individual.IsChild Then
            ' A child whose category is neither Infant nor Child gets no flag.
            Select Case WICCategory
                Case Model.WicCategory.Infant
                    m_IsInfant = True
                Case Model.WicCategory.Child
                    m_IsChild = True
            End Select
        End If
    End Sub
#End Region

#Region "Commands"

    Public ReadOnly Property Navigate() As ICommand
        Get
            Return New RelayCommand(AddressOf OnNavigate, AddressOf CanExecuteNavigateCommand)
        End Get
    End Property
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Enabled only when URL is "Health", an individual is held, and the user has access to the
    ''' child or woman navigate-to-health item. Which item is checked depends on IsChild. Any other
    ''' URL, including an empty one, disables the command, and the command parameter is not looked
    ''' at.
    ''' </summary>
    Private Function CanExecuteNavigateCommand(ByVal Path As Object) As Boolean
        If String.IsNullOrEmpty(URL) = False Then
            Select Case URL
                Case "Health"
                    If m_Individual IsNot Nothing Then
                        If m_Individual.IsChild Then
                            Return SecurityManager.HasAccess(Model.Enums.SecurableItem.Child_ClinicalSummary_NavigateToHealth, True)
                        Else
                            Return SecurityManager.HasAccess(Model.Enums.SecurableItem.Woman_ClinicalSummary_NavigateToHealth, True)
                        End If
                    End If
            End Select
        End If
        Return False
    End Function
    Private Sub OnNavigate(ByVal Path As Object)
        ' Only "RiskContact" does anything; other paths are ignored. The parameter must not be
        ' Nothing because ToString is called on it.
        Select Case Path.ToString
            Case "RiskContact"
                Me.OnRiskContact()
        End Select
    End Sub
    Private Sub OnRiskContact()
        ' Navigation is requested only when the navigation manager has a current individual;
        ' otherwise nothing happens.
        If ParticipantServicesNavigationManager.Current.CurrentIndividual IsNot Nothing Then

            EventAggregatorService.EventService.GetEvent(Of Events.ParticipantServicesNavigateAndForwardBackEvent _
                                                         ).Publish(Events.NavMgrNavigationPayload.RiskContactView)
        End If
    End Sub

    Private Sub UpdatePregnancyHistoryItems()
        Dim PastPregnancies As List(Of Model.Pregnancy)
        ' The cast requires the individual to be a Model.Woman; the constructor calls this only
        ' inside its IsWoman branch.
        PastPregnancies = (CType(m_Individual, Model.Woman)).GetPregnancyHistory

        ' Each past pregnancy is wrapped in one view item, in the order returned; two past
        ' pregnancies give two items, which makes PregnancyHistoryVisible true.
        PreviousPregnancies = New ObservableCollection(Of PregnancyHistoryItemView)(
            PastPregnancies.Select(Function(_Item) New PregnancyHistoryItemView(_Item)))

        RaisePropertyChanged("PreviousPregnancies")
    End Sub
#End Region

End Class

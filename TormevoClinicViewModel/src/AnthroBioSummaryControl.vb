' Builds a read-only summary of one individual's anthropometric and birth data for display, and
' offers a navigation command to the risk contact screen. The constructor sorts the individual
' into pregnant, postpartum, infant or child from the WIC category. Initialize then copies
' measurements into string fields from the individual's application, its pregnancy, its anthro
' contact summary and its child health summary. Those strings back bound properties, and the flags
' let a view show only the sections that fit the category. Navigation goes through an ICommand
' whose enablement depends on URL and whose action publishes an event rather than switching views
' itself.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Framework
Imports Tormevo.Clinic.ViewModel.Events

''' <summary>
''' View model bound by a summary screen; every measurement is exposed as text, so its format is
''' whatever ToString gives for the source value.
''' </summary>
Public Class AnthroBioSummaryControl
    Inherits ViewModelBase

    Private m_RiskContentControls As New ObservableCollection(Of RiskContentControl)
    Private m_Type As String
    Private m_URL As String
    ''' <summary>
    ''' Starts True, so the contact section counts as visible unless IsVisible is set to False.
    ''' </summary>
    Private m_IsContactVisible As Boolean = True
    ''' <summary>
    ''' The constructor sets at most one of these four category flags; an individual who matches
    ''' none leaves all four False.
    ''' </summary>
    Private m_IsInfant As Boolean = False
    Private m_IsChild As Boolean = False
    Private m_IsPregnant As Boolean = False
    Private m_IsPostPartum As Boolean = False
    Private m_WomanAnthroContactList As New List(Of WomanAnthropometricContactHistoryItemVM)
    Private m_BloodWorkContactList As New ObservableCollection(Of BloodworkContactVM)
    Private m_LeadTestContactList As New ObservableCollection(Of LeadTestContactVM)
    Private m_PregravidHeight As String
    Private m_PregravidWeight As String
    Private m_PregravidBMI As String
    Private m_WeightAtDelivery As String
    Private m_DateOfMeasure As String
    Private m_Height As String
    Private m_Weight As String
    Private m_CurrentBMI As String
    Private m_BirthLength As String
    Private m_BirthWeight As String
    Private m_DischargeWeight As String
    Private m_ParentalBMI As String
    Private m_WeeksGestation As String
    ''' <summary>
    ''' Every value is read from this individual; it must not be Nothing, since the constructor and
    ''' Initialize dereference it straight away.
    ''' </summary>
    Private m_Individual As Individual

    Sub New(Individual As Individual)
        m_Individual = Individual

        ' The WIC category is read once and tested in either the woman branch or the child branch,
        ' never both.
        Dim Cat As WicCategory = Individual.GetWICCategory

        If Individual.IsWoman Then
            If Cat = WicCategory.Pregnant Then
                m_IsPregnant = True
            ElseIf (Cat = WicCategory.Postpregnant Or Cat = WicCategory.Breastfeeding) Then
                m_IsPostPartum = True
            End If
        ElseIf Individual.IsChild Then
            ' Only the Infant and Child categories set a flag here; any other category returned
            ' for a child leaves all flags False.
            Select Case Cat
                Case WicCategory.Infant
                    m_IsInfant = True
                Case WicCategory.Child
                    m_IsChild = True
                Case Else
                    Exit Select
            End Select

        End If

        ' Initialize reads the source objects, not the flags, so every available value is loaded
        ' whatever the category.
        Initialize()
    End Sub


#Region " Properties "

    Public Property Individual As Individual
        Get
            Return m_Individual
        End Get
        Set(value As Individual)
            m_Individual = value
            RaisePropertyChanged("Individual")
        End Set
    End Property

    ''' <summary>
    ''' These text properties raise PropertyChanged under their own name when set, so a view updates
    ''' if a value is changed after the constructor.
    ''' </summary>
    Public Property WeeksGestation As String
        Get
            Return m_WeeksGestation
        End Get
        Set(value As String)
            m_WeeksGestation = value
            RaisePropertyChanged("WeeksGestation")
        End Set
    End Property

    Public Property ParentalBMI As String
        Get
            Return m_ParentalBMI
        End Get
        Set(value As String)
            m_ParentalBMI = value
            RaisePropertyChanged("ParentalBMI")
        End Set
    End Property

    Public Property DischargeWeight As String
        Get
            Return m_DischargeWeight
        End Get
        Set(value As String)
            m_DischargeWeight = value
            RaisePropertyChanged("DischargeWeight")
        End Set
    End Property

    Public Property BirthWeight As String
        Get
            Return m_BirthWeight
        End Get
        Set(value As String)
            m_BirthWeight = value
            RaisePropertyChanged("BirthWeight")
        End Set
    End Property

    Public Property BirthLength As String
        Get
            Return m_BirthLength
        End Get
        Set(value As String)
            m_BirthLength = value
            RaisePropertyChanged("BirthLength")
        End Set
    End Property

    Public Property CurrentBMI As String
        Get
            Return m_CurrentBMI
        End Get
        Set(value As String)
            m_CurrentBMI = value
            RaisePropertyChanged("CurrentBMI")
        End Set
    End Property

    Public Property Weight As String
        Get
            Return m_Weight
        End Get
        Set(value As String)
            m_Weight = value
            RaisePropertyChanged("Weight")
        End Set
    End Property

    Public Property Height As String
        Get
            Return m_Height
        End Get
        Set(value As String)
            m_Height = value
            RaisePropertyChanged("Height")
        End Set
    End Property

    Public Property DateOfMeasure As String
        Get
            Return m_DateOfMeasure
        End Get
        Set(value As String)
            m_DateOfMeasure = value
            RaisePropertyChanged("DateOfMeasure")
        End Set
    End Property

    Public Property WeightAtDelivery As String
        Get
            Return m_WeightAtDelivery
        End Get
        Set(value As String)
            m_WeightAtDelivery = value
            RaisePropertyChanged("WeightAtDelivery")
        End Set
    End Property

    Public Property PregravidBMI As String
        Get
            Return m_PregravidBMI
        End Get
        Set(value As String)
            m_PregravidBMI = value
            RaisePropertyChanged("PregravidBMI")
        End Set
    End Property

    Public Property PregravidWeight As String
        Get
            Return m_PregravidWeight
        End Get
        Set(value As String)
            m_PregravidWeight = value
            RaisePropertyChanged("PregravidWeight")
        End Set
    End Property

    Public Property PregravidHeight As String
        Get
            Return m_PregravidHeight
        End Get
        Set(value As String)
            m_PregravidHeight = value
            RaisePropertyChanged("PregravidHeight")
        End Set
    End Property

    Public Property LeadTestContactList As ObservableCollection(Of LeadTestContactVM)
        Get
            Return m_LeadTestContactList
        End Get
        Set(value As ObservableCollection(Of LeadTestContactVM))
            m_LeadTestContactList = value
            RaisePropertyChanged("LeadTestContactList")
        End Set
    End Property

    Public Property BloodWorkContactList As ObservableCollection(Of BloodworkContactVM)
        Get
            Return m_BloodWorkContactList
        End Get
        Set(value As ObservableCollection(Of BloodworkContactVM))
            m_BloodWorkContactList = value
            RaisePropertyChanged("BloodWorkContactList")
        End Set
    End Property

    ''' <summary>
    ''' Unlike the text properties, this setter and every one below it raise no PropertyChanged, so
    ''' a bound view sees a new value only if it rebinds.
    ''' </summary>
    Public Property WomanAnthroContactList As List(Of WomanAnthropometricContactHistoryItemVM)
        Get
            Return m_WomanAnthroContactList
        End Get
        Set(value As List(Of WomanAnthropometricContactHistoryItemVM))
            m_WomanAnthroContactList = value
        End Set
    End Property


    Public Property Type As String
        Get
            Return m_Type
        End Get
        Set(value As String)
            m_Type = value
        End Set
    End Property

    Public Property URL As String
        Get
            Return m_URL
        End Get
        Set(value As String)
            m_URL = value
        End Set
    End Property

    Public Property IsVisible As Boolean
        Get
            Return m_IsContactVisible
        End Get
        Set(value As Boolean)
            m_IsContactVisible = value
        End Set
    End Property

    Public Property IsInfant As Boolean
        Get
            Return m_IsInfant
        End Get
        Set(value As Boolean)
            m_IsInfant = value
        End Set
    End Property

    Public Property IsChild As Boolean
        Get
            Return m_IsChild
        End Get
        Set(value As Boolean)
            m_IsChild = value
        End Set
    End Property

    Public Property IsPregnant As Boolean
        Get
            Return m_IsPregnant
        End Get
        Set(value As Boolean)
            m_IsPregnant = value
        End Set
    End Property

    Public Property IsPostPartum As Boolean
        Get
            Return m_IsPostPartum
        End Get
        Set(value As Boolean)
            m_IsPostPartum = value
        End Set
    End Property

    Public Property RiskContentControls As ObservableCollection(Of RiskContentControl)
        Get
            Return m_RiskContentControls
        End Get
        Set(value As ObservableCollection(Of RiskContentControl))
            m_RiskContentControls = value
        End Set
    End Property

#End Region

#Region " Initialize "

    ''' <summary>
    ''' Copies values into the backing fields directly, so no PropertyChanged is raised; this works
    ''' only because it runs from the constructor before any view binds. Without an application
    ''' every field stays Nothing, and each section below is filled only when its source object
    ''' exists.
    ''' </summary>
    Private Sub Initialize()


        If Not m_Individual.Application Is Nothing Then
            If Not m_Individual.Application.Pregnancy Is Nothing Then

                ' The pregravid height comes from GetWomanLatestHeight, converted to total inches;
                ' weights in this block are shown in pounds.
                m_PregravidHeight = m_Individual.Application.Pregnancy.GetWomanLatestHeight.TotalLengthInInches.ToString()
                m_PregravidWeight = m_Individual.Application.Pregnancy.PrePregnancyWeight.Pounds.ToString()
                Dim nPregravidBMI As Decimal? = m_Individual.Application.Pregnancy.PrePregnancyBMI
                ' A missing pre-pregnancy BMI becomes an empty string rather than Nothing: a null
                ' Decimal? shows as blank, while 23.5 shows as its ToString text.
                m_PregravidBMI = If(nPregravidBMI.HasValue = True, nPregravidBMI.Value.ToString(), String.Empty)
                m_WeightAtDelivery = m_Individual.Application.Pregnancy.WeightAtDelivery.Pounds.ToString()
                ' The measurement date is taken from the application's LastModifiedDate, not from
                ' the pregnancy or a contact record.
                m_DateOfMeasure = m_Individual.Application.LastModifiedDate.ToString()
                m_WeeksGestation = m_Individual.Application.Pregnancy.CurrentWeeksInGestation.ToString()
            End If


            ' GetAnthroContactSummary is called again for each value in this block rather than
            ' being stored in a local.
            If Not m_Individual.Application.GetAnthroContactSummary() Is Nothing Then
                ' Length may be Nothing, in which case Height keeps its previous value, which is
                ' Nothing after construction.
                If Not m_Individual.Application.GetAnthroContactSummary.Length Is Nothing Then
                    m_Height = m_Individual.Application.GetAnthroContactSummary.Length.TotalLengthInInches.ToString()
                End If
                m_Weight = m_Individual.Application.GetAnthroContactSummary.Weight.Pounds.ToString()
                m_CurrentBMI = m_Individual.Application.GetAnthroContactSummary.BMI.ToString()
                m_ParentalBMI = m_Individual.Application.GetAnthroContactSummary.BMI.ToString()
            End If

            If (Not m_Individual.Application.GetChildHealthSummary Is Nothing) Then
                ' Birth length, birth weight and discharge weight come from the child health
                ' summary. The discharge weight is optional, and without one it stays Nothing.
                m_BirthLength = m_Individual.Application.GetChildHealthSummary.BirthLength.TotalLengthInInches.ToString()
                m_BirthWeight = m_Individual.Application.GetChildHealthSummary.BirthWeight.Pounds.ToString()
                If Not m_Individual.Application.GetChildHealthSummary.HospitalDischargeWeight Is Nothing Then
                    m_DischargeWeight = m_Individual.Application.GetChildHealthSummary.HospitalDischargeWeight.Pounds.ToString()
                End If
            End If


        End If


    End Sub
#End Region

#Region " Commands "

    ''' <summary>
    ''' Each read builds a new RelayCommand, so a binding that reads the property twice gets two
    ''' distinct command objects. The command passes its parameter to OnNavigate and asks
    ''' CanExecuteNavigateCommand whether it is enabled.
    ''' </summary>
    Public ReadOnly Property Navigate As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnNavigate), New Predicate(Of Object)(AddressOf CanExecuteNavigateCommand))
        End Get
    End Property

    ''' <summary>
    ''' Enablement depends on the URL property, not on the Path parameter. When URL is empty or is
    ''' not Anthropometric, the function reaches its end and returns False, which disables the
    ''' command.
    ''' </summary>
    Private Function CanExecuteNavigateCommand(Path As Object) As Boolean
        If Not String.IsNullOrEmpty(URL) Then
            Select Case URL
                Case "Anthropometric"
                    Return SecurityManager.HasAccess(10010, True)
            End Select
        End If
    End Function

    ''' <summary>
    ''' The command parameter is turned into a view name with ToString; only RiskContact does
    ''' anything, and any other name is ignored.
    ''' </summary>
    Private Sub OnNavigate(Path As [Object])
        Dim ViewUI As String = Path.ToString()

        Select Case ViewUI
            Case "RiskContact"
                OnRiskContact()
        End Select
    End Sub

    Private Sub OnRiskContact()

        ' Publishing needs a current individual in the navigation manager; with none, the request
        ' is dropped without notice. The event carries only the view name RiskContactView.
        If Not ParticipantServicesNavigationManager.Current.CurrentIndividual Is Nothing Then
            EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateAndForwardBackEvent)().Publish("RiskContactView")
        End If

    End Sub

#End Region

End Class

' Gathers the answers a family or participant submitted through the telehealth portal for one data
' type and exposes them as string dictionaries for the popup view to list. The constructor stores
' the type, Initialize takes the current family and individual IDs from
' ParticipantServicesNavigationManager, and GetPortalData fetches the matching record and runs the
' one loader for that type. Only the collections belonging to the chosen type are filled; the rest
' stay empty. Import hands the fetched record to listeners through TelehealthPortalDataImport and
' then closes the popup, leaving the actual import to those handlers.
Imports System.ComponentModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model

Partial Public Class TelehealthPortalDataPopup
    Inherits ViewModelBase

    ''' <summary>
    ''' Carries the record fetched in GetPortalData, which is Nothing for IncomeInformation because
    ''' nothing is fetched for that type.
    ''' </summary>
    Public Event TelehealthPortalDataImport(PortalData As TelehealthPortalData)
    ''' <summary>
    ''' This command has no can-execute check; whether import is available is expressed only through
    ''' IsImportDataEnabled.
    ''' </summary>
    Public ReadOnly Property ImportDataCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnImportData)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return Me.m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            Me.m_ShowPopup = value
            Me.RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Private Property PortalData As TelehealthPortalData
    ''' <summary>
    ''' Demographic fields keyed by display label, filled only for TelehealthDataType.Demographics.
    ''' </summary>
    Public Property PortalDataItems As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Public Property NewFamilyMembers As List(Of TelehealthNewFamilyMember) = New List(Of TelehealthNewFamilyMember)
    Public Property PortalDataType As TelehealthDataType
    Public Property FamilyID As Integer
    Public Property IndividualID As Integer
    ''' <summary>
    ''' Keyed and valued by the topic text itself, so a repeated topic would make Add throw
    ''' ArgumentException.
    ''' </summary>
    Public Property PortalDiscussionTopics As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Public Property PortalDiscussionFreeFormTopic As Dictionary(Of String, String) = New Dictionary(Of String, String)

    Public Property IsImportDataEnabled As Boolean = False
    ''' <summary>
    ''' PortalFamilyAssessment, DietHealthDictionary, EcoSocialDictionary and
    ''' HealthInformationDictionary map question text to answer text, AnthroTopicDictionary holds a
    ''' single entry, and ParticipantDemographicsDictionary uses numbered keys.
    ''' </summary>
    Public Property PortalFamilyAssessment As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Public Property AnthroTopicDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Public Property DietHealthDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Public Property EcoSocialDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Public Property HealthInformationDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Public Property ParticipantDemographicsDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)

    ''' <summary>
    ''' PortalDataType must be set before Initialize runs, because GetPortalData branches on it.
    ''' </summary>
    Public Sub New(DataType As TelehealthDataType)
        Me.MessageBoxVM = New MessageBoxVM()
        PortalDataType = DataType
        Me.Initialize()
        Me.PageIsDirty = False
    End Sub

    Private Sub Initialize()
        ' Requires a current family and individual to be selected; both IDs are read even though
        ' each data type uses only one of them.
        FamilyID = ParticipantServicesNavigationManager.Current.CurrentFamily.ID
        IndividualID = ParticipantServicesNavigationManager.Current.CurrentIndividual.ID
        GetPortalData()
    End Sub
    Private Sub GetPortalData()
        ' Demographics and FamilyInformation are fetched by family ID and the rest by individual
        ' ID. IncomeInformation fetches nothing, and it and AnthroLab leave IsImportDataEnabled
        ' False; a type not listed here loads nothing.
        Select Case (PortalDataType)
            Case TelehealthDataType.Demographics
                IsImportDataEnabled = True
                PortalData = TelehealthPortalData.GetTelehealthPortalData(FamilyID, PortalDataType)
                LoadDemographicsData()
            Case TelehealthDataType.FamilyInformation
                IsImportDataEnabled = True
                PortalData = TelehealthPortalData.GetTelehealthPortalData(FamilyID, PortalDataType)
                LoadAssessmentData(PortalData)
            Case TelehealthDataType.DiscussionTopics
                IsImportDataEnabled = True
                PortalData = TelehealthPortalData.GetTelehealthPortalDataForIndividual(IndividualID, PortalDataType)
                LoadParticipantDemographicsData()
            Case TelehealthDataType.IncomeInformation
                LoadIncomeInformationData()
            Case TelehealthDataType.AnthroLab
                PortalData = TelehealthPortalData.GetTelehealthPortalDataForIndividual(IndividualID, PortalDataType)
                LoadAnthroLabData()
            Case TelehealthDataType.HealthInformation
                PortalData = TelehealthPortalData.GetTelehealthPortalDataForIndividual(IndividualID, PortalDataType)
                IsImportDataEnabled = True
                LoadHealthInformationData()
            Case TelehealthDataType.EcoSocial
                IsImportDataEnabled = True
                PortalData = TelehealthPortalData.GetTelehealthPortalDataForIndividual(IndividualID, PortalDataType)
                LoadEcoSocialAssessmentData()
            Case TelehealthDataType.NutritionDiet
                PortalData = TelehealthPortalData.GetTelehealthPortalDataForIndividual(IndividualID, PortalDataType)
                IsImportDataEnabled = True
                LoadDietaryAndHealthData()
        End Select

    End Sub
    ''' <summary>
    ''' Listeners receive the same record that was displayed, and the popup then hides whether or
    ''' not any handler is attached.
    ''' </summary>
    Private Sub OnImportData(ByVal Obj As Object)

        RaiseEvent TelehealthPortalDataImport(PortalData)
        OnCancel(Nothing)
    End Sub


    Private Sub OnCancel(ByVal Obj As Object)
        Me.ShowPopup = False
    End Sub

    Private Sub LoadDemographicsData()
        ' Each label is added with Add, so this relies on running once per instance, which holds
        ' because only the constructor reaches it.
        If PortalData.FamilyDemographic IsNot Nothing Then
            PortalDataItems.Add("First Name", PortalData.FamilyDemographic.FirstName)
            PortalDataItems.Add("Last Name", PortalData.FamilyDemographic.LastName)
            PortalDataItems.Add("Middle Initial", PortalData.FamilyDemographic.MiddleInitial)
            PortalDataItems.Add("Street Address 1", PortalData.FamilyDemographic.StreetAddress1)
            PortalDataItems.Add("Street Address 2", PortalData.FamilyDemographic.StreetAddress2)
            PortalDataItems.Add("City", PortalData.FamilyDemographic.City)
            PortalDataItems.Add("Zip Code", PortalData.FamilyDemographic.ZipCode)
            PortalDataItems.Add("Phone Number", PortalData.FamilyDemographic.PhoneNumber)
            PortalDataItems.Add("Email Address", PortalData.FamilyDemographic.EmailAddress)
        End If
        ' The list keeps its initial empty instance unless the portal returned at least one new
        ' member.
        If PortalData.NewFamilyMembers.Any() Then
            NewFamilyMembers = PortalData.NewFamilyMembers
        End If
    End Sub
    ''' <summary>
    ''' The parameter is the same record as the PortalData property, passed in from GetPortalData.
    ''' </summary>
    Private Sub LoadAssessmentData(PortalData As TelehealthPortalData)
        For Each Assessment In PortalData.FamilyAssessmentList
            If Not PortalFamilyAssessment.ContainsKey(Assessment.QuestionText) Then
                PortalFamilyAssessment.Add(Assessment.QuestionText, Assessment.AnswerText)
            Else
                ' Repeated question texts are merged: answers "Yes" then "No" for one question
                ' become "Yes, No", in list order.
                PortalFamilyAssessment(Assessment.QuestionText) = PortalFamilyAssessment(Assessment.QuestionText) + ", " + Assessment.AnswerText
            End If
        Next
    End Sub
    Private Sub LoadParticipantDemographicsData()
        If PortalData.DiscussionCategoryTopicsList IsNot Nothing Then
            Dim Topic As String
            For Each Topic In PortalData.DiscussionCategoryTopicsList
                PortalDiscussionTopics.Add(Topic, Topic)
            Next
        End If
        ' The free-form topic is added only when the topic list also exists; if its text equals a
        ' listed topic, Add throws ArgumentException.
        If PortalData.DiscussionCategoryTopicsList IsNot Nothing AndAlso PortalData.DiscussionFreeFormTopic IsNot Nothing _
            AndAlso Not PortalData.DiscussionFreeFormTopic.DiscussionTopicFreeForm.IsNullOrEmpty Then
            PortalDiscussionTopics.Add(PortalData.DiscussionFreeFormTopic.DiscussionTopicFreeForm, PortalData.DiscussionFreeFormTopic.DiscussionTopicFreeForm)
        End If
        If PortalData.ParticipantDemographics IsNot Nothing Then
            Dim Sequence As Integer = 1
            For Each Assessment In PortalData.ParticipantDemographics
                ' Keys get a running number so repeated question texts stay separate; for example,
                ' two "Age" questions give "Age - 1" and "Age - 2", and the number counts every
                ' item, not each question.
                ParticipantDemographicsDictionary.Add(Assessment.QuestionText + " - " + Sequence.ToString(), Assessment.AnswerText)
                Sequence = 1 + Sequence
            Next
        End If

    End Sub

    ''' <summary>
    ''' Nothing is loaded for income information, so every collection stays empty for that type.
    ''' </summary>
    Private Sub LoadIncomeInformationData()

    End Sub

    Private Sub LoadAnthroLabData()
        ' The source text is shown as a single row labelled "Selected".
        AnthroTopicDictionary.Add("Selected", PortalData.AnthroLabSourceText)

    End Sub
    Private Sub LoadHealthInformationData()
        For Each Assessment In PortalData.HealthInformationList
            If Not HealthInformationDictionary.ContainsKey(Assessment.QuestionText) Then
                HealthInformationDictionary.Add(Assessment.QuestionText, Assessment.AnswerText)
            Else
                ' Answers are joined with ", " in list order, so the dictionary has one row per
                ' distinct question.
                HealthInformationDictionary(Assessment.QuestionText) = HealthInformationDictionary(Assessment.QuestionText) + ", " + Assessment.AnswerText
            End If
        Next
    End Sub
    Private Sub LoadEcoSocialAssessmentData()
        For Each Assessment In PortalData.EcoSocialList
            ' As with the other lists, answers to a repeated question text are merged.
            If Not EcoSocialDictionary.ContainsKey(Assessment.QuestionText) Then
                EcoSocialDictionary.Add(Assessment.QuestionText, Assessment.AnswerText)
            Else
                EcoSocialDictionary(Assessment.QuestionText) = EcoSocialDictionary(Assessment.QuestionText) + ", " + Assessment.AnswerText
            End If
        Next
    End Sub
    Private Sub LoadDietaryAndHealthData()
        For Each Assessment In PortalData.DietHealthList
            If Not DietHealthDictionary.ContainsKey(Assessment.QuestionText) Then
                DietHealthDictionary.Add(Assessment.QuestionText, Assessment.AnswerText)
            Else
                DietHealthDictionary(Assessment.QuestionText) = DietHealthDictionary(Assessment.QuestionText) + ", " + Assessment.AnswerText
            End If
        Next

    End Sub

End Class

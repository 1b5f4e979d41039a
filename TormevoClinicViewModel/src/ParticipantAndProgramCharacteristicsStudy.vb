' Runs a yearly characteristics survey screen. It loads the active assessment questions of type 3,
' with any saved answers, into a question reader, and saves the selected answers back through the
' model. Four mutually exclusive flags pick the visible tab: worksheet, initial, review or final.
' Open/closed status and year are kept in SystemConfiguration, and a Closed status offers Open
' only in even years. Creating a data file calls the certification data service, exports the
' worksheet to a user-chosen XPS file and moves to the review tab, while sending calls the FTP
' service; tab switches rebuild the batch detail so logs stay current, and command can-execute
' checks read the sent and open flags.
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports Tormevo.Framework.Services
Imports Tormevo.Clinic.ViewModel.Events
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents

''' <summary>
''' Participant And Program Characteristics Study VM
''' </summary>
''' <remarks></remarks>
Public Class ParticipantAndProgramCharacteristicsStudy
    Inherits ViewModelBase
    Implements ISavable
    ''' <summary>
    ''' Built once in Initialize; it is the only source of answers for Save and CreateWorksheet. It
    ''' stays Nothing when no questions are set up, so Save then sends an empty list and the
    ''' worksheet holds only its headings.
    ''' </summary>
    Private m_QuestionFlowDocumentReader As QuestionFlowDocumentReader

    ''' <summary>
    ''' Indicates that a valid Participant and program characteristics information is selected.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_IsWorkSheetCompleted As Boolean

    ''' <summary>
    ''' Set from a current-year Create log or a successful create; gates the Send and Configure
    ''' commands.
    ''' </summary>
    Private m_IsInitialDataSent As Boolean
    ''' <summary>
    ''' Set from a current-year Transmit log or a successful send; together with IsProgramOpen it
    ''' gates Close.
    ''' </summary>
    Private m_IsReviewDataSent As Boolean
    ''' <summary>
    ''' Five flags share this line. The four tab flags are set as a group by each tab method, so
    ''' exactly one is True after any switch; the completed flag is cleared by Open and set by
    ''' Close.
    ''' </summary>
    Private m_IsCompletedDataSent As Boolean , m_IsWorksheet, m_IsInitialMDS, m_IsReviewMDS, m_IsFinalMDS As Boolean
    ''' <summary>
    ''' Reloaded from the factory on every tab switch that rebuilds FileProcessDetailVM, so it
    ''' always matches the logs last shown.
    ''' </summary>
    Private m_BatchProcessGroup As BatchProcessGroup
    ''' <summary>
    ''' Never assigned in this class, so it holds the enum default FileProcess, the first member
    ''' with value 0, which lets LatestBatchProcessLogs return the detail's logs.
    ''' </summary>
    Private m_BatchType As BatchType
    Private m_FileProcessDetailVM As FileProcessDetail
    ''' <summary>
    ''' History of previous BatchProcessLog for real-time monitoring
    ''' </summary>
    ''' <remarks></remarks>
    Private m_BatchProcessHistory As List(Of BatchProcessHistoryItems)
    ''' <summary>
    ''' The initial tab sets this True and the review tab sets it False; IsSendEnabled is always set
    ''' to the opposite value.
    ''' </summary>
    Private m_IsCreateEnabled As Boolean
    Private m_IsSendEnabled As Boolean
    ''' <summary>
    ''' Computed by Initialize and Close from the status and the even-year rule; Open sets it False.
    ''' </summary>
    Private m_CanOpen As Boolean
    ''' <summary>
    ''' Also used as the lead text of the status message that Open publishes.
    ''' </summary>
    Private m_OpenButtonText As String
    Private m_IsProgramOpen As Boolean
    Private m_BatchGroup As BatchGroups


    Public Property IsProgramOpen As Boolean
        Get
            Return m_IsProgramOpen
        End Get
        Set(value As Boolean)
            m_IsProgramOpen = value
            RaisePropertyChanged("IsProgramOpen")
        End Set
    End Property

    Public Property OpenButtonText As String
        Get
            Return m_OpenButtonText
        End Get
        Set(value As String)
            m_OpenButtonText = value
            RaisePropertyChanged("OpenButtonText")
        End Set
    End Property

    Public Property CanOpen As Boolean
        Get
            Return m_CanOpen
        End Get
        Set(value As Boolean)
            m_CanOpen = value
            RaisePropertyChanged("CanOpen")
        End Set
    End Property

    Public Property IsSendEnabled As Boolean
        Get
            Return m_IsSendEnabled
        End Get
        Set(value As Boolean)
            m_IsSendEnabled = value
            RaisePropertyChanged("IsSendEnabled")
        End Set
    End Property

    Public Property IsCreateEnabled As Boolean
        Get
            Return m_IsCreateEnabled
        End Get
        Set(value As Boolean)
            m_IsCreateEnabled = value
            RaisePropertyChanged("IsCreateEnabled")
        End Set
    End Property

    Public Property BatchProcessHistory() As List(Of BatchProcessHistoryItems)
        Get
            Return m_BatchProcessHistory
        End Get
        Set(ByVal value As List(Of BatchProcessHistoryItems))
            m_BatchProcessHistory = value
            RaisePropertyChanged("BatchProcessHistory")
        End Set
    End Property


    ''' <summary>
    ''' File Process Detail View Model, composite wrapper for next three ViewModels
    ''' </summary>
    ''' <remarks></remarks>
    Public Property FileProcessDetailVM As FileProcessDetail
        Get
            Return m_FileProcessDetailVM
        End Get
        Set(ByVal value As FileProcessDetail)
            m_FileProcessDetailVM = value
            ' LatestBatchProcessLogs is computed from this detail, so both names are raised to
            ' refresh bindings on it too.
            RaisePropertyChanged("FileProcessDetailVM", "LatestBatchProcessLogs")
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when the batch type is not FileProcess or no detail view model exists;
    ''' otherwise it returns the detail's current log array.
    ''' </summary>
    Public ReadOnly Property LatestBatchProcessLogs As BatchProcessLog()
        Get
            If m_BatchType = BatchType.FileProcess AndAlso Me.FileProcessDetailVM IsNot Nothing Then
                Return Me.FileProcessDetailVM.BatchProcessLogs
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' This and the next three flags drive tab visibility; change them only through the tab methods
    ''' so that exactly one stays True.
    ''' </summary>
    Public Property IsFinalMDS() As Boolean
        Get
            Return m_IsFinalMDS
        End Get
        Set(ByVal value As Boolean)
            m_IsFinalMDS = value
            RaisePropertyChanged("IsFinalMDS")
        End Set
    End Property

    Public Property IsReviewMDS() As Boolean
        Get
            Return m_IsReviewMDS
        End Get
        Set(ByVal value As Boolean)
            m_IsReviewMDS = value
            RaisePropertyChanged("IsReviewMDS")
        End Set
    End Property

    Public Property IsInitialMDS() As Boolean
        Get
            Return m_IsInitialMDS
        End Get
        Set(ByVal value As Boolean)
            m_IsInitialMDS = value
            RaisePropertyChanged("IsInitialMDS")
        End Set
    End Property

    Public Property IsWorksheet() As Boolean
        Get
            Return m_IsWorksheet
        End Get
        Set(ByVal value As Boolean)
            m_IsWorksheet = value
            RaisePropertyChanged("IsWorksheet")
        End Set
    End Property

    Public Property IsCompletedDataSent() As Boolean
        Get
            Return m_IsCompletedDataSent
        End Get
        Set(ByVal value As Boolean)
            m_IsCompletedDataSent = value
            RaisePropertyChanged("IsCompletedDataSent")
        End Set
    End Property

    Public Property IsReviewDataSent() As Boolean
        Get
            Return m_IsReviewDataSent
        End Get
        Set(ByVal value As Boolean)
            m_IsReviewDataSent = value
            RaisePropertyChanged("IsReviewDataSent")
        End Set
    End Property

    Public Property IsInitialDataSent() As Boolean
        Get
            Return m_IsInitialDataSent
        End Get
        Set(ByVal value As Boolean)
            m_IsInitialDataSent = value
            RaisePropertyChanged("IsInitialDataSent")
        End Set
    End Property

    Public Property IsWorkSheetCompleted() As Boolean
        Get
            Return m_IsWorkSheetCompleted
        End Get
        Set(ByVal value As Boolean)
            m_IsWorkSheetCompleted = value
            RaisePropertyChanged("IsWorkSheetCompleted")
        End Set
    End Property

    Public Property QuestionFlowDocumentReader As QuestionFlowDocumentReader
        Get
            Return m_QuestionFlowDocumentReader
        End Get
        Set(value As QuestionFlowDocumentReader)
            m_QuestionFlowDocumentReader = value
            RaisePropertyChanged("QuestionFlowDocumentReader")
        End Set
    End Property

    ''' <summary>
    ''' for formatting the Batch Process Config part of the page
    ''' </summary>
    ''' <remarks></remarks>
    Public Property FileProcessConfigVM As BatchFileProcessConfig
        Get
            Return m_FileProcessConfigVM
        End Get
        Set(ByVal value As BatchFileProcessConfig)
            m_FileProcessConfigVM = value
            RaisePropertyChanged("FileProcessConfigVM")
        End Set
    End Property


    Private m_FileProcessConfigVM As BatchFileProcessConfig

    'Threaded comments
    Private m_ThreadedCommentsVM As ThreadedComments

''' <summary>
''' Forwards only a dirty state: it can set PageIsDirty to True but never clears it, and it does
''' nothing while no threaded comments view model is present.
''' </summary>
Private Sub NotifyThreadedCommentsUpdated(ByVal commentItem As CommentItem)
    If m_ThreadedCommentsVM IsNot Nothing Then
        If m_ThreadedCommentsVM.PageIsDirty Then
            Me.PageIsDirty = True
        End If
    End If
End Sub


    ''' <summary>
    ''' Construction runs Initialize, which can write configuration and reads questions, answers and
    ''' batch logs, so creating this view model reaches persistence.
    ''' </summary>
    Public Sub New()
        Initialize()
    End Sub
    ''' <summary>
    ''' Copies the reader's selected answers into a new list and hands it to the model's
    ''' add-or-update call; that call's result decides whether OnSave reports success.
    ''' </summary>
    Public Function Save() As Boolean Implements ISavable.Save
        Dim Answers As List(Of AssessmentAnswer) = New List(Of AssessmentAnswer)
        If m_QuestionFlowDocumentReader IsNot Nothing Then
            For Each answer In m_QuestionFlowDocumentReader.SelectedAnswers
                Answers.Add(answer)
            Next
        End If
        Return Global.Tormevo.Model.ParticipantAndProgramCharacteristicsStudy.AddOrUpdateAssessmentAnswers(Answers)
    End Function

    ''' <summary>
    ''' Always passes, so in OnSave only the result of Save decides whether success steps run.
    ''' </summary>
    Public Function Validate() As Boolean Implements ISavable.Validate
        Return True
    End Function

    ''' <summary>
    ''' Sets the help link, then derives open/close state, loads questions and answers, and finally
    ''' scans this year's batch logs to set the sent flags.
    ''' </summary>
    Private Sub Initialize()
        HelpLink = Help.WIC_Participant_and_Program_Characteristics_Study

        ' On first use no status is stored, so Closed and a fixed default year are seeded and
        ' saved; later reads then always find values.
        If SystemConfiguration.Current.ProgramCharacteristicsStatus Is Nothing Then
            SystemConfiguration.Current.ProgramCharacteristicsStatus = "Closed"
            SystemConfiguration.Current.ProgramCharacteristicsYear = "2010"
            SystemConfiguration.Current.Save()
        End If
        Dim status As String = SystemConfiguration.Current.ProgramCharacteristicsStatus
        Dim storedYear=SystemConfiguration.Current.ProgramCharacteristicsYear
        ' The stored year is a string compared with the current year's string. A match means the
        ' program was opened this year, giving Re-Open; otherwise the text is Open New.
        If (storedYear=Year(TormevoDate.Today.Date).ToString()) Then
                m_OpenButtonText="Re-Open Program Characteristics"
        Else
            m_OpenButtonText="Open New Program Characteristics"
        End If

        ' Only the exact text Closed counts as closed; any other stored status is treated as open,
        ' and CanOpen then keeps its default False. When closed, a year whose remainder by 2 is 0
        ' allows opening and an odd year does not.
        If (status = "Closed") Then
            If (Year(TormevoDate.Today.Date) Mod 2 = 0) Then
                m_CanOpen = True               
                m_IsProgramOpen = False
            Else
                m_CanOpen = False 
                m_IsProgramOpen = False
            End If              
        Else
            m_IsProgramOpen = True
        End If
        Dim quests As List(Of AssessmentQuestion) = New List(Of AssessmentQuestion)
        ' Keeps only questions whose type ID is 3, ordered by SortOrder; the list created on the
        ' previous line is replaced by this query result.
        quests = Model.DietaryContact.GetAllActiveAssessmentQuestions().Where(Function(_questions) _questions.ctAssessmentQuestionTypeID = 3).OrderBy(Function(_questions) _questions.SortOrder).ToList()

        If quests IsNot Nothing AndAlso quests.Count > 0 Then
            Dim answers As New List(Of AssessmentAnswer)()
            answers = Global.Tormevo.Model.ParticipantAndProgramCharacteristicsStudy.GetAssessmentAnswers()
            ' Any saved answer seeds the reader with those answers and marks the worksheet
            ' completed; with none, the reader starts blank.
            If answers.Count > 0 Then
                m_QuestionFlowDocumentReader = New QuestionFlowDocumentReader(quests, answers)
                m_IsWorkSheetCompleted = True
            Else
                m_QuestionFlowDocumentReader = New QuestionFlowDocumentReader(quests)
                m_IsWorkSheetCompleted = False
            End If
        Else
            ' With no questions both open flags are cleared, even if the stored status is Open,
            ' and an informational message points the user to question setup.
            m_IsProgramOpen = False
            m_CanOpen = False
            Dim args As New StatusMessageEventArgs("There are no questions setup for the Survey. Please go to Manage Assessment Questions to configure.", StatusMessageTypeEnum.Informational)
            EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent)().Publish(args)

        End If


        ' The backing field is cleared without notification before the log scan below can set the
        ' property again; the worksheet tab is shown first.
        m_IsInitialDataSent = False
        Me.IsWorksheet = True
        Me.IsReviewMDS = False
        Me.IsInitialMDS = False
        Me.IsFinalMDS = False

        ' Loads every log of the create group, and the detail below wraps it with fixed start and
        ' end location labels.
        m_BatchProcessGroup = (New BatchProcessGroupFactory).GetAllLogsProcessGroup(BatchGroups.CreateParticipantAndProgramCharacteristicsStudy)

        'Create and add the single process VM
        Me.FileProcessDetailVM = New FileProcessDetail(m_BatchProcessGroup, FileProcessDetail.FileProcessType.CreateAndSendFile) With {.FileDisplayText = BatchGroup.GetName(BatchGroups.CreateParticipantAndProgramCharacteristicsStudy)}
        Me.FileProcessDetailVM.StartLocationText = "MIS/Tormevo"
        Me.FileProcessDetailVM.EndLocationText = "PC_MDS/FTP Server"

        ''Get latest logs
        Dim t = Me.LatestBatchProcessLogs

        ' Builds the history list from the group's items, then checks this year's logs by name
        ' prefix.
        If m_BatchProcessGroup IsNot Nothing Then
            'This returns the history in reversed chronological order, i.e. newest first
            Me.BatchProcessHistory = (From _Item As BatchProcessGroup.BatchProcessHistoryItem In m_BatchProcessGroup.BatchProcessHistoryItems Select New BatchProcessHistoryItems(_Item)).ToList()
            ' A log counts only if its end date falls in the current year: a first six characters
            ' of Create sets IsInitialDataSent, and a first eight characters of Transmit sets
            ' IsReviewDataSent. ProcessEndDateTime must have a value for Value to be read.
            If Me.LatestBatchProcessLogs.Count > 0 Then
                For Each log As BatchProcessLog In Me.LatestBatchProcessLogs
                    If (Year(log.ProcessEndDateTime.Value)) = Year(TormevoDate.Today.Date) Then
                        If log.BatchProcessName.Left(6) = "Create" Then
                            Me.IsInitialDataSent = True
                        End If
                        If log.BatchProcessName.Left(8) = "Transmit" Then
                            Me.IsReviewDataSent = True
                        End If
                    End If
                Next
            End If
            ' A review counts as sent only after an initial create. For example, a current-year
            ' Transmit log with no Create log leaves both flags False.
            If Me.IsInitialDataSent = False Then
                Me.IsReviewDataSent = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' On a successful save, this marks the worksheet complete, shows a message and moves to the
    ''' initial tab, and it clears the dirty flag last. A failed save changes nothing and shows no
    ''' message.
    ''' </summary>
    Private Sub OnSave(ByVal Param As Object)
        If Validate() Then
            If Save() Then
                ''Save was successful
                ''Notify and reset dirty flag
                Me.IsWorkSheetCompleted = True
                Dim args As New StatusMessageEventArgs("Worksheet was saved successfully.", StatusMessageTypeEnum.Informational)
                EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent)().Publish(args)
                Me.OnMakeInitialMDSVisible(Param)
                Me.PageIsDirty = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Navigates back without checking PageIsDirty, so unsaved answers are not saved here.
    ''' </summary>
    Private Sub OnCancel(ByVal Param As Object)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub
    ''' <summary>
    ''' Changes only the tab flags; the create and send enable flags keep the values the last tab
    ''' set.
    ''' </summary>
    Private Sub OnMakeWorksheetVisible(ByVal Param As Object)
        Me.IsWorksheet = True
        Me.IsReviewMDS = False
        Me.IsInitialMDS = False
        Me.IsFinalMDS = False
    End Sub

    ''' <summary>
    ''' Enables Create and disables Send, then reloads the group and rebuilds the detail so the logs
    ''' reflect runs finished since the page loaded.
    ''' </summary>
    Private Sub OnMakeInitialMDSVisible(ByVal Param As Object)
        Me.IsWorksheet = False
        Me.IsReviewMDS = False
        Me.IsInitialMDS = True
        Me.IsFinalMDS = False


        Me.IsCreateEnabled = True
        Me.IsSendEnabled = False

        m_BatchProcessGroup = (New BatchProcessGroupFactory).GetAllLogsProcessGroup(BatchGroups.CreateParticipantAndProgramCharacteristicsStudy)

        'Create and add the single process VM
        Me.FileProcessDetailVM = New FileProcessDetail(m_BatchProcessGroup, FileProcessDetail.FileProcessType.CreateAndSendFile) With {.FileDisplayText = BatchGroup.GetName(BatchGroups.CreateParticipantAndProgramCharacteristicsStudy)}
        Me.FileProcessDetailVM.StartLocationText = "MIS/Tormevo"
        Me.FileProcessDetailVM.EndLocationText = "PC_MDS/FTP Server"

        ''Get latest logs
        Dim t = Me.LatestBatchProcessLogs

        If m_BatchProcessGroup IsNot Nothing Then
            'This returns the history in reversed chronological order, i.e. newest first
            Me.BatchProcessHistory = (From _Item As BatchProcessGroup.BatchProcessHistoryItem In m_BatchProcessGroup.BatchProcessHistoryItems Select New BatchProcessHistoryItems(_Item)).ToList()
            ' Showing this tab marks initial data as sent only when the logs hold a create
            ' run from the current year. That flag enables Send and Configure.
            Me.IsInitialDataSent = Me.IsInitialDataSent OrElse (t IsNot Nothing AndAlso t.Any(Function(log) Year(log.ProcessEndDateTime.Value) = Year(TormevoDate.Today.Date) AndAlso log.BatchProcessName.Left(6) = "Create"))
        End If
    End Sub
    ''' <summary>
    ''' Enables Send and disables Create and refreshes logs and history, but unlike the initial tab
    ''' it does not re-derive the sent flags.
    ''' </summary>
    Private Sub OnMakeReviewVisible(ByVal Param As Object)
        Me.IsWorksheet = False
        Me.IsReviewMDS = True
        Me.IsInitialMDS = False
        Me.IsFinalMDS = False

        Me.IsCreateEnabled = False
        Me.IsSendEnabled = True

        m_BatchProcessGroup = (New BatchProcessGroupFactory).GetAllLogsProcessGroup(BatchGroups.CreateParticipantAndProgramCharacteristicsStudy)

        'Create and add the single process VM
        Me.FileProcessDetailVM = New FileProcessDetail(m_BatchProcessGroup, FileProcessDetail.FileProcessType.CreateAndSendFile) With {.FileDisplayText = BatchGroup.GetName(BatchGroups.CreateParticipantAndProgramCharacteristicsStudy)}
        Me.FileProcessDetailVM.StartLocationText = "MIS/Tormevo"
        Me.FileProcessDetailVM.EndLocationText = "PC_MDS/FTP Server"

        ''Get latest logs
        Dim t = Me.LatestBatchProcessLogs

        If m_BatchProcessGroup IsNot Nothing Then
            'This returns the history in reversed chronological order, i.e. newest first
            Me.BatchProcessHistory = (From _Item As BatchProcessGroup.BatchProcessHistoryItem In m_BatchProcessGroup.BatchProcessHistoryItems Select New BatchProcessHistoryItems(_Item)).ToList()
        End If

    End Sub

    ''' <summary>
    ''' Only flips the tab flags; it reloads no logs.
    ''' </summary>
    Private Sub OnMakeFinalMDSVisible(ByVal Param As Object)
        Me.IsWorksheet = False
        Me.IsReviewMDS = False
        Me.IsInitialMDS = False
        Me.IsFinalMDS = True
    End Sub
    ''' <summary>
    ''' The service runs first. Whatever its result, the page switches to the initial tab, which
    ''' refreshes logs, and CreateWorksheet opens the save dialog. Only when the service returns
    ''' True is the initial flag forced on and the page moved to the review tab, so a failed create
    ''' leaves the user on the initial tab.
    ''' </summary>
    Private Sub OnCreateDataFileCommand(ByVal Param As Object)
        Dim createcommand As Boolean = DataServicesFactory.GetCertificationDataService().ProcessParticipantAndProgramCharacteristicsStudyFile()
        OnMakeInitialMDSVisible(Param)
        CreateWorksheet()
        If (createcommand) Then
            ' Set here as well because the tab switch sets it only from a create log of this year.
            Me.IsInitialDataSent = True            
            OnMakeReviewVisible(Param)
        End If
    End Sub

    ''' <summary>
    ''' On success the page passes through the initial tab, which reloads logs, before the review
    ''' flag is set. Every path ends on the review tab, so a failed send lands there with
    ''' IsReviewDataSent unchanged.
    ''' </summary>
    Private Sub OnSendDataFileCommand(ByVal Param As Object)
        Dim sendfilecmd As Boolean = DataServicesFactory.GetCertificationDataService().ProcessParticipantAndProgramCharacteristicsStudyFTP()
        If (sendfilecmd) Then
            OnMakeInitialMDSVisible(Param)
            Me.IsReviewDataSent = True
        End If
        OnMakeReviewVisible(Param)
    End Sub


    ''' <summary>
    ''' Creates the config popup for the study group, which is a different batch group from the
    ''' create group whose logs the page shows. One MessageBoxVM is shared by the page and the popup
    ''' before the popup is shown.
    ''' </summary>
    Private Sub OnConfigureProcessCommand(ByVal o As Object)
        Me.FileProcessConfigVM = New BatchFileProcessConfig(BatchGroups.ParticipantAndProgramCharacteristicsStudy)
        Dim m_MessageBoxVM As MessageBoxVM = New MessageBoxVM()
        Me.MessageBoxVM = m_MessageBoxVM
        Me.FileProcessConfigVM.MessageBoxVM = m_MessageBoxVM
        Me.FileProcessConfigVM.ShowPopup = True

    End Sub

    ''' <summary>
    ''' Saves the status Open together with the current year, so a later Initialize in the same year
    ''' offers Re-Open. The message reuses the current button text followed by the year.
    ''' </summary>
    Private Sub OnOpenCommand(ByVal Param As Object)
        SystemConfiguration.Current.ProgramCharacteristicsStatus = "Open"
        SystemConfiguration.Current.ProgramCharacteristicsYear = Year(TormevoDate.Today.Date).ToString()
        SystemConfiguration.Current.Save()
        Me.CanOpen = False
        Me.IsProgramOpen = True
        'reset IsCompletedDataSent to make Close MDS button available
        Me.IsCompletedDataSent = False

        Dim args As New StatusMessageEventArgs(m_OpenButtonText & " for " & Year(TormevoDate.Today.Date) & " was successfull.", StatusMessageTypeEnum.Informational)
        EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent)().Publish(args)

    End Sub

    ''' <summary>
    ''' Saves only the status, so the stored year still matches this year and the button text is set
    ''' to Re-Open directly.
    ''' </summary>
    Private Sub OnCloseCommand(ByVal Param As Object)
        SystemConfiguration.Current.ProgramCharacteristicsStatus = "Closed"
        SystemConfiguration.Current.Save()
        Me.OpenButtonText="Re-Open Program Characteristics"

        ' Close keeps the stored year, so a reload in the same year also offers Re-Open.
        ' CanOpen follows the same even-year check that Initialize applies.
        Me.CanOpen = (Year(TormevoDate.Today.Date) Mod 2 = 0)
        Me.IsProgramOpen = False
        ' Marks the completed data as sent; Open clears this flag again.
        Me.IsCompletedDataSent = True

        Dim args As New StatusMessageEventArgs("Program close for " & Year(TormevoDate.Today.Date) & " was successfull.", StatusMessageTypeEnum.Informational)
        EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent)().Publish(args)
    End Sub
    ''' <summary>
    ''' Builds a printable FlowDocument: two centred 18-point bold headings and an instruction
    ''' paragraph, each using the current year, followed by each question's text with its selected
    ''' answers indented below it. The result goes to FlowDocumentToXPS for export.
    ''' </summary>
    Private Sub CreateWorksheet()

        Dim flowDoc As New FlowDocument()
        Dim para As Paragraph

        Dim currentyear = Year(TormevoDate.Today.Date).ToString()
        para = New Paragraph()
        para.FontSize = 18.0
        para.TextAlignment = TextAlignment.Center
        para.Inlines.Add(New Bold(New Run("WORKSHEET FOR TRANSMITTING APRIL " + currentyear + " DATA FILES")))

        flowDoc.Blocks.Add(para)

        para = New Paragraph()
        para.FontSize = 18.0
        para.TextAlignment = TextAlignment.Center
        para.Inlines.Add(New Bold(New Run("WIC PARTICIPANT AND PROGRAM CHARACTERISTICS " + currentyear)))
        flowDoc.Blocks.Add(para)

        para = New Paragraph()
        para.TextAlignment = TextAlignment.Left
        Dim sPara2 As String = "April " + currentyear + " data submissions should be sent to Insight as soon after April " + currentyear + " as possible, and no later than July 15, " + currentyear + ". " & _
                            "However, States are urged to ensure that their data for April " + currentyear + " is complete. Thus, if States are expecting updated information on income, breastfeeding, participation, " & _
                            "or other data fields, in the period after April " + currentyear + ", they should only submit their data after this information has been fully entered. Please include this completed worksheet with your April data submission."
        para.Inlines.Add(New Run(sPara2))
        flowDoc.Blocks.Add(para)

        If m_QuestionFlowDocumentReader IsNot Nothing Then

            For Each question As QuestionVM In m_QuestionFlowDocumentReader.Questions
                Dim questionId As Integer = question.ID
                para = New Paragraph()
                para.Inlines.Add(New Run(question.QuestionText))
                flowDoc.Blocks.Add(para)
                Dim tempans As List(Of AssessmentAnswer) = New List(Of AssessmentAnswer)
                ' Selected answers are matched to the question by question ID; a question with no
                ' match prints its text alone.
                tempans = (From _answers As AssessmentAnswer In m_QuestionFlowDocumentReader.SelectedAnswers Where _answers.AssessmentQuestionID = questionId).ToList()
                If tempans.Count > 0 Then
                    For Each _a As AssessmentAnswer In tempans
                        para = New Paragraph()
                        Dim strans = ""
                        ' A missing free-form text means a chosen option, whose text is looked up
                        ' by answer ID among the question's answers. If no option matches,
                        ' FirstOrDefault yields Nothing, and VB concatenation treats that as
                        ' empty, so only the indent is printed.
                        If _a.FreeFormAnswerText Is Nothing Then
                            Dim qanswer = (From _qanswers As QuestionAnswerVM In question.QuestionAnswers Where _qanswers.ID = _a.AssessmentQuestionAnswerID Select _qanswers.AnswerText).FirstOrDefault()
                            strans = qanswer
                        Else
                            strans = _a.FreeFormAnswerText
                        End If

                        para.Inlines.Add(New Run("     " + strans))
                        flowDoc.Blocks.Add(para)
                    Next
                End If
            Next
        End If

        ' The dialog is never shown; it only supplies the printable area used for page size.
        Dim printDlg As New PrintDialog()

        flowDoc.PageHeight = printDlg.PrintableAreaHeight
        flowDoc.PageWidth = printDlg.PrintableAreaWidth
        ' Device-independent units of 1/96 inch give a one-inch top margin and half-inch sides and
        ' bottom.
        flowDoc.PagePadding = New Thickness(48, 96, 48, 48)


        flowDoc.ColumnGap = 1
        flowDoc.ColumnRuleWidth = 1
        ' One column spans the text area. For example, a printable width of 816 gives 816 minus 1
        ' minus 48 minus 48, which is 719.
        flowDoc.ColumnWidth = flowDoc.PageWidth - flowDoc.ColumnGap - flowDoc.PagePadding.Left - flowDoc.PagePadding.Right
        ' The font family string is a comma-separated fallback list, tried in order.
        flowDoc.FontFamily = New Windows.Media.FontFamily("arial, courier, times")
        'actually not 768x768, but a little smaller than that
        FlowDocumentToXPS(flowDoc, 768, 676)
    End Sub

    ''' <summary>
    ''' Sets the paginator's page size, then asks the user for a file path. On OK, it writes the
    ''' paginated document to that file and also serializes it into an in-memory XPS package. On
    ''' Cancel, the stream holds only an empty package. CreateWorksheet ignores the returned stream.
    ''' </summary>
    Public Function FlowDocumentToXPS(ByVal fdoc As FlowDocument, ByVal width As Integer, ByVal height As Integer) As System.IO.MemoryStream
        Dim retStream As New System.IO.MemoryStream()

        Using xpsPackage As System.IO.Packaging.Package = System.IO.Packaging.Package.Open(retStream, IO.FileMode.Create)
            ' The in-memory package uses maximum compression; it is disposed before the stream is
            ' rewound and returned.
            Using xpsDoc As New System.Windows.Xps.Packaging.XpsDocument(xpsPackage, System.IO.Packaging.CompressionOption.Maximum)
                Dim xsm As New System.Windows.Xps.Serialization.XpsSerializationManager(New System.Windows.Xps.Serialization.XpsPackagingPolicy(xpsDoc), False)
                Dim dynamicPaginator As DocumentPaginator = DirectCast(fdoc, IDocumentPaginatorSource).DocumentPaginator
                'Change default paper size
                dynamicPaginator.PageSize = New Size(width, height)

                ' A Windows Forms save dialog with an overwrite prompt; the default file name and
                ' xps extension are preset.
                Using sfd As New System.Windows.Forms.SaveFileDialog
                    With sfd
                        .DefaultExt = "xps"
                        .Filter = "XPS files (*.xps)|*.xps|All files (*.*)|*.*"
                        .FilterIndex = 1
                        .FileName = "Worksheet.xps"
                        .OverwritePrompt = True
                        .Title = "WIC Participant and Program Characteristics"
                        If (.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                            ' Writing to the chosen file happens before the in-memory copy, and
                            ' this writer is disposed first, which closes the output file.
                            Using resultXps As New System.Windows.Xps.Packaging.XpsDocument(.FileName, IO.FileAccess.Write)
                                Dim resultWriter As System.Windows.Xps.XpsDocumentWriter = System.Windows.Xps.Packaging.XpsDocument.CreateXpsDocumentWriter(resultXps)
                                resultWriter.Write(dynamicPaginator)
                            End Using

                            ' Commit flushes the serialized pages into the in-memory package
                            ' before the enclosing Using blocks dispose it.
                            xsm.SaveAsXaml(dynamicPaginator)
                            xsm.Commit()
                        End If
                    End With
                End Using

            End Using

        End Using

        ' Rewound so a reader starts at the first byte.
        retStream.Position = 0
        Return retStream
    End Function

#Region " Commands "
    ''' <summary>
    ''' Each command getter returns a new RelayCommand. Save requires update access, and the tab
    ''' commands below require read access for the same secured feature.
    ''' </summary>
    Public ReadOnly Property SaveCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function() SecurityManager.HasUpdateAccess(SecuredFeatures.ParticipantAndProgramCharacteristicsStudy, True))
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
    Public ReadOnly Property WorksheetMakeVisibleCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnMakeWorksheetVisible, Function() SecurityManager.HasAccess(SecuredFeatures.ParticipantAndProgramCharacteristicsStudy, True))
        End Get
    End Property

    Public ReadOnly Property InitialMDSMakeVisibleCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnMakeInitialMDSVisible, Function() SecurityManager.HasAccess(SecuredFeatures.ParticipantAndProgramCharacteristicsStudy, True))
        End Get
    End Property
    Public ReadOnly Property ReviewMakeVisibleCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnMakeReviewVisible, Function() SecurityManager.HasAccess(SecuredFeatures.ParticipantAndProgramCharacteristicsStudy, True))
        End Get
    End Property
    Public ReadOnly Property FinalMDSMakeVisibleCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnMakeFinalMDSVisible, Function() SecurityManager.HasAccess(SecuredFeatures.ParticipantAndProgramCharacteristicsStudy, True))
        End Get
    End Property
    Public ReadOnly Property CreateDataFileCommand() As System.Windows.Input.ICommand
        Get
            ' Create depends only on the page not being read-only; no sent flag gates it.
            Return New RelayCommand(AddressOf OnCreateDataFileCommand, Function(param) CanCreateDataFileCommand())
        End Get
    End Property

    Private Function CanCreateDataFileCommand() As Boolean
        Return Not Me.PageIsReadOnly
    End Function
    Public ReadOnly Property SendDataFileCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSendDataFileCommand, Function(param) CanSendDataFileCommand())
        End Get
    End Property

    ''' <summary>
    ''' Send stays disabled until a create is recorded, either from this year's logs or from a
    ''' successful create.
    ''' </summary>
    Private Function CanSendDataFileCommand() As Boolean
        Return Me.IsInitialDataSent AndAlso Not Me.PageIsReadOnly
    End Function

    Public ReadOnly Property ConfigureProcessCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnConfigureProcessCommand, Function(param) CanConfigureProcessCommand())
        End Get
    End Property

    ''' <summary>
    ''' Configure uses the same gate as Send.
    ''' </summary>
    Private Function CanConfigureProcessCommand() As Boolean
        Return Me.IsInitialDataSent AndAlso Not Me.PageIsReadOnly
    End Function

    Public ReadOnly Property OpenCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnOpenCommand, Function(param) canOpenCommand())
        End Get
    End Property

    Private Function canOpenCommand() As Boolean
        Return Me.CanOpen AndAlso Not Me.PageIsReadOnly
    End Function

    Public ReadOnly Property CloseCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCloseCommand, Function(param) canCloseCommand())
        End Get
    End Property

    ''' <summary>
    ''' Close needs the program open and this year's review sent. For example, a program opened but
    ''' never transmitted this year cannot be closed.
    ''' </summary>
    Private Function canCloseCommand() As Boolean
        Return Me.IsProgramOpen AndAlso Me.IsReviewDataSent AndAlso Not Me.PageIsReadOnly
    End Function
#End Region

    ''' <summary>
    ''' Type of Workbatch
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum BatchType
        FileProcess
        Calculation
        SingleProcess
    End Enum
End Class

' Backs the screen for editing one dietary contact: its assessment questions, its inappropriate
' nutrition practices (INPs), its comment thread and its scanned documents. The constructor builds
' a question reader from the individual's WIC category and age category, and it snapshots the INPs
' when the contact is locked after certification. Save validates, saves the comment thread, writes
' the checked INPs and the selected answers back onto the contact, and saves the scanned files.
' When a certified record has changed, it then turns the contact into a new record before
' persisting it. The PageIsDirty override combines the flags from every part, so that save prompts
' and the clone decision see any change.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Services
Imports Tormevo.Model

Public Class DietaryContactContent
    Inherits ViewModelBase
#Region " Properties"
    ''' <summary>
    ''' Cache of checklist items for the view. It is built lazily by CombineINPS on first read of
    ''' IndividualINPS and is not rebuilt after that.
    ''' </summary>
    Private m_INPS As List(Of INP)
    Private m_QuestionFlowDocumentReader As QuestionFlowDocumentReader
    Private m_DietaryContact As Model.DietaryContact
    Private m_IsWoman As Boolean
    Private m_Woman As Woman
    Private m_Application As Tormevo.Model.Application
    ''' <summary>
    ''' Display-order range written by SetDisplayOrderIndexes: 1–12 for Child1, 13–21 for other
    ''' children and 22–26 for anyone who is not a child.
    ''' </summary>
    Private m_StartIndex As Integer
    Private m_EndIndex As Integer

#End Region

#Region " Properties for Sync Framework"

    ''' <summary>
    ''' Set once a question reader exists, either in the constructor or in ImportTelehealthData.
    ''' </summary>
    Private m_HasQuestions As Boolean = False

    Private m_ScanningDialogsVM As ScanningDialogsControlVM

#End Region

    Sub New(ByVal DietaryContact As Model.DietaryContact, Optional ByVal ScanningDialogsVM As ScanningDialogsControlVM = Nothing)
        Dim lWic As WicCategory
        Dim lChild As Child

        m_DietaryContact = DietaryContact
        ' A contact locked after certification loses its thread ID, so ThreadedCommentsVM starts
        ' an empty thread and saving that thread gives the contact a new ID.
        If DietaryContact.IsLockedAfterCertification Then
            m_DietaryContact.CommentThreadID = Nothing   ' force new CommentThread on Save
        End If

        m_ScanningDialogsVM = ScanningDialogsVM

        ' m_Woman is still Nothing at this point, so the cast happens only when the individual
        ' exists and reports IsWoman.
        m_Woman = If(m_Woman Is Nothing AndAlso m_DietaryContact.Individual IsNot Nothing AndAlso m_DietaryContact.Individual.IsWoman, DirectCast(m_DietaryContact.Individual, Woman), Nothing)
        lChild = If(m_DietaryContact.Individual.IsChild, DirectCast(m_DietaryContact.Individual, Child), Nothing)

        ' lWic gets a value only for a woman or a child; any other individual passes the type's
        ' default WIC category to GetAssessmentQuestions.
        If m_Woman IsNot Nothing Then
            lWic = m_Woman.WicCategory
            m_IsWoman = True
        ElseIf lChild IsNot Nothing Then
            lWic = lChild.WicCategory
        End If
        Dim AssessmentQuestions As List(Of AssessmentQuestion) = Nothing
        If DietaryContact.Individual.DietaryAgeCategory IsNot Nothing Then
            AssessmentQuestions = m_DietaryContact.GetAssessmentQuestions(lWic, DietaryContact.Individual.DietaryAgeCategory.ID)
        End If
        ' A nonzero Count converts to True here, so the reader is created only when at least one
        ' question came back.
        If AssessmentQuestions IsNot Nothing AndAlso AssessmentQuestions.Count Then
            Dim AssessmentAnswers As List(Of AssessmentAnswer) = m_DietaryContact.AssessmentAnswers
            ' Existing answers are handed to the reader only when there are some, so a contact
            ' without answers opens with nothing preselected.
            If AssessmentAnswers IsNot Nothing AndAlso AssessmentAnswers.Count Then
                m_QuestionFlowDocumentReader = New QuestionFlowDocumentReader(AssessmentQuestions, AssessmentAnswers)
            Else
                m_QuestionFlowDocumentReader = New QuestionFlowDocumentReader(AssessmentQuestions)
            End If
            ' Lets edits made inside the reader mark this page dirty.
            AddHandler m_QuestionFlowDocumentReader.PropertyChanged, AddressOf OnQuestionFlowDocumentReaderPropertyChanged
            m_HasQuestions = True
        End If
        m_Application = DietaryContact.Individual.Application
        ' create a copy of the InappropriateNutritionPractices so we can compare for changes during save
        If m_DietaryContact.ID > 0 AndAlso (m_DietaryContact.IsLockedAfterCertification) Then
            m_OrigINP = New List(Of DietaryContactInappropriateNutritionPractice)(m_DietaryContact.InappropriateNutritionPractices.Select(Function(_INP) New DietaryContactInappropriateNutritionPractice With {.DietaryContactID = _INP.DietaryContactID, .InappropriateNutritionPractice = _INP.InappropriateNutritionPractice})).ToList()
        End If

    End Sub

#Region " Single Selection Question Properties"

    Public ReadOnly Property InappropriateNutritionalPractices As List(Of Tormevo.Model.Lookup.InappropriateNutritionPractice)
        Get
            ' Recomputed and returned as a new list on every read. It keeps only the configured
            ' practices whose WIC category ID equals the individual's current category.
            Dim ips = Configuration.Current.InappropriateNutritionPractices
            Dim lWicCategory = m_DietaryContact.Individual.GetWICCategory()
            Return ips.Where(Function(_Item) _Item.WICCategory.ID = lWicCategory).ToList()
        End Get
    End Property

    Public ReadOnly Property QuestionFlowDocumentReader As QuestionFlowDocumentReader
        Get
            Return m_QuestionFlowDocumentReader
        End Get
    End Property

#End Region

#Region " Inappropriate Nutritional Practices Property"

    Public ReadOnly Property IndividualINPS As IList(Of INP)
        Get
            ' The first read builds the cached checklist. Both the PageIsDirty getter and
            ' UpdateINPS go through here.
            If m_INPS Is Nothing Then CombineINPS()
            Return m_INPS
        End Get
    End Property

#End Region

#Region " Contact Member Properties w/ Validation "

    Property ContactStaffAppUserID As Integer
        Get
            ' The getter reads the ID from the linked staff user object, while the setter writes
            ' the plain ID field on the contact.
            Return m_DietaryContact.ContactStaffAppUser.ID
        End Get
        Set(ByVal value As Integer)
            m_DietaryContact.ContactStaffAppUserID = value
        End Set
    End Property

    ReadOnly Property IsWoman As Boolean
        Get
            Return Not m_Woman Is Nothing
        End Get
    End Property

#End Region
#Region " Properties for Sync Framework"

    ReadOnly Property HasQuestions As Boolean
        Get
            Return m_HasQuestions
        End Get
    End Property

    Public ReadOnly Property ScanningDialogsVM As ScanningDialogsControlVM
        Get
            Return m_ScanningDialogsVM
        End Get
    End Property

    ''' <summary>
    ''' Drives both the scanned-document list command and whether the scanning dialog's dirty flag
    ''' counts toward PageIsDirty.
    ''' </summary>
    Public ReadOnly Property IsScannedDocumentListButtonEnabled As Boolean
        Get
            Return m_DietaryContact.ScannedDocuments.Count > 0
        End Get
    End Property

    Private m_ThreadedCommentsVM As ThreadedComments
    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            ' Created on first use only, so the handlers below are attached a single time. An
            ' existing thread ID loads that thread; otherwise an empty thread is started.
            If m_ThreadedCommentsVM Is Nothing Then
                If m_DietaryContact.CommentThreadID.HasValue Then
                    m_ThreadedCommentsVM = New ThreadedComments(New CommentThread With {.ID = m_DietaryContact.CommentThreadID.Value})
                Else
                    m_ThreadedCommentsVM = New ThreadedComments()
                End If
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property
    ''' <summary>
    ''' Handles comment add, edit and delete. It acts only while the comments view model does not
    ''' report itself dirty, and it then reassigns the combined PageIsDirty through this class's
    ''' setter.
    ''' </summary>
    Private Sub NotifyThreadedCommentsUpdated(commentItem As CommentItem)
        If m_ThreadedCommentsVM IsNot Nothing AndAlso Not m_ThreadedCommentsVM.PageIsDirty Then
            PageIsDirty = PageIsDirty
        End If
    End Sub
#End Region
#Region " Methods "

    ''' <summary>
    ''' Builds the INP list for the individual's category and checks the ones recorded on the contact
    ''' </summary>
    Private Sub CombineINPS()
        ' Starts every practice in the category unchecked, then checks each one whose ID appears
        ' on the contact. For example, with lookup IDs {4, 5, 6} and recorded IDs {5}, only item 5
        ' comes out checked.
        Dim inps As New List(Of INP)
        SetDisplayOrderIndexes()
        inps = (From _i In InappropriateNutritionalPractices
                Select New INP(_i.Name, _i.ID, False)).ToList()

        For Each inp As DietaryContactInappropriateNutritionPractice In m_DietaryContact.InappropriateNutritionPractices
            For i As Integer = 0 To inps.Count - 1
                If inps(i).Id = inp.InappropriateNutritionPracticesID Then inps(i).Checked = True
            Next
        Next
        m_INPS = inps
    End Sub
    ''' <summary>
    ''' Rebuilds the contact's INP rows from the checklist: one row for each checked item whose ID
    ''' is still among the category's practices. In Save, the earlier PageIsDirty check has already
    ''' built the checklist, so clearing the contact's rows first does not reset the checkboxes.
    ''' </summary>
    Private Sub UpdateINPS()
        Dim InappropriateNutritionPractiices = InappropriateNutritionalPractices
        m_DietaryContact.InappropriateNutritionPractices.Clear()
        For Each INP As INP In IndividualINPS
            For i As Integer = 0 To InappropriateNutritionPractiices.Count - 1
                If INP.Checked AndAlso InappropriateNutritionPractiices(i).ID = INP.Id Then
                    Dim DINPS As New DietaryContactInappropriateNutritionPractice
                    DINPS.DietaryContactID = m_DietaryContact.ID
                    DINPS.InappropriateNutritionPracticesID = InappropriateNutritionPractiices(i).ID
                    m_DietaryContact.AddInappropriateNutritionPractice(DINPS)
                End If
            Next
        Next
        RaisePropertyChanged("IndividualINPS")
    End Sub
    ''' <summary>
    ''' Checks for changes in AssessmentAnswers since input loaded
    ''' </summary>
    ''' <remarks>
    ''' If the input did not have previous AssessmentAnswers then we do not have to check for updates
    ''' If the ID of the input is zero then the IsLocked property was reset and we need to update all
    ''' </remarks>
    Private Function UpdateAssessmentAnswers() As Boolean
        Dim QFDRSelectedAnswers As IList(Of AssessmentAnswer) = New List(Of AssessmentAnswer)
        If m_QuestionFlowDocumentReader IsNot Nothing Then
            QFDRSelectedAnswers = m_QuestionFlowDocumentReader.SelectedAnswers
        End If
        Dim areEqual As Boolean = False
        If m_DietaryContact.ID > 0 Then
            areEqual = True
            m_OldAssessmentAnswers = m_DietaryContact.AssessmentAnswers.Select(Function(_OAA) New AssessmentAnswer With {.AssessmentQuestion = _OAA.AssessmentQuestion,
                                                                                              .AssessmentQuestionAnswer = _OAA.AssessmentQuestionAnswer,
                                                                                              .AssessmentQuestionAnswerID = _OAA.AssessmentQuestionAnswerID,
                                                                                              .AssessmentQuestionID = _OAA.AssessmentQuestionID,
                                                                                              .DietaryContactID = _OAA.DietaryContactID,
                                                                                              .FamilyAssessmentContactID = Nothing,
                                                                                              .FreeFormAnswerText = _OAA.FreeFormAnswerText,
                                                                                              .ID = _OAA.ID}).ToList()
            If (m_OldAssessmentAnswers.Count <> QFDRSelectedAnswers.Count) Then
                areEqual = False
            End If
        End If

        m_DietaryContact.AssessmentAnswers = New List(Of AssessmentAnswer)
        For Each asa As AssessmentAnswer In QFDRSelectedAnswers
            m_DietaryContact.AddAssessmentAnswer(asa)
        Next
        Return Not areEqual
    End Function

    ''' <summary>
    ''' An individual that is Nothing leaves both indexes at their previous values.
    ''' </summary>
    Private Sub SetDisplayOrderIndexes()
        Dim individual As Individual
        individual = m_DietaryContact.Individual
        If individual IsNot Nothing Then
            If individual.IsChild Then
                Dim child As Child
                child = DirectCast(individual, Child)
                If child.WicCategory = WicCategory.Child1 Then
                    m_StartIndex = 1
                    m_EndIndex = 12
                Else
                    m_StartIndex = 13
                    m_EndIndex = 21
                End If
            Else
                m_StartIndex = 22
                m_EndIndex = 26
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Opens the scanner on the contact's own document collection under the update permission.
    ''' OnScannerSaveButtonPressed runs when the user saves there.
    ''' </summary>
    Private Sub OnScan(ByVal param As Object)
        m_ScanningDialogsVM.AppPermissionCode = AppPermissions.DietaryContact_Update
        m_ScanningDialogsVM.OpenScannerDialog(
            m_DietaryContact.ScannedDocuments,
            AddressOf OnScannerSaveButtonPressed,
            Nothing)
    End Sub
    ''' <summary>
    ''' A scan counts as an edit: both the reader and the page are marked dirty, and the list
    ''' button's enabled state is refreshed now that documents may exist.
    ''' </summary>
    Private Sub OnScannerSaveButtonPressed()

        If Me.QuestionFlowDocumentReader IsNot Nothing Then
            Me.QuestionFlowDocumentReader.PageIsDirty = True
        End If
        PageIsDirty = True
        ' update the state of the Scanned Doc List button
        RaisePropertyChanged("IsScannedDocumentListButtonEnabled")
    End Sub
    Private Sub OnScannedDocumentList(ByVal param As Object)
        m_ScanningDialogsVM.AppPermissionCode = AppPermissions.DietaryContact_Update
        m_ScanningDialogsVM.OpenScannedDocumentsListDialog(
            m_DietaryContact.ScannedDocuments,
            AddressOf OnScannedDocumentListSaveButtonPressed,
            Nothing)
    End Sub
    ''' <summary>
    ''' Saving from the list dialog only refreshes the button state; it does not mark the page dirty
    ''' here.
    ''' </summary>
    Private Sub OnScannedDocumentListSaveButtonPressed()
        ' update the state of the Scanned Doc List button
        RaisePropertyChanged("IsScannedDocumentListButtonEnabled")
    End Sub
#Region " Commands & Command Handlers "

    ''' <summary>
    ''' The applicant-update event and OnDietaryContactSave fire only when Save returns True,
    ''' meaning the page is valid and its dirty flag was cleared.
    ''' </summary>
    Private Sub OnSave(ByVal NavigateTo As Object)
        If Save() Then
            EventAggregatorservice.EventService.GetEvent(Of Events.UpdateCurrentApplicantEvent).Publish(m_Application.Individual)
            RaiseEvent OnDietaryContactSave(Me, Nothing)
        End If
    End Sub

    Private Sub OnCancel(ByVal NavigateTo As Object)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

#End Region

#Region " Private Methods & Event Handlers "

    ''' <summary>
    ''' Only a change to dirty is passed up; the reader going clean does not clear this page. The
    ''' base setter is used so the override does not reset the INP and scanning flags.
    ''' </summary>
    Private Sub OnQuestionFlowDocumentReaderPropertyChanged(ByVal sender As Object, ByVal args As PropertyChangedEventArgs)
        If args.PropertyName = "PageIsDirty" Then
            If m_QuestionFlowDocumentReader.PageIsDirty Then
                MyBase.PageIsDirty = True
                RaisePropertyChanged("PageIsDirty")
            End If
        End If
    End Sub

#End Region

    Public Event OnDietaryContactSave(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event OnValidation(ByVal ShowErrorSummary As Boolean)

#Region " Validation "

    ''' <summary>
    ''' Combines the page's own errors with the reader's errors, when a reader exists.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors() As IEnumerable(Of System.Tuple(Of String, MessageType))
        Get
            Dim errors As IEnumerable(Of System.Tuple(Of String, MessageType)) = MyBase.ValidationErrors
            If Me.QuestionFlowDocumentReader IsNot Nothing Then
                errors = errors.Concat(Me.QuestionFlowDocumentReader.ValidationErrors)
            End If

            Return errors
        End Get
    End Property

    Public Overrides Property PageIsDirty As Boolean
        Get
            ' Reading this builds the INP checklist and the comments view model if they do not
            ' exist yet. The scanning flag counts only while the contact has at least one scanned
            ' document.
            Return MyBase.PageIsDirty OrElse IndividualINPS.Any(Function(_INP) _INP.PageIsDirty) OrElse Me.ThreadedCommentsVM.PageIsDirty OrElse (Me.ScanningDialogsVM.PageIsDirty AndAlso Me.IsScannedDocumentListButtonEnabled)
        End Get
        Set(ByVal value As Boolean)

            ' Clearing resets the INP and scanning flags; setting True leaves them alone. The
            ' comment thread's flag is not reset here.
            If Not value Then
                IndividualINPS.ToList().ForEach(Sub(inp) inp.PageIsDirty = False)
                Me.ScanningDialogsVM.PageIsDirty = False
            End If
            MyBase.PageIsDirty = value
        End Set
    End Property

#End Region

#Region " Commands & Command Handlers "

    ''' <summary>
    ''' Each read of these properties returns a new RelayCommand.
    ''' </summary>
    ReadOnly Property SaveDietary() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ReadOnly Property ScanCommand() As ICommand
        Get
            ' Scanning is allowed only with update access for dietary contacts and while the page
            ' is not read-only.
            Return New RelayCommand(AddressOf OnScan, Function() SecurityManager.HasUpdateAccess(AppPermissions.DietaryContact_Update, Not PageIsReadOnly))
        End Get
    End Property

    ReadOnly Property ScannedDocumentListCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnScannedDocumentList, Function() SecurityManager.HasAccess(AppPermissions.DietaryContact_Update, Me.IsScannedDocumentListButtonEnabled))
        End Get
    End Property


#End Region

#Region " Service Methods "

    ''' <summary>
    ''' The reader's pre-save check runs first. An invalid reader raises OnValidation(True) so the
    ''' error summary is shown, and it fails at once. Otherwise the result falls through to the
    ''' page's own IsValid.
    ''' </summary>
    Function Validate() As Boolean

        If Me.QuestionFlowDocumentReader IsNot Nothing Then
            Me.QuestionFlowDocumentReader.CheckPreSaveValidation()
            If Not Me.QuestionFlowDocumentReader.IsValid Then
                RaiseEvent OnValidation(True)
                Return False
            Else
                RaiseEvent OnValidation(False)
            End If
        End If

        Return Me.IsValid
    End Function

    Function Save() As Boolean

        Try

            ' With nothing changed, the user is asked about entering information and no save
            ' happens. Any answer other than Yes navigates forward.
            If Not PageIsDirty Then
                ShowMessageBox(String.Format(StringTable.DietaryContact.InformationalMessages.PageNotDirtySaveMessage, "&"), "Enter Information?",
                               MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnMessageBoxClosed, False)
                Return False
            End If

            ' check whether the page is valid for saving
            If Validate() Then

                ' Save the comment thread first because the CommentThreadID is a calculated value that is saved
                If Me.ThreadedCommentsVM.PageIsDirty Then
                    ' commentthread save failed - user is notified in save method
                    If m_ThreadedCommentsVM.SaveCommentThread(False) Then
                        ' The new thread ID is stored before the contact is persisted. If the
                        ' thread save fails, the contact keeps its previous thread ID.
                        m_DietaryContact.CommentThreadID = m_ThreadedCommentsVM.CommentThreadID
                    End If
                End If
                ' update INPs
                UpdateINPS()
                Dim IsAssessmentAnswersUpdated As Boolean = False
                If Me.QuestionFlowDocumentReader IsNot Nothing Then
                    ' UpdateAssessmentAnswers runs only when there is a reader; without one, the
                    ' stored answers are left untouched.
                    IsAssessmentAnswersUpdated = UpdateAssessmentAnswers()
                End If
                Services.FileService.Current.SaveFiles(m_DietaryContact.ScannedDocuments)
                ' This must run after the INPs and answers are written and before persistence, so
                ' that a cloned record goes out with zeroed IDs.
                CloneDietaryContactIfUsedInCertification(IsAssessmentAnswersUpdated)

                Dim AffectedRows = m_DietaryContact.AddorUpdateDietaryContactWithAssessmentAnswers()
                If m_Application IsNot Nothing Then
                    m_Application.AddOrUpdateDietaryContact(m_DietaryContact)
                End If
                PostStatusMessage(m_DietaryContact.Individual.FullName & " " & StringTable.DietaryContact.InformationalMessages.SaveSuccess)
                ' The clone check above still saw the page as dirty, because the flag is cleared
                ' only after persistence.
                PageIsDirty = False
            End If
        Catch ex As Exception
            PostStatusMessage(StringTable.DietaryContact.InformationalMessages.SaveFail)
            ' The failure message is posted before the exception propagates to the caller.
            Throw ex
        End Try
        ' Success means the page is valid and no longer dirty, so the early return above and a
        ' failed validation both yield False.
        Return IsValid AndAlso Not PageIsDirty
    End Function


#End Region

    Public Function ImportTelehealthData(ByVal PortalData As TelehealthPortalData) As Boolean
        Dim lAssessmentQuestions As List(Of AssessmentQuestion) = Nothing
        ' Uses the application's individual and GetWICCategory, not the constructor's woman or
        ' child cast, to pick the questions.
        If Me.m_Application.Individual.DietaryAgeCategory IsNot Nothing Then
            lAssessmentQuestions = m_DietaryContact.GetAssessmentQuestions(Me.m_Application.Individual.GetWICCategory(), Me.m_Application.Individual.DietaryAgeCategory.ID)
        End If
        ' With no questions found, the existing reader is kept. The question loop below needs a reader.
        If lAssessmentQuestions IsNot Nothing AndAlso lAssessmentQuestions.Count Then
            Dim AssessmentAnswers As List(Of AssessmentAnswer) = m_DietaryContact.AssessmentAnswers
            If m_QuestionFlowDocumentReader IsNot Nothing Then
                ' The old reader's handler is removed before it is replaced, so a discarded reader
                ' can no longer mark this page dirty.
                RemoveHandler m_QuestionFlowDocumentReader.PropertyChanged, AddressOf OnQuestionFlowDocumentReaderPropertyChanged
            End If
            If AssessmentAnswers IsNot Nothing AndAlso AssessmentAnswers.Count Then
                m_QuestionFlowDocumentReader = New QuestionFlowDocumentReader(lAssessmentQuestions, AssessmentAnswers)
            Else
                m_QuestionFlowDocumentReader = New QuestionFlowDocumentReader(lAssessmentQuestions)
            End If
            AddHandler m_QuestionFlowDocumentReader.PropertyChanged, AddressOf OnQuestionFlowDocumentReaderPropertyChanged
            m_HasQuestions = True
            RaisePropertyChanged("HasQuestions")
        End If

        'this  loop finds the added actions and looks fo matching questions
        If PortalData.DietHealthList IsNot Nothing AndAlso m_QuestionFlowDocumentReader IsNot Nothing Then
            For Each _QuestionVM As QuestionVM In m_QuestionFlowDocumentReader.Questions

                ' The first match is by question ID. When no portal item has this ID, the question
                ' text minus everything up to its first space is matched instead. For example,
                ' "12. Eats fruit" is searched as "Eats fruit", and a text with no space is
                ' searched whole.
                Dim ThAssQuestion = (From x In PortalData.DietHealthList Where x.QuestionID = _QuestionVM.ID).ToList

                Dim DefaultQuestion As Boolean = False
                'if the question iD can not be matched we assume this is a placeholder check by  question text
                If ThAssQuestion Is Nothing Or ThAssQuestion.Count <= 0 Then
                    Dim AssessmentQuestion As String = _QuestionVM.QuestionText
                    Dim Index = AssessmentQuestion.IndexOf(" ")
                    Dim SearchedQuestion = AssessmentQuestion.Remove(0, Index + 1)
                    ThAssQuestion = (From x In PortalData.DietHealthList Where x.QuestionText = SearchedQuestion).ToList
                    DefaultQuestion = True
                End If

                'finds matching quesiton_Answer with the question
                If ThAssQuestion IsNot Nothing And ThAssQuestion.Count > 0 Then

                    For Each _QuestionAnswerVM As QuestionAnswerVM In _QuestionVM.QuestionAnswers

                        Dim portalAnswer As TelehealthAssessmentQA
                        'if the question iD can not be matched we assume this is a placeholder check by  question text
                        If DefaultQuestion Then
                            ' Questions matched by text also match their answers by answer text;
                            ' questions matched by ID match their answers by answer ID.
                            portalAnswer = (From x In ThAssQuestion Where x.AnswerText = _QuestionAnswerVM.AnswerText).FirstOrDefault
                        Else
                            portalAnswer = (From x In ThAssQuestion Where x.AnswerID = _QuestionAnswerVM.ID).FirstOrDefault
                        End If

                        ' Each answer is cleared before matching, so on a matched question the
                        ' portal data replaces any earlier selection instead of adding to it.
                        _QuestionAnswerVM.IsSelected = False

                        If portalAnswer IsNot Nothing Then

                            _QuestionAnswerVM.IsSelected = True

                            'if the answer type adds an action
                            If _QuestionAnswerVM.IsFreeForm Then
                                ' For free-form answers, the portal's answer text becomes the
                                ' typed answer.
                                _QuestionAnswerVM.FreeFormAnswerText = portalAnswer.AnswerText
                            End If

                        End If

                    Next

                End If



                ' Raised once per question in the reader.
                RaisePropertyChanged("QuestionFlowDocumentReader")

            Next

        End If

        ' Every path that reaches here returns True.
        Return True
    End Function

    Private Sub OnMessageBoxClosed(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result <> MessageBoxResult.Yes Then EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateForwardEvent).Publish(Nothing)
    End Sub
    ''' <summary>
    ''' A certified record with any change is turned into a new record: its ID is set to 0, it is
    ''' unlocked and dated today, and every INP row and answer row gets zero IDs so that persistence
    ''' adds them instead of updating the certified ones.
    ''' </summary>
    Private Sub CloneDietaryContactIfUsedInCertification(ByVal IsAssessmentAnswersUpdated As Boolean)

        ' check if saving a DietaryContact and record was used in certification
        ' if used in certification, clone DietaryContact and save a new one instead
        If m_DietaryContact.ID > 0 AndAlso m_DietaryContact.IsLockedAfterCertification Then
            ' clone the dietary contact and save a new Inappropriate Nutrition Practices and assessmentanswers if updated
            If Me.PageIsDirty OrElse IsAssessmentAnswersUpdated OrElse CheckForInappropriateNutritionPracticeChanges() Then
                With m_DietaryContact
                    .ID = 0
                    .IsLockedAfterCertification = False
                    .ContactDate = TormevoDate.Today
                End With

                For Each lINP In m_DietaryContact.InappropriateNutritionPractices
                    lINP.DietaryContactID = 0
                    lINP.ID = 0
                Next

                For Each AsA In m_DietaryContact.AssessmentAnswers
                    AsA.DietaryContactID = 0
                    AsA.ID = 0
                Next


            End If
        End If
    End Sub
    ' stores the original INP from a certified DietaryContact so we can compare and
    ' tell if they have changed
    Private m_OrigINP As List(Of DietaryContactInappropriateNutritionPractice) = Nothing
    ''' <summary>
    ''' Reports a change when the counts differ or when any original practice ID is missing from the
    ''' current rows. For example, original {3, 7} and current {3, 9} have equal counts, but 7 is
    ''' missing, so the result is True.
    ''' </summary>
    Private Function CheckForInappropriateNutritionPracticeChanges() As Boolean

        Dim Changed As Boolean = Not m_DietaryContact.InappropriateNutritionPractices.Count = m_OrigINP.Count
        If Changed Then Return Changed
        For Each _INP In m_OrigINP
            If Not m_DietaryContact.InappropriateNutritionPractices.Any(Function(_NPS) _NPS.InappropriateNutritionPracticesID = _INP.InappropriateNutritionPracticesID) Then
                Return True
            End If
        Next

        Return False

    End Function

    ' stores the original Assessment answers from a Certified DietaryContact and compares
    ' changes
    Private m_OldAssessmentAnswers As List(Of AssessmentAnswer)

End Class

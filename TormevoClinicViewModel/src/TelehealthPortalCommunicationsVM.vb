' Backs a telehealth communications page for one family. It loads the family's non-deleted
' messages and documents from TelehealthPortalData, adds display names, new flags and importance
' images to each, and exposes them through DocumentList and MessageList, which can be filtered.
' Commands open popups for writing a message, adding a document or viewing a document, or they ask
' for delete confirmation. The popup events and message-box callbacks then write to the model and
' re-run the matching Populate method, which rebuilds the full list and raises the change
' notification. m_Family and FamilyID are set once in the constructor and feed every query and
' every new record, so they must be in place before Initialize runs.
Imports Tormevo.Model
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows


Public Class TelehealthPortalCommunicationsVM
    Inherits ViewModelBase


#Region " Constructor "

    ''' <summary>
    ''' Delegates to the family overload using the navigation manager's current family, so that
    ''' family must already be set when the page is created.
    ''' </summary>
    Public Sub New()
        'Self contruct with globally held family information
        Me.New(ParticipantServicesNavigationManager.Current.CurrentFamily)

    End Sub

    ''' <summary>
    ''' The order matters: m_Family is assigned before FamilyID is read from it, and both come
    ''' before Initialize, whose populate calls query by FamilyID and read m_Family.ParentGuardian1
    ''' for names. A Nothing family throws when ID is read.
    ''' </summary>
    Public Sub New(ByVal family As Family)
        HelpLink = Help.MyMELVAVIA_Communications
        m_Family = family
        FamilyID = m_Family.ID

        'Perform any other initialization
        Initialize()
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Supplies ClinicID and ID for new records and the parent names shown on each item; it is only
    ''' assigned in the constructor.
    ''' </summary>
    Private Property m_Family As Family
    ''' <summary>
    ''' The Populate methods query by this value, not by m_Family.ID, so the two agree only while
    ''' FamilyID is left as the constructor set it.
    ''' </summary>
    Public Property FamilyID As Integer
    ''' <summary>
    ''' Defaults to False, so after the first load the lists show only items flagged as new.
    ''' </summary>
    Private m_IsShowAllCommunications As Boolean
    Private m_DocumentViewerPopup As DocumentViewerPopup
    ''' <summary>
    ''' A fresh new-message or new-document popup is created each time its send command runs, and
    ''' the save handler is attached to that fresh instance.
    ''' </summary>
    Private m_NewMessagePopup As TelehealthPortalNewMessagePopup
    Private m_TelehealthPortalDocumentPopup As TelehealthPortalDocumentPopup
    Private m_NewDocumentPopup As TelehealthPortalNewDocumentPopup

    ''' <summary>
    ''' Backend data
    ''' </summary>
    ''' <remarks></remarks>
    Private m_FullDocumentList As New List(Of TelehealthCommDocument)
    Private m_FullMessageList As New List(Of TelehealthCommMessage)


    ''' <summary>
    ''' When the filter is off, this returns a new list holding only documents whose IsNew is set.
    ''' When it is on, it returns the backing list itself. For example, with five documents of which
    ''' two were never opened, the view shows two until IsShowAllCommunications becomes True.
    ''' </summary>
    Public ReadOnly Property DocumentList As List(Of TelehealthCommDocument)
        Get
            If Not IsShowAllCommunications Then
                Return FullDocumentList.Where(Function(x) x.IsNew).ToList
            Else
                Return FullDocumentList
            End If
        End Get
    End Property
    ''' <summary>
    ''' Filters messages the same way DocumentList filters documents, using each message's IsNew
    ''' flag.
    ''' </summary>
    Public ReadOnly Property MessageList As List(Of TelehealthCommMessage)
        Get
            If Not IsShowAllCommunications Then
                Return FullMessageList.Where(Function(x) x.IsNew).ToList
            Else
                Return FullMessageList
            End If
        End Get
    End Property
    ''' <summary>
    ''' The setter raises no notification; the Populate methods raise DocumentList or MessageList
    ''' themselves after they assign a rebuilt list.
    ''' </summary>
    Public Property FullDocumentList As List(Of TelehealthCommDocument)
        Get
            Return m_FullDocumentList
        End Get
        Set(value As List(Of TelehealthCommDocument))
            m_FullDocumentList = value
        End Set
    End Property
    Public Property FullMessageList As List(Of TelehealthCommMessage)
        Get
            Return m_FullMessageList
        End Get
        Set(value As List(Of TelehealthCommMessage))
            m_FullMessageList = value
        End Set
    End Property

    Public Property IsShowAllCommunications As Boolean
        Get
            Return m_IsShowAllCommunications
        End Get
        Set(value As Boolean)
            m_IsShowAllCommunications = value
            ' Both filtered views are re-read by the view. Nothing is reloaded from the database,
            ' because the full lists already hold every non-deleted item.
            RaisePropertyChanged("DocumentList", "MessageList")
        End Set
    End Property

    ''' <summary>
    ''' Even though we are going to use this page, we are always read only
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Property PageIsDirty As Boolean
        Get
            ' Always False and the setter discards the value, so the page never reports unsaved
            ' changes.
            Return False
        End Get
        Set(value As Boolean)
            'Do nothing, since we dont want this property to change
        End Set
    End Property
    Public Property NewMessagePopup As TelehealthPortalNewMessagePopup
        Get
            Return m_NewMessagePopup
        End Get
        Set(ByVal value As TelehealthPortalNewMessagePopup)
            m_NewMessagePopup = value
            RaisePropertyChanged("NewMessagePopup")
        End Set
    End Property
    Public Property NewDocumentPopup As TelehealthPortalNewDocumentPopup
        Get
            Return m_NewDocumentPopup
        End Get
        Set(ByVal value As TelehealthPortalNewDocumentPopup)
            m_NewDocumentPopup = value
            RaisePropertyChanged("NewDocumentPopup")
        End Set
    End Property
    Public Property DocumentViewerPopup As DocumentViewerPopup
        Get
            Return m_DocumentViewerPopup
        End Get
        Set(ByVal value As DocumentViewerPopup)
            m_DocumentViewerPopup = value
            RaisePropertyChanged("DocumentViewerPopup")
        End Set
    End Property

    ''' <summary>
    ''' Asks SecurityManager with this page's own PageIsReadOnly. When it returns True, the delete,
    ''' toggle-importance and view commands cannot execute, while the send and cancel commands stay
    ''' available.
    ''' </summary>
    Public ReadOnly Property NavPageIsReadOnly As Boolean
        Get
            Return SecurityManager.IsReadOnly(10016, PageIsReadOnly)
        End Get
    End Property


#End Region

#Region " Commands "

    Public ReadOnly Property OnDeleteMessage As ICommand
        Get
            ' Each read builds a new RelayCommand whose can-execute check reads NavPageIsReadOnly
            ' again.
            Return New RelayCommand(AddressOf DeleteMessage, Function() Not NavPageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property OnDeleteDocument As ICommand
        Get
            Return New RelayCommand(AddressOf DeleteDocument, Function() Not NavPageIsReadOnly)
        End Get
    End Property


    Public ReadOnly Property OnToggleIsImportant As ICommand
        Get
            Return New RelayCommand(AddressOf ToggleImportantCommand, Function() Not NavPageIsReadOnly)
        End Get
    End Property


    Public ReadOnly Property OnSendNewMessage As ICommand
        Get
            ' Unlike delete, toggle and view, sending is not gated by NavPageIsReadOnly.
            Return New RelayCommand(AddressOf SendNewMessage)
        End Get
    End Property

    Public ReadOnly Property OnSendNewDocument As ICommand
        Get
            Return New RelayCommand(AddressOf SendNewDocument)
        End Get
    End Property

    Public ReadOnly Property OnViewDocument As ICommand
        Get
            Return New RelayCommand(AddressOf ViewDocument, Function() Not NavPageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property OnCancel As ICommand
        Get
            Return New RelayCommand(AddressOf Cancel)
        End Get
    End Property

#End Region

    Public Property TelehealthPortalDocumentPopup As TelehealthPortalDocumentPopup
        Get
            Return m_TelehealthPortalDocumentPopup
        End Get
        Set(ByVal value As TelehealthPortalDocumentPopup)
            m_TelehealthPortalDocumentPopup = value
            RaisePropertyChanged("TelehealthPortalDocumentPopup")
        End Set
    End Property

#Region " Methods "

    ''' <summary>
    ''' value must be a TelehealthCommDocument, because the assignment converts it at run time. The
    ''' flag is flipped and stamped with the user and time, then written with Update; the reload
    ''' recomputes ImportantImage from the stored flag.
    ''' </summary>
    Public Sub ToggleImportantCommand(ByVal value As Object)
        If value IsNot Nothing Then
            Dim selectedDoc As TelehealthCommDocument = value
            selectedDoc.IsImportant = Not selectedDoc.IsImportant
            selectedDoc.LastModifiedByAppUserID = AppUser.LoggedInUserID
            selectedDoc.LastModifiedDate = Date.Now
            selectedDoc.Update()

            'Re-populate the document list so that the sort order changes
            PopulateDocumentList()
        End If

    End Sub

    ''' <summary>
    ''' Nothing is deleted here: the document travels as the message box's passed parameter and
    ''' comes back to DeleteDocumentClose with the user's answer.
    ''' </summary>
    Public Sub DeleteDocument(value As Object)
        If value IsNot Nothing Then
            Dim selectedDoc As TelehealthCommDocument = value
            Me.ShowMessageBox(String.Format(StringTable.Family.Alerts.PromptMessages.DeleteCommDocument, selectedDoc.DocumentName), "Delete Document", MessageBoxButton.YesNo, MessageBoxImage.Question, value, AddressOf DeleteDocumentClose, False, False)
        End If
    End Sub
    Public Sub DeleteMessage(value As Object)
        If value IsNot Nothing Then
            Dim selectedMessage As TelehealthCommMessage = value
            ' Same confirmation flow as DeleteDocument, with DeleteMessageClose receiving the
            ' message.
            Me.ShowMessageBox(String.Format(StringTable.Family.Alerts.PromptMessages.DeleteCommMessage, selectedMessage.Message), "Delete Message", MessageBoxButton.YesNo, MessageBoxImage.Question, value, AddressOf DeleteMessageClose, False, False)
        End If
    End Sub
    ''' <summary>
    ''' The popup raises NewTelehealthCommMessage with the typed text, which OnAddNewMessage turns
    ''' into a saved record.
    ''' </summary>
    Private Sub SendNewMessage(ByVal Obj As Object)
        NewMessagePopup = New TelehealthPortalNewMessagePopup() With {.ShowPopup = True}
        AddHandler NewMessagePopup.NewTelehealthCommMessage, AddressOf OnAddNewMessage
    End Sub

    Private Sub OnAddNewMessage(NewMessage As String)
        Try
            ' Empty or Nothing text saves nothing, but the Finally block still resets the cursor
            ' and reloads the messages.
            If Not String.IsNullOrEmpty(NewMessage) Then
                ' The clinic and family IDs come from the family this view model was constructed
                ' with.
                Dim CurrentFamily As Family = m_Family
                ' FromClient False makes PopulateMessageList name the creating user as sender and
                ' the parent as recipient. Because FirstOpenedDate is Nothing, the message shows
                ' as new after the reload.
                Dim commMessage As New Model.TelehealthCommMessage With {
                    .ClinicID = CurrentFamily.ClinicID,
                    .FamilyID = CurrentFamily.ID,
                    .DeletedDate = Nothing,
                    .CreatedDate = Date.Now,
                    .CreatedByAppUserID = AppUser.LoggedInUserID,
                    .FirstOpenedDate = Nothing,
                    .FromClient = False,
                    .IsDeleted = False,
                    .LastModifiedByAppUserID = AppUser.LoggedInUserID,
                    .LastModifiedDate = Date.Now,
                    .Message = NewMessage
                }
                Dim DidSave As Boolean = commMessage.Save
            End If
        Finally
            ' Runs whether or not the save throws, so the cursor override is cleared and the list
            ' is refreshed even on failure; an exception still propagates afterwards.
            Mouse.OverrideCursor = Nothing
            PopulateMessageList()
        End Try
    End Sub

    Private Sub SendNewDocument(ByVal Obj As Object)
        NewDocumentPopup = New TelehealthPortalNewDocumentPopup() With {.ShowPopup = True}
        AddHandler NewDocumentPopup.NewDocumentAdded, AddressOf OnAddNewDocument
    End Sub

    ''' <summary>
    ''' Saving takes two steps: the content row is inserted first, and its returned ID links the
    ''' document record to it.
    ''' </summary>
    Private Sub OnAddNewDocument(NewDocument As Model.TelehealthCommDocument)
        Try
            Dim DocContent As New TelehealthDocumentContent With {
                .CreatedByAppUserID = AppUser.LoggedInUserID,
                .CreatedDate = Date.Now,
                .DocumentContent = NewDocument.DocumentContent,
                .LastModifiedByAppUserID = AppUser.LoggedInUserID,
                .LastModifiedDate = Date.Now
            }
            Dim DocContentID As Integer = TelehealthPortalData.InsertTelehealthDocumentContent(DocContent)
            ' A non-positive ID skips the document save, but the Finally block still reloads the
            ' list.
            If DocContentID > 0 Then
                Dim CurrentFamily As Family = m_Family
                NewDocument.Comments = String.Empty 'Temporary
                NewDocument.ClinicID = CurrentFamily.ClinicID
                NewDocument.FamilyID = CurrentFamily.ID
                NewDocument.CreatedByAppUserID = AppUser.LoggedInUserID
                NewDocument.CreatedDate = Date.Now
                NewDocument.DeletedDate = Nothing
                NewDocument.IsDeleted = False
                ' Marks the record itself as new, not only the in-memory flag that
                ' PopulateDocumentList derives from FirstOpenedDate.
                NewDocument.IsNew = True
                NewDocument.LastModifiedByAppUserID = AppUser.LoggedInUserID
                NewDocument.TelehealthDocumentContentID = DocContentID

                Dim DidSave As Boolean = NewDocument.Save
            End If

        Finally
            Mouse.OverrideCursor = Nothing
            PopulateDocumentList()
        End Try


    End Sub


    Public Sub ViewDocument(value As Object)
        If value IsNot Nothing Then
            Dim selectedDocument As TelehealthCommDocument = value
            ' The popup is shown before the open is recorded; the reload in UpdateFirstOpenedDate
            ' replaces FullDocumentList but not the document handed to the popup.
            Me.TelehealthPortalDocumentPopup = New TelehealthPortalDocumentPopup(selectedDocument) With {.ShowPopup = True}
            UpdateFirstOpenedDate(selectedDocument.ID)
        End If
    End Sub


    Private Sub UpdateFirstOpenedDate(DocID As Integer)

        ' Searches FullDocumentList rather than the filtered view, so the lookup works whatever
        ' the filter. Only documents from the client match, so opening a staff-sent document
        ' changes nothing.
        Dim doc As TelehealthCommDocument = FullDocumentList.Where(Function(x) x.ID = DocID AndAlso x.FromClient).FirstOrDefault
        If doc IsNot Nothing Then
            doc.FirstOpenedDate = Date.Now
            doc.FirstOpenedByTormevoUserID = AppUser.LoggedInUserID
            doc.Update()
            PopulateDocumentList()
        End If
    End Sub

#Region "Populate Lists"

    ''' <summary>
    ''' Messages load before documents, and each Populate method raises its own change notification.
    ''' </summary>
    Private Sub PopulateCommunicationLists()
        'Build the document list
        PopulateMessageList()
        PopulateDocumentList()
    End Sub

    Private Sub PopulateMessageList()

        ' Deleted rows are dropped in memory after the query, and the remaining messages are
        ' ordered with the most recently modified first.
        Dim notdeletedMessages = TelehealthPortalData.GetTelehealthFamilyCommMessages(FamilyID).Where(Function(x) Not x.IsDeleted)
        FullMessageList = notdeletedMessages.OrderByDescending(Function(x) x.LastModifiedDate).ToList
        For Each msg In FullMessageList
            ' A message from the client that was never opened is flagged new here and then stamped
            ' as opened at 341. It therefore shows as new during this load only, and on the next
            ' load its FirstOpenedDate has a value and the flag stays unset.
            If Not msg.FirstOpenedDate.HasValue Then
                msg.IsNew = True
            End If
            If msg.FromClient Then
                ' The sender shows as "LastName, FirstName" of ParentGuardian1, so that guardian
                ' must exist. The clinic name is looked up separately for each message.
                msg.FromName = m_Family.ParentGuardian1.LastName & ", " & m_Family.ParentGuardian1.FirstName
                msg.SentToName = Model.Clinic.GetClinic(msg.ClinicID).ClinicName
                If Not msg.FirstOpenedDate.HasValue Then
                    SetFirstOpenedDate(msg)

                End If

            Else
                ' Get the name of the user from the CreatedByAppUserID 
                msg.FromName = AppUser.GetUser(msg.CreatedByAppUserID).FullName
                msg.SentToName = m_Family.ParentGuardian1.FullName
            End If

        Next
        RaisePropertyChanged("MessageList")

    End Sub

    ''' <summary>
    ''' Set the First Opened Date of an existing document or message.  Document from the parent side.
    ''' Message from the Tormevo side
    ''' </summary>
    ''' <param name="Message">An instance of TelehealthCommMessage</param>
    ''' <remarks></remarks>
    Private Sub SetFirstOpenedDate(ByVal Message As TelehealthCommMessage)
        ' A Nothing message is ignored; otherwise the open time and current user are stamped and
        ' written straight to the record.
        If Message IsNot Nothing Then

            Message.FirstOpenedDate = Date.Now
            Message.FirstOpenedByTormevoUserID = AppUser.LoggedInUserID

            'Save the First Opened Date
            Message.Update() 'This is a bare bones UPDATE SQL only. No business logic just the SQL to update the record
        End If
    End Sub

    Private Sub PopulateDocumentList()
        'First read from the DB
        Dim notdeletedDocuments = TelehealthPortalData.GetTelehealthFamilyCommDocs(FamilyID).Where(Function(x) Not x.IsDeleted)
        ' Documents are ordered by CreatedDate, newest first, whereas messages are ordered by
        ' LastModifiedDate.
        FullDocumentList = notdeletedDocuments.OrderByDescending(Function(x) x.CreatedDate).ToList()

        'Next, mark newly received items as new
        For Each Doc In FullDocumentList
            If Not Doc.FirstOpenedDate.HasValue Then
                Doc.IsNew = True
            End If
            ' The flag image path is recomputed on every load from the stored IsImportant value,
            ' so a toggle only shows after a reload.
            If Doc.IsImportant Then
                Doc.ImportantImage = "\Resources\Images\flag_red.png"
            Else
                Doc.ImportantImage = "\Resources\Images\flag_green.png"
            End If

            ' For documents from the client, both the creator and the last updater show as the
            ' parent. Staff documents resolve two separate user lookups.
            If Doc.FromClient Then
                Doc.CreatedByName = m_Family.ParentGuardian1.LastName & ", " & m_Family.ParentGuardian1.FirstName
                Doc.LastUpdateByName = Doc.CreatedByName
                Doc.SentToName = Model.Clinic.GetClinic(Doc.ClinicID).ClinicName
            Else
                Doc.CreatedByName = AppUser.GetUser(Doc.CreatedByAppUserID).FullName
                Doc.LastUpdateByName = AppUser.GetUser(Doc.LastModifiedByAppUserID).FullName
                Doc.SentToName = m_Family.ParentGuardian1.FullName
            End If
        Next
        RaisePropertyChanged("DocumentList")
    End Sub


#End Region

#Region "Delete processing"

    Private Sub DeleteDocumentClose(e As MessageBoxButtonPressedEventArgs)
        ' Only a Yes answer acts; any other result leaves the document untouched.
        Select Case e.Result
            Case MessageBoxResult.Yes
                ' The record is kept and marked deleted with a time and user. PopulateDocumentList
                ' then filters it out by IsDeleted.
                Dim passedParameter = CType(e.PassedParameter, TelehealthCommDocument)
                'DB requirement to update DB. This will un-track this instance from the parent family
                'Assume that this is successful if no exceptions are thrown
                passedParameter.DeletedDate = Date.Now
                passedParameter.DeletedByTormevoUserID = AppUser.LoggedInUserID
                passedParameter.IsDeleted = True
                passedParameter.Update()

                'Re-populate the entire list. This may be overkill for the Delete, but will catch any other table 
                'that may be associated with this list. In this way, all the Lookups will be done from the DB

                'Populate the list to show the delete
                PopulateDocumentList()
            Case Else

        End Select
    End Sub

    Private Sub DeleteMessageClose(e As MessageBoxButtonPressedEventArgs)
        ' Mirrors DeleteDocumentClose: only Yes soft-deletes the message, and the reload hides it.
        Select Case e.Result
            Case MessageBoxResult.Yes
                Dim passedParameter = CType(e.PassedParameter, TelehealthCommMessage)
                'DB requirement to update DB. This will un-track this instance from the parent family
                'Assume that this is successful if no exceptions are thrown
                passedParameter.DeletedDate = Date.Now
                passedParameter.DeletedByTormevoUserID = AppUser.LoggedInUserID
                passedParameter.IsDeleted = True
                passedParameter.Update()
                'Re-populate the entire list. This may be overkill for the Delete, but will catch any other table 
                'that may be associated with this list. In this way, all the Lookups will be done from the DB

                'Populate the list to show the delete
                PopulateMessageList()
            Case Else

        End Select
    End Sub

#End Region

#End Region

#Region "Navigation"

    ''' <summary> Returns to the previous page --</summary>
    Private Sub Cancel(ByVal value As Object)
        ' Publishes the navigate-back event with no payload. Nothing needs saving first, because
        ' every change on this page is written as soon as it is made.
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Called last in the constructor, after m_Family and FamilyID are set, and loads both lists
    ''' once.
    ''' </summary>
    Private Sub Initialize()

        PopulateCommunicationLists()

    End Sub

#End Region


End Class

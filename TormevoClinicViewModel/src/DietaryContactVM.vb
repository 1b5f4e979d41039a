' Wraps one dietary contact record for display, exposing formatted dates, staff and audit fields,
' and lazily creating view models for its assessment answers and comment thread. Its
' scanned-documents command opens nothing itself: it raises OnScanListClicked with the wrapped
' contact, leaving the dialog to whichever owner subscribes, such as DietaryContactHistory, which
' attaches a handler to every row it builds.
Imports System.Windows.Input
''' <summary>
''' View model a single Dietary Contact.
''' </summary>
Public Class DietaryContactVM
    Inherits ViewModelBase

    Private m_DietaryContact As Model.DietaryContact
    Private m_AssessmentAnswers As AssessmentAnswers
    Private m_Application As Model.Application
    Private m_ThreadedCommentsVM As ThreadedComments

    ''' <summary>
    ''' Raised only by ScannedDocumentListCommand; the argument is the wrapped model contact.
    ''' </summary>
    Public Event OnScanListClicked(Contact As Model.DietaryContact)

    ''' <summary>
    '''     Gets the view-modeled object.
    ''' </summary>
    Public ReadOnly Property DietaryContact As Model.DietaryContact
        Get
            Return m_DietaryContact
        End Get
    End Property
    Public ReadOnly Property ContactDate As String
        Get
            ' Short date for the contact; the audit dates below use the default ToString format
            ' instead.
            Return m_DietaryContact.ContactDate.ToShortDateString()
        End Get
    End Property
    Public ReadOnly Property ContactStaff As String
        Get
            Return m_DietaryContact.ContactStaffAppUser.UserName
        End Get
    End Property
    Public ReadOnly Property CreatedDate As String
        Get
            Return m_DietaryContact.CreatedDate.ToString()
        End Get
    End Property
    Public ReadOnly Property LastModifiedDate As String
        Get
            Return m_DietaryContact.LastModifiedDate.ToString()
        End Get
    End Property
    Public ReadOnly Property CreatedBy As String
        Get
            Return m_DietaryContact.CreatedBy
        End Get
    End Property
    Public ReadOnly Property LastModifiedBy As String
        Get
            Return m_DietaryContact.LastModifiedBy
        End Get
    End Property
    Public ReadOnly Property HasAssessmentAnswers As Boolean
        Get
            Return m_DietaryContact.AssessmentAnswers IsNot Nothing AndAlso m_DietaryContact.AssessmentAnswers.Count > 0
        End Get
    End Property
    Public ReadOnly Property AssessmentAnswers As AssessmentAnswers
        Get
            ' Nothing both when the model list is Nothing and when it is empty; otherwise the
            ' wrapper is created once and reused, so a later reassignment of the model's list is
            ' not picked up.
            If HasAssessmentAnswers Then
                If m_AssessmentAnswers Is Nothing Then
                    m_AssessmentAnswers = New AssessmentAnswers() With {.AssessmentAnswerList = m_DietaryContact.AssessmentAnswers}
                End If
                Return m_AssessmentAnswers
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property HasScannedDocuments As Boolean
        Get
            Return Me.DietaryContact.ScannedDocuments.Count > 0
        End Get
    End Property
    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            If m_ThreadedCommentsVM Is Nothing Then
                ' A contact with a thread ID gets a wrapper around a CommentThread carrying only
                ' that ID; one without gets an empty ThreadedComments.
                If m_DietaryContact.CommentThreadID.HasValue Then
                    m_ThreadedCommentsVM = New ThreadedComments(New Model.CommentThread With {.ID = m_DietaryContact.CommentThreadID.Value})
                Else
                    m_ThreadedCommentsVM = New ThreadedComments()
                End If
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property
    Public ReadOnly Property DisplayComment As String
        Get
            Return ThreadedCommentsVM.DisplayComment
        End Get
    End Property

    Public ReadOnly Property ScannedDocumentListCommand() As ICommand
        Get
            ' A new command is built on each read; it can run only when SecurityManager.HasAccess
            ' grants the scanned-documents permission, with HasScannedDocuments passed as its
            ' second argument.
            Return New RelayCommand(AddressOf OnScannedDocumentList, Function() SecurityManager.HasAccess(SecurityManager.eSecurityValueEnum.APP_VIEW_DIETARY_CONTACT_SCANNED_DOCUMENTS_LIST, Me.HasScannedDocuments))
        End Get
    End Property

    Private Sub OnScannedDocumentList(param As Object)
        RaiseEvent OnScanListClicked(Me.DietaryContact)
    End Sub

    Public Sub New(dietaryContact As Model.DietaryContact)
        ' The contact must also have an Individual, since its Application is read here.
        If dietaryContact Is Nothing Then Throw New ArgumentNullException("dietaryContact")
        m_DietaryContact = dietaryContact
        m_Application = m_DietaryContact.Individual.Application
    End Sub

End Class

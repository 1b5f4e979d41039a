' Builds the summary of one dietary contact. It starts with that contact selected, turns its
' inappropriate nutrition practices into INP entries (third argument False) and wraps its
' assessment answers. DietaryContactHistory is built on first read from the individual's earlier
' contacts. Picking one of those through SelectedDietaryContact rebuilds the practice list from it
' and raises change notifications for every property that depends on the selection.
Imports Tormevo.Clinic.ViewModel.Events
Imports Microsoft.Practices.Composite.Events

Public Class DietarySummaryControl
    Inherits ViewModelBase

    Private m_DietaryContact As Model.DietaryContact
    Private m_DietaryContactHistory As IList(Of DietaryContactVM)
    Private m_SelectedDietaryContact As Model.DietaryContact
    Private m_SelectedDietaryContactVM As DietaryContactVM
    Private m_InapproriateNutrionPractices As IList(Of INP)
    Private m_AssessmentAnswers As AssessmentAnswers

    Public Sub New(DietaryContact As Model.DietaryContact)
        m_DietaryContact = DietaryContact
        Initialize()
    End Sub

    Public ReadOnly Property AssessmentAnswers As AssessmentAnswers
        Get
            ' Initialize already creates this object, so the getter normally returns the
            ' constructor's instance; the check only matters if the field is ever cleared.
            If m_AssessmentAnswers Is Nothing Then
                m_AssessmentAnswers = New AssessmentAnswers() With {.AssessmentAnswerList = m_DietaryContact.AssessmentAnswers}
            End If
            Return m_AssessmentAnswers
        End Get
    End Property

    Public Property DietaryContactHistory As IList(Of DietaryContactVM)
        Private Set(value As IList(Of DietaryContactVM))
            m_DietaryContactHistory = value
            RaisePropertyChanged("DietaryContactHistory")
        End Set
        Get
            If m_DietaryContactHistory Is Nothing Then
                ' The history is queried once and cached, so later reads return the same list even
                ' if the individual's history changes; only the private setter replaces it.
                m_DietaryContactHistory = (From d In m_DietaryContact.Individual.GetDietaryContactHistry() Select New DietaryContactVM(d)).ToList
            End If
            Return m_DietaryContactHistory
        End Get
    End Property

    Public Property SelectedDietaryContact As DietaryContactVM
        Set(value As DietaryContactVM)
            ' Only a non-Nothing value changes the selection, rebuilds the practice list and raises notifications.
            If Not value Is Nothing Then
                m_SelectedDietaryContactVM = value
                ' Cleared first so that a contact with no practices leaves the list Nothing rather
                ' than keeping the previous contact's entries.
                m_InapproriateNutrionPractices = Nothing
                If value.DietaryContact.InappropriateNutritionPractices IsNot Nothing Then
                    m_InapproriateNutrionPractices = New List(Of INP)
                    For Each practice As Model.DietaryContactInappropriateNutritionPractice In value.DietaryContact.InappropriateNutritionPractices
                        m_InapproriateNutrionPractices.Add(New INP(practice.InappropriateNutritionPractice.Name, practice.InappropriateNutritionPractice.ID, False))
                    Next
                End If
                ' HasSelectedDietaryContact, SelectedDietaryContactHasComments and
                ' InapproriateNutrionPractices all derive from the selection, so they are raised
                ' together with it.
                RaisePropertyChanged("SelectedDietaryContact", "HasSelectedDietaryContact", "SelectedDietaryContactHasComments", "InapproriateNutrionPractices")
            End If
        End Set
        Get
            Return m_SelectedDietaryContactVM
        End Get
    End Property

    Public ReadOnly Property HasSelectedDietaryContact As Boolean
        Get
            Return Not m_SelectedDietaryContactVM Is Nothing
        End Get
    End Property

    Public ReadOnly Property SelectedDietaryContactHasComments As Boolean
        Get
            If m_SelectedDietaryContactVM Is Nothing Then
                Return False
            End If
            ' For example, a selected contact with zero comment items gives False and one with
            ' three gives True.
            Return m_SelectedDietaryContactVM.ThreadedCommentsVM.CommentItems.Count > 0
        End Get
    End Property

    Public ReadOnly Property InapproriateNutrionPractices As IList(Of INP)
        Get
            Return m_InapproriateNutrionPractices
        End Get
    End Property

    Private Sub Initialize()
        ' The constructor's own contact is wrapped in a new DietaryContactVM, so the first
        ' selection is not one of the objects in DietaryContactHistory.
        m_SelectedDietaryContactVM = New DietaryContactVM(m_DietaryContact)
        ' Same conversion as the SelectedDietaryContact setter; a contact whose practice
        ' collection is Nothing leaves the list Nothing.
        If m_DietaryContact.InappropriateNutritionPractices IsNot Nothing Then
            m_InapproriateNutrionPractices = New List(Of INP)
            For Each practice As Model.DietaryContactInappropriateNutritionPractice In m_DietaryContact.InappropriateNutritionPractices
                m_InapproriateNutrionPractices.Add(New INP(practice.InappropriateNutritionPractice.Name, practice.InappropriateNutritionPractice.ID, False))
            Next
        End If
        If m_AssessmentAnswers Is Nothing Then
            m_AssessmentAnswers = New AssessmentAnswers() With {.AssessmentAnswerList = m_DietaryContact.AssessmentAnswers}
        End If
        RaisePropertyChanged("SelectedDietaryContact", "HasSelectedDietaryContact", "SelectedDietaryContactHasComments", "InapproriateNutrionPractices")
    End Sub

End Class

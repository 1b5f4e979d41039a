''' <summary>
''' Presents the dietary contact history of the individual behind one contact and tracks which
''' history row is selected. The history list is loaded lazily on first read, and each row's
''' scan-list event is wired to this class, which opens the scanned documents dialog when a scanning
''' view model was supplied. Selecting a row copies that contact's inappropriate nutrition practices
''' into fresh INP items and refreshes every property that depends on the selection.
''' </summary>
Public Class DietaryContactHistory
    Inherits ViewModelBase

    Private m_DietaryContact As Model.DietaryContact
    Private m_DietaryContactHistory As IList(Of DietaryContactVM)
    Private m_SelectedDietaryContact As Model.DietaryContact
    Private m_SelectedDietaryContactVM As DietaryContactVM
    Private m_InapproriateNutrionPractices As IList(Of INP)
    Private m_ScanningDialogsVM As ScanningDialogsControlVM

    Public Sub New(DietaryContact As Model.DietaryContact, Optional ScanningDialogsVM As ScanningDialogsControlVM = Nothing)
        m_DietaryContact = DietaryContact
        m_ScanningDialogsVM = ScanningDialogsVM
    End Sub

    Public Property DietaryContactHistory As IList(Of DietaryContactVM)
        Get
            ' Built once on first read and cached; the handler is attached here for every row, so
            ' a scan-list click from any row in the list reaches OnScanListButtonClicked.
            If m_DietaryContactHistory Is Nothing Then
                ' grab from database and converts all to DietaryContactVM
                m_DietaryContactHistory = m_DietaryContact.Individual.GetDietaryContactHistry().Select(
                    Function(d As Model.DietaryContact)
                        Dim contactVM As New DietaryContactVM(d)
                        AddHandler contactVM.OnScanListClicked, AddressOf OnScanListButtonClicked
                        Return contactVM
                    End Function).ToList
            End If
            Return m_DietaryContactHistory
        End Get
        Private Set(Value As IList(Of DietaryContactVM))
            m_DietaryContactHistory = Value
            RaisePropertyChanged("DietaryContactHistory")
        End Set
    End Property

    Public Property SelectedDietaryContact As DietaryContactVM
        Get
            Return m_SelectedDietaryContactVM
        End Get
        Set(Value As DietaryContactVM)
            ' Setting Nothing is ignored, so once a row is chosen the selection can change but
            ' never clear; the practice list is rebuilt from scratch on each selection, with every
            ' item unchecked.
            If Not Value Is Nothing Then
                m_SelectedDietaryContactVM = Value
                m_SelectedDietaryContact = m_SelectedDietaryContactVM.DietaryContact

                m_InapproriateNutrionPractices = New List(Of INP)
                ' A contact whose practice collection is Nothing yields an empty list rather than
                ' Nothing.
                If m_SelectedDietaryContact.InappropriateNutritionPractices IsNot Nothing Then
                    For Each p As Model.DietaryContactInappropriateNutritionPractice In m_SelectedDietaryContact.InappropriateNutritionPractices
                        m_InapproriateNutrionPractices.Add(New INP(p.InappropriateNutritionPractice.Name, p.InappropriateNutritionPractice.ID, False))
                    Next
                End If
                Me.RaisePropertyChanged("SelectedDietaryContact")
                Me.RaisePropertyChanged("HasSelectedDietaryContact")
                Me.RaisePropertyChanged("SelectedDietaryContactHasComments")
                Me.RaisePropertyChanged("InapproriateNutrionPractices")
            End If
        End Set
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
            Else
                ' Reading ThreadedCommentsVM creates the row's comment view model on first access
                ' if it does not exist yet.
                Return m_SelectedDietaryContactVM.ThreadedCommentsVM.CommentItems.Count > 0
            End If
        End Get
    End Property

    Public ReadOnly Property InapproriateNutrionPractices As IList(Of INP)
        Get
            Return m_InapproriateNutrionPractices
        End Get
    End Property

    Private Sub OnScanListButtonClicked(Contact As Model.DietaryContact)
        ' The scanning view model is optional in the constructor, and without it a click does
        ' nothing; the permission code is assigned before the dialog is opened.
        If m_ScanningDialogsVM Is Nothing Then Return
        m_ScanningDialogsVM.AppPermissionCode = SecurityManager.eSecurityValueEnum.APP_VIEW_DIETARY_CONTACT_SCANNED_DOCUMENTS_LIST
        m_ScanningDialogsVM.OpenScannedDocumentsListDialog(Contact.ScannedDocuments, Nothing, Nothing)
    End Sub
End Class

' Lists one individual's scanned documents and opens the selected one in a scanning dialog.
' Construction stores the individual and loads its documents at once through GetScannedDocuments,
' wrapping each in an IndividualScannedDocumentVM and selecting the first. The view command is
' enabled only while a selection exists and the security check passes. It then adds the selected
' document to a new owner object chosen by document type and hands that owner's collection to the
' shared ScanningDialogsControlVM. The cancel command publishes a navigate-back event.
Imports Tormevo.Model
Imports Tormevo.Framework

Public Class IndividualScannedDocuments
    Inherits ViewModelBase

    Private m_Individual As Individual
    Private m_IndividualScannedDocumentVMs As New List(Of IndividualScannedDocumentVM)
    Private m_SelectedScannedDocumentVM As IndividualScannedDocumentVM

    ''' <summary>
    ''' One dialog helper lives as long as this view model; OnViewScannedDocument opens dialogs
    ''' through it, and ScanningDialogsVM exposes the same instance.
    ''' </summary>
    Private m_ScanningDialogsVM As New ScanningDialogsControlVM

#Region "Constructors"
    ''' <summary>
    ''' Takes the individual currently held by ParticipantServicesNavigationManager; if none is set,
    ''' GetScannedDocuments leaves the list empty.
    ''' </summary>
    Public Sub New()
        Me.New(ParticipantServicesNavigationManager.Current.CurrentIndividual)
    End Sub

    Public Sub New(ByVal Individual As Individual)

        m_Individual = Individual

        Me.HelpLink = Help.Scanned_Documents

        ' Loading happens in the constructor, so the list and the first selection are in place
        ' before any binding reads them.
        GetScannedDocuments()
    End Sub
#End Region

#Region "Properties"

#Region "Commands"

#Region "Cancel Command"
    ''' <summary>
    ''' Each read builds a new RelayCommand around OnCancel, with no CanExecute condition.
    ''' </summary>
    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
#End Region

#Region "View Scanned Document Command"
    Public ReadOnly Property ViewScannedDocumentCommand() As System.Windows.Input.ICommand
        Get
            ' The command can run only when the user has the Add_Scanned_Document feature and a document is selected.
            Return New RelayCommand(AddressOf OnViewScannedDocument,
                                    Function(param) SelectedScannedDocumentVM IsNot Nothing AndAlso SecurityManager.HasAccess(Features.Add_Scanned_Document, True))
        End Get
    End Property

    ''' <summary>
    ''' Runs only after the CanExecute check, so SelectedScannedDocumentVM is set. Document types
    ''' outside the four groups below open nothing.
    ''' </summary>
    Private Sub OnViewScannedDocument(ByVal param As Object)

        ' These eight types share one path, and the ChildAnthropometricContact is used only for
        ' its ScannedDocuments collection, which the dialog receives.
        If SelectedScannedDocumentVM.DocumentType = ScannedDocumentType.WICApplication OrElse
            SelectedScannedDocumentVM.DocumentType = ScannedDocumentType.WICApplicationMigrant OrElse
            SelectedScannedDocumentVM.DocumentType = ScannedDocumentType.MDHApplication OrElse
            SelectedScannedDocumentVM.DocumentType = ScannedDocumentType.FNS799 OrElse
            SelectedScannedDocumentVM.DocumentType = ScannedDocumentType.DWS2010 OrElse
            SelectedScannedDocumentVM.DocumentType = ScannedDocumentType.ProofOfIncome OrElse
            SelectedScannedDocumentVM.DocumentType = ScannedDocumentType.CACFP4Child OrElse
            SelectedScannedDocumentVM.DocumentType = ScannedDocumentType.ProofOfResidency Then

            Dim ChildAnthropometricContact As New ChildAnthropometricContact
            ChildAnthropometricContact.ScannedDocuments.Add(SelectedScannedDocumentVM.ScannedDocumentObj)
            m_ScanningDialogsVM.OpenScannedDocumentsListDialog(ChildAnthropometricContact.ScannedDocuments, Nothing, Nothing)
        ElseIf SelectedScannedDocumentVM.DocumentType = ScannedDocumentType.ChildGrowth Then
            Dim C As New Child
            C.ScannedDocuments.Add(SelectedScannedDocumentVM.ScannedDocumentObj)
            m_ScanningDialogsVM.OpenScannedDocumentsListDialog(C.ScannedDocuments, Nothing, Nothing)
        ElseIf SelectedScannedDocumentVM.DocumentType = ScannedDocumentType.ProofOfPregnancy Then
            Dim P As New Pregnancy
            P.ScannedDocuments.Add(SelectedScannedDocumentVM.ScannedDocumentObj)
            m_ScanningDialogsVM.OpenScannedDocumentsListDialog(P.ScannedDocuments, Nothing, Nothing)
        ElseIf SelectedScannedDocumentVM.DocumentType = ScannedDocumentType.MedicalDocumentation Then
            Dim M As New MedicalDocumentation
            M.ScannedDocuments.Add(SelectedScannedDocumentVM.ScannedDocumentObj)
            m_ScanningDialogsVM.OpenScannedDocumentsListDialog(M.ScannedDocuments, Nothing, Nothing)
        End If

    End Sub
#End Region

#End Region

    Public ReadOnly Property Indivual() As Individual
        Get
            Return m_Individual
        End Get
    End Property

    Public Property ScannedDocuments() As List(Of IndividualScannedDocumentVM)
        Get
            Return m_IndividualScannedDocumentVMs
        End Get
        Set(ByVal value As List(Of IndividualScannedDocumentVM))
            m_IndividualScannedDocumentVMs = value
        End Set
    End Property

    ''' <summary>
    ''' Setting raises PropertyChanged so bound views follow the selection, including the first item
    ''' chosen in GetScannedDocuments.
    ''' </summary>
    Public Property SelectedScannedDocumentVM() As IndividualScannedDocumentVM
        Get
            Return m_SelectedScannedDocumentVM
        End Get
        Set(ByVal value As IndividualScannedDocumentVM)
            m_SelectedScannedDocumentVM = value
            RaisePropertyChanged("SelectedScannedDocumentVM")
        End Set
    End Property

    Public ReadOnly Property ScanningDialogsVM As ScanningDialogsControlVM
        Get
            Return m_ScanningDialogsVM
        End Get
    End Property
#End Region

#Region "Command Methods"
    ''' <summary>
    ''' The NavigateTo argument is ignored; a NavigationManagerNavigateBackEvent is published with
    ''' no payload.
    ''' </summary>
    Private Sub OnCancel(ByVal NavigateTo As Object)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Appends to the existing list rather than replacing it, and sets the selection only when at
    ''' least one document was found.
    ''' </summary>
    Private Sub GetScannedDocuments()

        If Indivual Is Nothing Then
            Exit Sub
        End If

        ' Documents are looked up by the individual's family ID, own ID and IsWoman flag.
        Dim ScannedDocuments As List(Of IndividualScannedDocument) = IndividualScannedDocument.GetIndividualScannedDocuments(Indivual.FamilyID, Indivual.ID, Indivual.IsWoman)

        ' With no documents the list stays empty and SelectedScannedDocumentVM stays Nothing,
        ' which keeps the view command disabled.
        If ScannedDocuments.Count = 0 Then Exit Sub

        For Each ISD In ScannedDocuments
            m_IndividualScannedDocumentVMs.Add(New IndividualScannedDocumentVM(ISD))
        Next

        ' Count was checked above, so index 0 exists; selecting it makes the view command usable
        ' right after loading.
        SelectedScannedDocumentVM = m_IndividualScannedDocumentVMs(0)
    End Sub
#End Region

End Class

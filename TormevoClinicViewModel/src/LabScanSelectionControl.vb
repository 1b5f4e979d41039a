' A view model for a popup that lets the user pick a contact document type, either to view a
' document scanned today or to scan a new one. The constructor's mode sets one of two mode flags
' and the title. The availability properties read today's scan status from the parent LabVM and
' invert it in scan mode. OK checks that a contact was chosen, closes the popup and raises
' OnOKClicked with the choice, while cancel only closes it. The parent must be passed at
' construction because every scan-status property reads through it.
Imports System.Windows.Input
Imports Tormevo.Utility.Contracts

Public Class LabScanSelectionControl
    Inherits ViewModelBase


    ''' <summary>
    ''' A mode value other than the two enum members leaves both flags False, so every availability
    ''' property then returns True.
    ''' </summary>
    Public Sub New(passedMode As LabScanSelectionControlMode, passedParentVM As LabVM)
        If passedMode = LabScanSelectionControlMode.ViewScannedDocuments Then
            ViewDocumentsMode = True
            ViewTitle = "View Scanned Document Type"
        End If
        If passedMode = LabScanSelectionControlMode.ScanNewDocuments Then
            ScanDocumentsMode = True
            ViewTitle = "Scan Document Type"
        End If
        m_labVM = passedParentVM

    End Sub

    Public Enum LabScanSelectionControlMode
        ViewScannedDocuments
        ScanNewDocuments
    End Enum

    Private m_ShowPopup As Boolean = False
    Private m_SelectedContact As String
    Private m_viewDocumentsMode As Boolean = False
    Private m_scanDocumentsMode As Boolean = False
    Private m_viewTitle As String = "Scan Document Type"

    ''' <summary>
    ''' Set only in the constructor. Every scan-status and availability property dereferences it.
    ''' </summary>
    Dim m_labVM As LabVM = Nothing

    Public Property ViewDocumentsMode() As Boolean
        Get
            Return m_viewDocumentsMode
        End Get
        Set(ByVal Value As Boolean)
            m_viewDocumentsMode = Value
            RaisePropertyChanged("ViewDocumentsMode")
        End Set
    End Property

    Public Property ScanDocumentsMode() As Boolean
        Get
            Return m_scanDocumentsMode
        End Get
        Set(ByVal Value As Boolean)
            m_scanDocumentsMode = Value
            RaisePropertyChanged("ScanDocumentsMode")
        End Set
    End Property

    Public Property ViewTitle() As String
        Get
            Return m_viewTitle
        End Get
        Set(ByVal Value As String)
            m_viewTitle = Value
            RaisePropertyChanged("ViewTitle")
        End Set
    End Property

    Public ReadOnly Property WasAnthropometricContactDocumentScannedToday() As Boolean
        Get
            Return m_labVM.WasAnthropometricContactDocumentScannedToday
        End Get
    End Property

    Public ReadOnly Property WasBloodworkContactDocumentScannedToday() As Boolean
        Get
            Return m_labVM.WasBloodworkContactDocumentScannedToday
        End Get
    End Property


    Public ReadOnly Property WasLeadContactDocumentScannedToday() As Boolean
        Get
            Return m_labVM.WasLeadContactDocumentScannedToday
        End Get
    End Property

    Public ReadOnly Property WasAnyDocumentScannedToday() As Boolean
        Get
            ' Uses non-short-circuit Or, so all three LabVM flags are read even when the first is
            ' True.
            Return m_labVM.WasLeadContactDocumentScannedToday Or m_labVM.WasBloodworkContactDocumentScannedToday Or m_labVM.WasAnthropometricContactDocumentScannedToday
        End Get
    End Property
    ''' <summary>
    ''' True only when all three document types were scanned today. For example, lead and bloodwork
    ''' scanned but anthropometric not gives False.
    ''' </summary>
    Public ReadOnly Property HaveAllDocumentBeenScannedToday() As Boolean
        Get
            Return m_labVM.WasLeadContactDocumentScannedToday AndAlso m_labVM.WasBloodworkContactDocumentScannedToday AndAlso m_labVM.WasAnthropometricContactDocumentScannedToday
        End Get
    End Property

    ''' <summary>
    ''' In view mode an option is offered only if that document was scanned today, and in scan mode
    ''' only if it was not. For example, a lead document scanned today gives True when viewing and
    ''' False when scanning.
    ''' </summary>
    Public ReadOnly Property IsLeadContactOptionAvailable() As Boolean
        Get
            If ViewDocumentsMode = True Then
                Return m_labVM.WasLeadContactDocumentScannedToday
            ElseIf ScanDocumentsMode = True Then
                Return Not m_labVM.WasLeadContactDocumentScannedToday
            Else
                Return True
            End If
        End Get
    End Property
    Public ReadOnly Property IsBloodworkContactOptionAvailable() As Boolean
        Get
            If ViewDocumentsMode = True Then
                Return m_labVM.WasBloodworkContactDocumentScannedToday
            ElseIf ScanDocumentsMode = True Then
                Return Not m_labVM.WasBloodworkContactDocumentScannedToday
            Else
                Return True
            End If
        End Get
    End Property
    Public ReadOnly Property IsAnthropometricContactOptionAvailable() As Boolean
        Get
            If ViewDocumentsMode = True Then
                Return m_labVM.WasAnthropometricContactDocumentScannedToday
            ElseIf ScanDocumentsMode = True Then
                Return Not m_labVM.WasAnthropometricContactDocumentScannedToday
            Else
                Return True
            End If
        End Get
    End Property
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal Value As Boolean)
            m_ShowPopup = Value
            ' Every assignment, including closing the popup, also points HelpLink at the
            ' scan-document-type help entry.
            HelpLink = Help.Scan_Document_Type
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Public Property SelectedContact() As String
        Get
            Return m_SelectedContact
        End Get
        Set(ByVal Value As String)
            m_SelectedContact = Value

            ' A null or empty value records an Erratum validation error under this property's
            ' name. Any other value clears the errors for it.
            If String.IsNullOrEmpty(Value) Then
                AddValidationError("SelectedContact", "Please choose a contact.", MessageType.Erratum)
            Else
                ClearValidationErrors("SelectedContact")
            End If
            RaisePropertyChanged("SelectedContact")
        End Set
    End Property

    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            ' A new RelayCommand is built on each read; nothing is cached.
            Return New RelayCommand(New Action(Of Object)(AddressOf OnPopupCancel))
        End Get
    End Property

    ' handler for OK event
    Public Event OnOKClicked(ByVal Contact As String)

    Public ReadOnly Property OkCommand() As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnOk))
        End Get
    End Property

    Private Sub OnPopupCancel(ByVal param As Object)
        ShowPopup = False
    End Sub

    Private Sub OnOk(ByVal param As Object)
        ' Re-checks the selection because the setter validates only when SelectedContact is
        ' assigned, and it may never have been assigned. Raising PropertyChanged lets the bound
        ' view show the new error.
        If String.IsNullOrEmpty(Me.SelectedContact) Then
            AddValidationError("SelectedContact", "Please choose a contact.", MessageType.Erratum)
            RaisePropertyChanged("SelectedContact")
        Else
            ClearValidationErrors("SelectedContact")
            ' The popup is closed before the event is raised, so OnOKClicked handlers already see
            ' ShowPopup as False.
            ShowPopup = False
            RaiseEvent OnOKClicked(Me.SelectedContact)
        End If
    End Sub

End Class

' Opens either the scanner dialog or the scanned document list dialog for a caller's list of
' ScannedDocument items, and writes the result back into that list on save. Each Open method
' records the caller's list and a typed working copy in fields, builds the matching child view
' model, and clears the other child property so only one dialog is bound. It then wires the
' child's save and cancel events to generic handlers here. Those handlers update the caller's list
' and then raise this class's own events, which carry the callbacks passed to the latest Open
' call.
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class ScanningDialogsControlVM
    Inherits ViewModelBase

#Region "Constructor"

    Public Sub New()

    End Sub

#End Region

#Region "Public Events"

    ' Save
    Public Event ScannerSaveButtonPressed()
    Public Event ScannedDocumentListSaveButtonPressed()

    ' Cancel
    Public Event CancelButtonPressed()
#End Region

#Region "Public Properties"

    ' Scanner VM object
    Private m_ScannerVMObj As ScannerVM
    Public Property ScannerVMObj() As ScannerVM
        Get
            Return m_ScannerVMObj
        End Get
        Set(value As ScannerVM)
            m_ScannerVMObj = value
            RaisePropertyChanged("ScannerVMObj")
        End Set
    End Property

    ' Scanner dialog title
    Private m_ScannerDialogTitle As String = "Scan/Upload Document"
    Public Property ScannerDialogTitle() As String
        Get
            Return m_ScannerDialogTitle
        End Get
        Set(value As String)
            m_ScannerDialogTitle = value
            RaisePropertyChanged("ScannerDialogTitle")
        End Set
    End Property

    ' Scanned Document List VM object
    Private m_ScannedDocumentListVMObj As ScannedDocumentListVM
    Public Property ScannedDocumentListVMObj() As ScannedDocumentListVM
        Get
            Return m_ScannedDocumentListVMObj
        End Get
        Set(value As ScannedDocumentListVM)
            m_ScannedDocumentListVMObj = value
            RaisePropertyChanged("ScannedDocumentListVMObj")
        End Set
    End Property

    ' Scanned Document List dialog title
    Private m_ScannedDocumentListDialogTitle As String = "Scanned Document List"
    Public Property ScannedDocumentListDialogTitle() As String
        Get
            Return m_ScannedDocumentListDialogTitle
        End Get
        Set(value As String)
            m_ScannedDocumentListDialogTitle = value
            RaisePropertyChanged("ScannedDocumentListDialogTitle")
        End Set
    End Property

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Working copy of the caller's items; for the list dialog it is the list handed to
    ''' ScannedDocumentListVM, and on save its contents replace the caller's.
    ''' </summary>
    Private m_ScannedDocList As IList(Of ScannedDocument)
    ''' <summary>
    ''' The caller's own list, kept so the save handler can change it in place.
    ''' </summary>
    Private m_OriginalDocList As IList

    Private Function CreateNewScannedDocument(ScannedDocuments As IList) As ScannedDocument

        ' Use reflection to find the type of the objects in the list so we can create an instance of the object
        ' Go through the list type, find the Items indexer property and return its dynamic return type (IE ScannedDocument).
        Dim pInfo As System.Reflection.PropertyInfo = ScannedDocuments.GetType().GetProperty("Item")
        ' For a List(Of ScannedDocument) the indexer's type is ScannedDocument, so the new item
        ' matches the caller's element type.
        Dim scannedDocumentType = pInfo.PropertyType

        ' Create a new instance of the object based on the type
        Return Activator.CreateInstance(scannedDocumentType)

    End Function

#End Region

#Region "Public Methods"

    ' Open up the Scanner dialog and inject the ScannedDocument object
    Public Sub OpenScannerDialog(ScannedDocuments As IList, callback As ScannerSaveButtonPressedEventHandler, Optional cancelCallBack As CancelButtonPressedEventHandler = Nothing)

        m_OriginalDocList = ScannedDocuments
        ' Cast throws if any element is not a ScannedDocument, so every item in the passed list
        ' must be one.
        m_ScannedDocList = New List(Of ScannedDocument)(ScannedDocuments.Cast(Of ScannedDocument)())

        ScannedDocumentListVMObj = Nothing
        ScannerVMObj = New ScannerVM(CreateNewScannedDocument(m_OriginalDocList)) With {
    .PageIsReadOnly = PageIsReadOnly
}
        'Create the MessageBox VM if it doesn't exist on the NavigationManager
        Dim MessageBoxVMObj As MessageBoxVM = NavigationManager.CurrentViewModel.MessageBoxVM
        If MessageBoxVMObj Is Nothing Then
            MessageBoxVMObj = New MessageBoxVM()
            NavigationManager.CurrentViewModel.MessageBoxVM = MessageBoxVMObj
        End If
        m_ScannerVMObj.MessageBoxVM = MessageBoxVMObj

        ' When Scan returns False no handlers are wired and only a status message is posted, so
        ' neither callback runs for this call.
        If m_ScannerVMObj.Scan() Then
            ' Attach to the event from ScannerVM
            ScannerSaveButtonPressedEvent = Nothing
            RemoveHandler Me.ScannerSaveButtonPressed, callback
            AddHandler Me.ScannerSaveButtonPressed, callback

            RemoveHandler Me.m_ScannerVMObj.SaveButtonPressed, AddressOf Me.OnGenericScannerSaveButtonRequest
            AddHandler Me.m_ScannerVMObj.SaveButtonPressed, AddressOf Me.OnGenericScannerSaveButtonRequest

            ' Cancel subscribers are cleared even when no cancelCallBack is given, so an old
            ' cancel callback never fires for this dialog.
            CancelButtonPressedEvent = Nothing
            If cancelCallBack IsNot Nothing Then
                RemoveHandler Me.CancelButtonPressed, cancelCallBack
                AddHandler Me.CancelButtonPressed, cancelCallBack
            End If

            RemoveHandler Me.m_ScannerVMObj.CancelButtonPressed, AddressOf Me.OnGenericCancelButtonPressed
            AddHandler Me.m_ScannerVMObj.CancelButtonPressed, AddressOf Me.OnGenericCancelButtonPressed
        Else
            ShowScannerNotAttachedMessage()
        End If

    End Sub

    ' Open up the Scanned Document List dialog and inject the ScannedDocuments
    Public Sub OpenScannedDocumentsListDialog(ScannedDocuments As IList, callback As ScannedDocumentListSaveButtonPressedEventHandler, Optional cancelCallBack As CancelButtonPressedEventHandler = Nothing)

        m_OriginalDocList = ScannedDocuments
        m_ScannedDocList = New List(Of ScannedDocument)(ScannedDocuments.Cast(Of ScannedDocument)())

        ScannerVMObj = Nothing
        ScannedDocumentListVMObj = New ScannedDocumentListVM(m_ScannedDocList) With {
            .PageIsReadOnly = PageIsReadOnly
        }

        ' Takes whatever MessageBoxVM the current view model holds, without creating one as the
        ' scanner path does.
        ScannedDocumentListVMObj.MessageBoxVM = NavigationManager.CurrentViewModel.MessageBoxVM
        ' The list dialog is shown by this flag, while the scanner path starts with Scan instead.
        ScannedDocumentListVMObj.ShowPopup = True

        ' Attach to the event from ScannedDocumentList
        ScannedDocumentListSaveButtonPressedEvent = Nothing
        RemoveHandler Me.ScannedDocumentListSaveButtonPressed, callback
        AddHandler Me.ScannedDocumentListSaveButtonPressed, callback

        RemoveHandler Me.ScannedDocumentListVMObj.SaveButtonPressed, AddressOf Me.OnGenericScannedDocumentListSaveButtonRequest
        AddHandler Me.ScannedDocumentListVMObj.SaveButtonPressed, AddressOf Me.OnGenericScannedDocumentListSaveButtonRequest

        CancelButtonPressedEvent = Nothing
        If cancelCallBack IsNot Nothing Then
            RemoveHandler Me.CancelButtonPressed, cancelCallBack
            AddHandler Me.CancelButtonPressed, cancelCallBack
        End If

        RemoveHandler Me.ScannedDocumentListVMObj.CancelButtonPressed, AddressOf Me.OnGenericCancelButtonPressed
        AddHandler Me.ScannedDocumentListVMObj.CancelButtonPressed, AddressOf Me.OnGenericCancelButtonPressed


    End Sub

#End Region

#Region "Actions"

    Private Sub OnGenericSaveButtonRequest()
        If m_OriginalDocList IsNot Nothing AndAlso m_ScannedDocList IsNot Nothing Then
            ' Rebuilds the caller's list from the working copy rather than replacing the
            ' reference, so the caller's own object holds the result.
            m_OriginalDocList.Clear()
            m_ScannedDocList.ToList().ForEach(Sub(m) m_OriginalDocList.Add(m))
        End If

        ' Only the scanner path has a new document to add, and it goes to the front unless it is
        ' already present. Example: caller list [A, B] and scanned N gives [N, A, B].
        If m_ScannerVMObj IsNot Nothing AndAlso m_OriginalDocList IsNot Nothing AndAlso Not m_OriginalDocList.Contains(m_ScannerVMObj.ScannedDocument) Then
            'came from scanner, insert item
            m_OriginalDocList.Insert(0, m_ScannerVMObj.ScannedDocument)
        End If


    End Sub

    Private Sub OnGenericScannerSaveButtonRequest()
        ' The list is written back before the event is raised, so the callback reads the updated
        ' list.
        OnGenericSaveButtonRequest()
        RaiseEvent ScannerSaveButtonPressed()
    End Sub
    Private Sub OnGenericScannedDocumentListSaveButtonRequest()
        OnGenericSaveButtonRequest()
        RaiseEvent ScannedDocumentListSaveButtonPressed()
    End Sub

    Private Sub OnGenericCancelButtonPressed()
        ' Cancel does not touch the caller's list, so its contents stay as they were before the
        ' Open call.
        RaiseEvent CancelButtonPressed()
    End Sub

    Private Sub ShowScannerNotAttachedMessage()
        PostStatusMessage("There was an issue scanning.  Please check scanner connection.")
    End Sub

#End Region

End Class

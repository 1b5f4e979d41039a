''' <summary>
''' Popup that edits the bank name, routing number and account number of a corporation (vendor
''' parent). It stores nothing itself: OK, Cancel and Delete are raised as events and the vendor
''' parent screen keeps, drops or deletes CorporateBankInfo.
''' </summary>
Public Class CorporateBankingInformation
    Inherits ViewModelBase

#Region " Events "

    ''' <summary>
    ''' The events carry no arguments, so handlers read the edited values from CorporateBankInfo on
    ''' this object.
    ''' </summary>
    Public Event BankSaveButtonPressed()
    Public Event BankCancelButtonPressed()
    Public Event BankDeleteButtonPressed()

#End Region

#Region " Private Variables "

    Private m_ShowPopup As Boolean
    Private m_CorporateBankInfo As Model.CorporateBankInfo

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Edits the first bank record of the corporation, or a new one tied to it when it has none.
    ''' </summary>
    Public Sub New(VendorParent As Model.VendorParent)
        MyBase.New()
        ' A vendor parent of Nothing throws here; only a Nothing collection is guarded, and then
        ' the new record below is used.
        If VendorParent.CorporateBankInfoes IsNot Nothing Then
            m_CorporateBankInfo = VendorParent.CorporateBankInfoes.FirstOrDefault()
        End If
        ' This runs both when there is no collection and when the collection is empty, so
        ' m_CorporateBankInfo is never Nothing after construction.
        If m_CorporateBankInfo Is Nothing Then
            m_CorporateBankInfo = New Model.CorporateBankInfo With {.VendorParentID = VendorParent.ID}
        End If
    End Sub
#End Region

#Region " Properties "

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public ReadOnly Property CorporateBankInfo As Model.CorporateBankInfo
        Get
            Return m_CorporateBankInfo
        End Get
    End Property

    Public Property BankName As String
        Get
            Return m_CorporateBankInfo.BankName
        End Get
        Set(value As String)
            ' Each setter writes into the record at once and checks only its own field, so errors
            ' appear while typing; nothing here puts back the earlier value when Cancel is
            ' pressed.
            m_CorporateBankInfo.BankName = value
            Validate("BankName")
            PageIsDirty = True
        End Set
    End Property

    Public Property BankRoutingNumber As String
        Get
            Return m_CorporateBankInfo.BankRoutingNumber
        End Get
        Set(value As String)
            m_CorporateBankInfo.BankRoutingNumber = value
            Validate("BankRoutingNumber")
            PageIsDirty = True
        End Set
    End Property

    Public Property BankAccountNumber As String
        Get
            Return m_CorporateBankInfo.BankAccountNumber
        End Get
        Set(value As String)
            m_CorporateBankInfo.BankAccountNumber = value
            Validate("BankAccountNumber")
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Only a stored record can be deleted.
    ''' </summary>
    Public ReadOnly Property CanDelete As Boolean
        Get
            ' A record whose ID is zero or less counts as unsaved, so the delete button stays
            ' disabled for the new record made in the constructor.
            Return m_CorporateBankInfo.ID > 0
        End Get
    End Property

#End Region

#Region " Commands "

    Public ReadOnly Property BPOkCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function(o) SecurityManager.HasUpdateAccess(Model.SecurityFunctionType.Vendor, True))
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(Sub(o) RaiseEvent BankCancelButtonPressed())
        End Get
    End Property

    Public ReadOnly Property BPDeleteCommand() As System.Windows.Input.ICommand
        Get
            ' Delete needs a stored record and vendor update access; it only raises the event, and
            ' the vendor parent screen does the deleting.
            Return New RelayCommand(Sub(o) RaiseEvent BankDeleteButtonPressed(), Function(o) CanDelete AndAlso SecurityManager.HasUpdateAccess(Model.SecurityFunctionType.Vendor, True))
        End Get
    End Property

#End Region

#Region " Methods "

    Private Sub OnSave(Param As Object)
        ' Clearing everything first drops errors from fields no longer edited, so IsValid reflects
        ' only the three checks below.
        ClearAllValidationErrors()
        CheckPreSaveValidation()
        If Me.IsValid Then
            ' The dirty flag is cleared before the event is raised, so a handler that closes the
            ' popup sees no unsaved edits.
            PageIsDirty = False
            RaiseEvent BankSaveButtonPressed()
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    ''' <summary>
    ''' This call order sets the order in which errors are added: name, then account, then routing.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        Validate("BankName")
        Validate("BankAccountNumber")
        Validate("BankRoutingNumber")
    End Sub

    ''' <summary>
    ''' Same rules as the vendor's own bank information: all three are required and a routing
    ''' number has at least 9 digits.
    ''' </summary>
    Private Sub Validate(propertyName As String)
        ' Clearing only this field's errors lets one setter revalidate without erasing the other
        ' fields' messages.
        ClearValidationErrors(propertyName)
        Select Case propertyName
            Case "BankName"
                If String.IsNullOrWhiteSpace(BankName) Then
                    AddValidationError("BankName", StringTable.Vendor.ValidationErrorMessages.BankNameRequired, MessageType.Erratum)
                End If
            Case "BankAccountNumber"
                If String.IsNullOrWhiteSpace(BankAccountNumber) Then
                    AddValidationError("BankAccountNumber", StringTable.Vendor.ValidationErrorMessages.BankAccountNumberRequired, MessageType.Erratum)
                End If
            Case "BankRoutingNumber"
                If String.IsNullOrWhiteSpace(BankRoutingNumber) Then
                    AddValidationError("BankRoutingNumber", StringTable.Vendor.ValidationErrorMessages.BankRoutingNumberRequired, MessageType.Erratum)
                ElseIf BankRoutingNumber.Length < 9 Then
                    ' Only the length is checked, so "12345678" (8 characters) fails and
                    ' "123456789" passes; a blank value is caught by the required check above
                    ' instead.
                    AddValidationError("BankRoutingNumber", StringTable.Vendor.ValidationErrorMessages.BankRoutingNumberInvalidLength, MessageType.Erratum)
                End If
        End Select
        ' The setters raise no change notification of their own, so this line is what refreshes
        ' the bound field and its error display.
        RaisePropertyChanged(propertyName)
    End Sub

#End Region

End Class

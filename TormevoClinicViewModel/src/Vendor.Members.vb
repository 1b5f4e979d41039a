''' <summary>
''' The vendor screen's own members that its other files call: the flag and field wrappers, the
''' per-property and pre-save validation, and the mailing-label handlers of the two address controls.
''' </summary>
Partial Public Class Vendor

    ''' <summary>True while a save runs; disables Save and Cancel.</summary>
    Public Property IsSaving As Boolean
        Get
            Return m_IsSaving
        End Get
        Set(value As Boolean)
            m_IsSaving = value
            RaisePropertyChanged("IsSaving")
        End Set
    End Property

    Public Property QuestionList As QuestionFlowDocumentReader
        Get
            Return m_QuestionList
        End Get
        Set(value As QuestionFlowDocumentReader)
            m_QuestionList = value
            RaisePropertyChanged("QuestionList")
        End Set
    End Property

    Public Property Probationable As Boolean
        Get
            Return m_Probationable
        End Get
        Set(value As Boolean)
            m_Probationable = value
            RaisePropertyChanged("Probationable")
        End Set
    End Property

    Public Property FirstProbationSent As Boolean
        Get
            Return m_FirstProbationSent
        End Get
        Set(value As Boolean)
            m_FirstProbationSent = value
            RaisePropertyChanged("FirstProbationSent")
        End Set
    End Property

    Public Property SecondProbationSent As Boolean
        Get
            Return m_SecondProbationSent
        End Get
        Set(value As Boolean)
            m_SecondProbationSent = value
            RaisePropertyChanged("SecondProbationSent")
        End Set
    End Property

    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            Return m_ThreadedCommentsVM
        End Get
    End Property

    ''' <summary>
    ''' Re-checks one property: the name is required; phone and fax need at least 10 characters
    ''' when given.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)
        ClearValidationErrors(propertyName)
        Select Case propertyName
            Case "Name"
                If Len(Name) = 0 Then AddValidationError("Name", StringTable.Vendor.ValidationErrorMessages.VendorName, MessageType.Erratum)
            Case "Phone"
                If Len(m_Phone) > 0 AndAlso Len(m_Phone) < 10 Then AddValidationError("Phone", StringTable.ValidationErrorMessages.PhoneNumber.InvalidFormat, MessageType.Erratum)
            Case "Fax"
                If Len(m_Fax) > 0 AndAlso Len(m_Fax) < 10 Then AddValidationError("Fax", StringTable.ValidationErrorMessages.PhoneNumber.InvalidFaxFormat, MessageType.Erratum)
        End Select
        RaisePropertyChanged(propertyName)
    End Sub

    ''' <summary>
    ''' Pre-save check: clears old errors, lets the physical address add its own, then checks
    ''' name, phone and fax. True when nothing is left.
    ''' </summary>
    Private Function ValidateCheck() As Boolean
        ClearAllValidationErrors()
        If PhysicalAddressVM IsNot Nothing Then PhysicalAddressVM.CheckPreSaveValidation()
        Validate("Name")
        Validate("Phone")
        Validate("Fax")
        Return ValidationErrors.Count = 0 AndAlso (PhysicalAddressVM Is Nothing OrElse PhysicalAddressVM.IsValid)
    End Function

    Protected Sub OnPrintPhysicalAddress(ByVal Parameter As Model.Address)
        PrintAddressLabel(PhysicalAddressVM)
    End Sub

    Protected Sub OnPrintMailingAddress(ByVal Parameter As Model.Address)
        PrintAddressLabel(MailingAddress)
    End Sub

    ''' <summary>
    ''' A label needs the vendor name and a valid address; an empty first street line gives an empty
    ''' label list.
    ''' </summary>
    Private Sub PrintAddressLabel(ByVal AddressVM As AddressControlVM)
        Validate("Name")
        If HasError("Name") OrElse Not AddressVM.IsValid Then
            IsValidationErrorSummaryVisible = True
            Return
        End If
        Dim lblList As New List(Of MailingLabel)
        If Len(AddressVM.Address.StreetAddress1) > 0 Then
            lblList.Add(New MailingLabel With {.MailingAddress = AddressVM.Address, .Name = Name, .ContactTitle = String.Empty})
        End If
        PrintLabels = New PrintLabels(lblList)
        PrintLabels.ShowPopup = True
        AddHandler PrintLabels.PrintButtonPressed, AddressOf OnPrintLabelsPopupClosed
    End Sub

    Private Sub OnPrintLabelsPopupClosed()
        PostStatusMessage("Mailing Label Print/Export Complete")
    End Sub
End Class

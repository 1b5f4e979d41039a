''' <summary>
''' One owner of a vendor: a row of the Vendor screen's owner lists and, while ShowPopup, the
''' add/edit owner popup. An edit works on a copy (Copy), so Cancel leaves the row as it was; Save
''' raises SaveButtonPressed and the Vendor screen writes the copy back.
''' </summary>
Public Class VendorOwner
    Inherits ViewModelBase

    Private m_Vendor As Vendor

    Public Event SaveButtonPressed()
    Public Event CancelButtonPressed()

    Public Sub New(Vendor As Vendor)
        m_Vendor = Vendor
        IsNew = True
        ResidentialAddress = New AddressControlVM(Nothing, AddressType.Residential, False)
    End Sub

    ''' <summary>True until the owner has been added to the vendor's list.</summary>
    Public Property IsNew As Boolean
    Public Property ID As Integer
    Public Property PersonID As Integer
    Public Property PhoneID As Integer
    Public Property IsActive As Boolean = True
    Public Property CreatedDate As Date

    Private m_FirstName As String
    Public Property FirstName As String
        Get
            Return m_FirstName
        End Get
        Set(value As String)
            m_FirstName = value
            PageIsDirty = True
            RaisePropertyChanged("FirstName")
        End Set
    End Property

    Private m_LastName As String
    Public Property LastName As String
        Get
            Return m_LastName
        End Get
        Set(value As String)
            m_LastName = value
            PageIsDirty = True
            RaisePropertyChanged("LastName")
        End Set
    End Property

    Private m_EmailAddress As String
    Public Property EmailAddress As String
        Get
            Return m_EmailAddress
        End Get
        Set(value As String)
            m_EmailAddress = value
            PageIsDirty = True
            RaisePropertyChanged("EmailAddress")
        End Set
    End Property

    Private m_PhoneNumber As String
    Public Property PhoneNumber As String
        Get
            Return m_PhoneNumber
        End Get
        Set(value As String)
            m_PhoneNumber = value
            PageIsDirty = True
            RaisePropertyChanged("PhoneNumber")
        End Set
    End Property

    ''' <summary>Share of the vendor in whole percent; the screen sums it into TotalPercentOwned.</summary>
    Private m_PercentOwned As Integer?
    Public Property PercentOwned As Integer?
        Get
            Return m_PercentOwned
        End Get
        Set(value As Integer?)
            m_PercentOwned = value
            PageIsDirty = True
            RaisePropertyChanged("PercentOwned")
        End Set
    End Property

    Private m_ResidentialAddress As AddressControlVM
    Public Property ResidentialAddress As AddressControlVM
        Get
            Return m_ResidentialAddress
        End Get
        Set(value As AddressControlVM)
            m_ResidentialAddress = value
            RaisePropertyChanged("ResidentialAddress")
        End Set
    End Property

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    ''' Takes every value of Source; the address is cloned so edits of this copy don't reach
    ''' Source's address.
    ''' </summary>
    Public Sub Copy(Source As VendorOwner)
        IsNew = Source.IsNew
        ID = Source.ID
        PersonID = Source.PersonID
        PhoneID = Source.PhoneID
        IsActive = Source.IsActive
        CreatedDate = Source.CreatedDate
        FirstName = Source.FirstName
        LastName = Source.LastName
        EmailAddress = Source.EmailAddress
        PhoneNumber = Source.PhoneNumber
        PercentOwned = Source.PercentOwned
        If Source.ResidentialAddress IsNot Nothing Then
            ResidentialAddress = New AddressControlVM(CType(Source.ResidentialAddress.Address.Clone(), Model.Address), AddressType.Residential, Source.ResidentialAddress.IsRequired)
        End If
    End Sub

    Public ReadOnly Property BPSaveCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>First and last name are required; otherwise the popup stays open.</summary>
    Private Sub OnSave(NavigateTo As Object)
        If String.IsNullOrWhiteSpace(FirstName) OrElse String.IsNullOrWhiteSpace(LastName) Then Return
        ShowPopup = False
        RaiseEvent SaveButtonPressed()
    End Sub

    Private Sub OnCancel(NavigateTo As Object)
        ShowPopup = False
        RaiseEvent CancelButtonPressed()
    End Sub
End Class

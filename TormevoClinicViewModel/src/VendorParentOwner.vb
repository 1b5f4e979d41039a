''' <summary>
''' Popup that adds or edits an owner of a corporation (vendor parent).
''' </summary>
Public Class VendorParentOwner
    Inherits ViewModelBase

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            ' The name passed must match the property name exactly, or bound views will not
            ' refresh; every setter in this class follows the same pattern.
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Private m_Owner As ViewModelBase

    Public Sub New(Owner As ViewModelBase)
        m_Owner = Owner
    End Sub

    ''' <summary>The popup over that owner record of the corporation.</summary>
    Public Sub New(Owner As ViewModelBase, VendorParentOwnerModel As Model.VendorParentOwner)
        ' Chaining first stores the owner view model; VB runs the property initializers there too,
        ' so the default empty model is created and then replaced on the next line.
        Me.New(Owner)
        Me.VendorParentOwnerModel = VendorParentOwnerModel
        ' This must come after the model is assigned, since it reads the model's address. The
        ' one-argument constructor skips it, so ResidentialAddress stays the initial empty
        ' instance.
        GetResidentialAddress()
    End Sub

    Public Property VendorParentOwnerModel As Model.VendorParentOwner = New Model.VendorParentOwner()
    Public Property ResidentialAddress As New AddressControlVM()
    ''' <summary>The address as it was when the popup opened.</summary>
    Public Property TempResidentialAddress As New AddressControlVM()

    ''' <summary>When the owner record was made, as text (empty for a new owner).</summary>
    Public ReadOnly Property CreatedDate As String
        Get
            ' An ID of 0 marks a record not yet saved. For example, ID 0 gives "", while ID 7
            ' gives the date's ToString() text in the current culture.
            Return If(VendorParentOwnerModel.ID = 0, String.Empty, VendorParentOwnerModel.CreatedDate.ToString())
        End Get
    End Property

    ''' <summary>Loads the residential address of the owner record into ResidentialAddress.</summary>
    Public Sub GetResidentialAddress()
        ' A fresh control is made on every call, so anything typed into the previous instance is
        ' dropped. The auto-property raises no change notification for the new one.
        ResidentialAddress = New AddressControlVM()
        ' With no model address the control stays blank instead of being left as Nothing.
        If VendorParentOwnerModel.ResidentialAddress IsNot Nothing Then ResidentialAddress.Address = VendorParentOwnerModel.ResidentialAddress
    End Sub

    Private m_FirstName As String
    ''' <summary>
    ''' Like the other name, phone and percent properties, this value lives only in its backing
    ''' field; nothing in this class copies it to or from VendorParentOwnerModel.
    ''' </summary>
    Public Property FirstName As String
        Get
            Return m_FirstName
        End Get
        Set(value As String)
            m_FirstName = value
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
            RaisePropertyChanged("LastName")
        End Set
    End Property

    Private m_Phone As String
    Public Property Phone As String
        Get
            Return m_Phone
        End Get
        Set(value As String)
            m_Phone = value
            RaisePropertyChanged("Phone")
        End Set
    End Property

    ''' <summary>
    ''' A Decimal starts at 0, so an owner with no percentage entered reads as 0 rather than empty.
    ''' </summary>
    Private m_PercentOwned As Decimal
    Public Property PercentOwned As Decimal
        Get
            Return m_PercentOwned
        End Get
        Set(value As Decimal)
            m_PercentOwned = value
            RaisePropertyChanged("PercentOwned")
        End Set
    End Property

    Private m_TotalPercentOwned As Decimal
    Public Property TotalPercentOwned As Decimal
        Get
            Return m_TotalPercentOwned
        End Get
        Set(value As Decimal)
            m_TotalPercentOwned = value
            RaisePropertyChanged("TotalPercentOwned")
        End Set
    End Property

    ''' <summary>
    ''' These Temp properties are separate snapshots of the live values. No code in this class fills
    ''' them or copies them back.
    ''' </summary>
    Private m_TempFirstName As String
    Public Property TempFirstName As String
        Get
            Return m_TempFirstName
        End Get
        Set(value As String)
            m_TempFirstName = value
            RaisePropertyChanged("TempFirstName")
        End Set
    End Property

    Private m_TempLastName As String
    Public Property TempLastName As String
        Get
            Return m_TempLastName
        End Get
        Set(value As String)
            m_TempLastName = value
            RaisePropertyChanged("TempLastName")
        End Set
    End Property

    Private m_TempPhone As String
    Public Property TempPhone As String
        Get
            Return m_TempPhone
        End Get
        Set(value As String)
            m_TempPhone = value
            RaisePropertyChanged("TempPhone")
        End Set
    End Property

    Private m_TempPercentOwned As Decimal
    Public Property TempPercentOwned As Decimal
        Get
            Return m_TempPercentOwned
        End Get
        Set(value As Decimal)
            m_TempPercentOwned = value
            RaisePropertyChanged("TempPercentOwned")
        End Set
    End Property

    Private m_TempTotalPercentOwned As Decimal
    Public Property TempTotalPercentOwned As Decimal
        Get
            Return m_TempTotalPercentOwned
        End Get
        Set(value As Decimal)
            m_TempTotalPercentOwned = value
            RaisePropertyChanged("TempTotalPercentOwned")
        End Set
    End Property
End Class

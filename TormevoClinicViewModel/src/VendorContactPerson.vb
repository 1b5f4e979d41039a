''' <summary>
''' One contact person of a vendor or corporate parent: a row of the contact list and, while
''' ShowPopup, the add/edit popup. The popup edits the Temp... values; Save copies them onto the row
''' and its VendorContactPersonModel, Cancel leaves both as they were.
''' </summary>
Public Class VendorContactPerson
    Inherits ViewModelBase

    ''' <summary>
    ''' The screen holding the contact list, marked dirty on Save; it is Nothing when the
    ''' parameterless constructor is used, and then Save marks no other screen.
    ''' </summary>
    Private m_Owner As ViewModelBase

    ''' <summary>
    ''' Raised only after ShowPopup has been set to False, so handlers already see the popup closed.
    ''' </summary>
    Public Event SaveButtonPressed()
    Public Event CancelButtonPressed()

    ''' <summary>
    ''' ID, PersonID and PhoneID read and write straight through to this model, and Save copies the
    ''' edited values into it.
    ''' </summary>
    Public Property VendorContactPersonModel As Model.VendorContactPerson

    ''' <summary>
    ''' A row for a brand-new, empty contact with no owner.
    ''' </summary>
    Public Sub New()
        Me.New(New Model.VendorContactPerson(), Nothing)
    End Sub

    Public Sub New(Owner As ViewModelBase)
        Me.New(New Model.VendorContactPerson(), Owner)
    End Sub

    ''' <summary>A row for the contact held in Model, read from it.</summary>
    Public Sub New(Model As Model.VendorContactPerson, Owner As ViewModelBase)
        m_Owner = Owner
        VendorContactPersonModel = Model
        ' Each unsaved contact gets a fresh Guid so rows can be told apart before they have an ID;
        ' building a second row over the same new model replaces the Guid the first one saw.
        If Model.IsNew Then Model.TempIDForNew = Guid.NewGuid()
        ' Backing fields are set directly, so no PropertyChanged is raised while the row is built.
        m_Title = Model.Title
        ' IsPrimary is nullable; when it holds no value, the model's IsPrimaryContact is used
        ' instead.
        m_IsPrimaryContact = Model.IsPrimary.GetValueOrDefault(Model.IsPrimaryContact)
        ' The names and e-mail stay Nothing when the model has no Person, and the phone stays
        ' Nothing when it has no Phone.
        If Model.Person IsNot Nothing Then
            m_FirstName = Model.Person.FirstName
            m_LastName = Model.Person.LastName
            m_EmailAddress = Model.Person.EmailAddress
        End If
        If Model.Phone IsNot Nothing Then m_Phone = Model.Phone.Number
    End Sub

    Public Property ID As Integer
        Get
            Return VendorContactPersonModel.ID
        End Get
        Set(value As Integer)
            VendorContactPersonModel.ID = value
        End Set
    End Property

    Public Property PersonID As Integer
        Get
            Return VendorContactPersonModel.PersonID
        End Get
        Set(value As Integer)
            VendorContactPersonModel.PersonID = value
        End Set
    End Property

    Public Property PhoneID As Integer
        Get
            Return VendorContactPersonModel.PhoneID
        End Get
        Set(value As Integer)
            VendorContactPersonModel.PhoneID = value
        End Set
    End Property

    ''' <summary>Matches an unsaved contact with its row, as PersonID does a saved one.</summary>
    Public ReadOnly Property TempIDForNew As Guid
        Get
            Return VendorContactPersonModel.TempIDForNew
        End Get
    End Property

    ''' <summary>
    ''' A new command is built on each read and has no CanExecute, so Save is always enabled and
    ''' OnSave does the required-field check itself.
    ''' </summary>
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

    ''' <summary>
    ''' Nothing is copied: the displayed values and the model stay as they were, and the Temp values
    ''' keep whatever was typed.
    ''' </summary>
    Private Sub OnCancel(NavigateTo As Object)
        ShowPopup = False
        RaiseEvent CancelButtonPressed()
    End Sub

    ''' <summary>First name, last name and phone are required; otherwise the popup stays open.</summary>
    Private Sub OnSave(NavigateTo As Object)
        ' Whitespace-only counts as empty. The popup stays open with no message shown, and title
        ' and e-mail may be left blank.
        If String.IsNullOrWhiteSpace(TempFirstName) OrElse String.IsNullOrWhiteSpace(TempLastName) OrElse String.IsNullOrWhiteSpace(TempPhone) Then Return
        ' The values go through the properties so PropertyChanged refreshes the row.
        FirstName = TempFirstName
        LastName = TempLastName
        Title = TempTitle
        Phone = TempPhone
        EmailAddress = TempEmailAddress
        IsPrimaryContact = TempIsPrimary
        ' The model receives the title, primary flag, names and e-mail; the phone number is set on
        ' this row only.
        With VendorContactPersonModel
            .Title = Title
            .IsPrimary = IsPrimaryContact
            .FirstName = FirstName
            .LastName = LastName
            .EmailAddress = EmailAddress
        End With
        ' The row is left clean, while the owner, when there is one, is marked dirty.
        PageIsDirty = False
        If m_Owner IsNot Nothing Then m_Owner.PageIsDirty = True
        ShowPopup = False
        RaiseEvent SaveButtonPressed()
    End Sub

    Private m_FirstName As String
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

    Private m_Title As String
    Public Property Title As String
        Get
            Return m_Title
        End Get
        Set(value As String)
            m_Title = value
            RaisePropertyChanged("Title")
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

    Private m_EmailAddress As String
    Public Property EmailAddress As String
        Get
            Return m_EmailAddress
        End Get
        Set(value As String)
            m_EmailAddress = value
            RaisePropertyChanged("EmailAddress")
        End Set
    End Property

    Private m_IsPrimaryContact As Boolean
    Public Property IsPrimaryContact As Boolean
        Get
            Return m_IsPrimaryContact
        End Get
        Set(value As Boolean)
            m_IsPrimaryContact = value
            RaisePropertyChanged("IsPrimaryContact")
        End Set
    End Property

    Private m_IsPrimaryContactEnabled As Boolean
    Public Property IsPrimaryContactEnabled As Boolean
        Get
            Return m_IsPrimaryContactEnabled
        End Get
        Set(value As Boolean)
            m_IsPrimaryContactEnabled = value
            RaisePropertyChanged("IsPrimaryContactEnabled")
        End Set
    End Property

    ''' <summary>
    ''' True shows the add/edit popup; OnSave and OnCancel set it back to False.
    ''' </summary>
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
    ''' This class never copies the displayed values into the Temp values; they hold whatever was
    ''' last set on them.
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

    Private m_TempTitle As String
    Public Property TempTitle As String
        Get
            Return m_TempTitle
        End Get
        Set(value As String)
            m_TempTitle = value
            RaisePropertyChanged("TempTitle")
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

    Private m_TempEmailAddress As String
    Public Property TempEmailAddress As String
        Get
            Return m_TempEmailAddress
        End Get
        Set(value As String)
            m_TempEmailAddress = value
            RaisePropertyChanged("TempEmailAddress")
        End Set
    End Property

    ''' <summary>
    ''' On Save this becomes IsPrimaryContact and the model's IsPrimary.
    ''' </summary>
    Private m_TempIsPrimary As Boolean
    Public Property TempIsPrimary As Boolean
        Get
            Return m_TempIsPrimary
        End Get
        Set(value As Boolean)
            m_TempIsPrimary = value
            RaisePropertyChanged("TempIsPrimary")
        End Set
    End Property

End Class

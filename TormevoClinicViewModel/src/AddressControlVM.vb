''' <summary>
''' View model of the address control: edits one Model.Address (street, city, state, zip code,
''' county, coordinates), validates it while IsValidationActive, and raises
''' PrintMailingLabelButtonClicked when the user asks for a mailing label of the address.
''' </summary>
Public Class AddressControlVM
    Inherits ViewModelBase

    Private m_Address As Model.Address
    Private m_AddressType As AddressType
    Private m_IsRequired As Boolean
    Private m_IsValidationActive As Boolean

    Public Event PrintMailingLabelButtonClicked(ByVal Address As Model.Address)
    Public Event ZipCodeChanged()

#Region "Constructors"
    Public Sub New()
        Me.New(Nothing, AddressType.Unknown, False)
    End Sub

    ''' <summary>
    ''' A Nothing address is replaced with a new, empty one.
    ''' </summary>
    Public Sub New(ByVal Address As Model.Address, ByVal AddressType As AddressType, ByVal IsRequired As Boolean)
        m_Address = If(Address, New Model.Address)
        m_AddressType = AddressType
        m_IsRequired = IsRequired
    End Sub
#End Region

#Region "Properties"
    Public Property Address As Model.Address
        Get
            Return m_Address
        End Get
        Set(value As Model.Address)
            m_Address = value
            RaisePropertyChanged("Address", "StreetAddress1", "StreetAddress2", "City", "State", "ZipCode", "County")
        End Set
    End Property

    Public ReadOnly Property AddressType As AddressType
        Get
            Return m_AddressType
        End Get
    End Property

    ''' <summary>
    ''' When False an empty address is valid.
    ''' </summary>
    Public Property IsRequired As Boolean
        Get
            Return m_IsRequired
        End Get
        Set(value As Boolean)
            m_IsRequired = value
            Validate()
        End Set
    End Property

    ''' <summary>
    ''' Validation runs only while this is True, so an address can be filled in before it is
    ''' checked.
    ''' </summary>
    Public Property IsValidationActive As Boolean
        Get
            Return m_IsValidationActive
        End Get
        Set(value As Boolean)
            m_IsValidationActive = value
            Validate()
        End Set
    End Property

    Public Property StreetAddress1 As String
        Get
            Return m_Address.StreetAddress1
        End Get
        Set(value As String)
            m_Address.StreetAddress1 = value
            PageIsDirty = True
            RaisePropertyChanged("StreetAddress1")
            Validate()
        End Set
    End Property

    Public Property StreetAddress2 As String
        Get
            Return m_Address.StreetAddress2
        End Get
        Set(value As String)
            m_Address.StreetAddress2 = value
            PageIsDirty = True
            RaisePropertyChanged("StreetAddress2")
        End Set
    End Property

    Public Property City As String
        Get
            Return m_Address.City
        End Get
        Set(value As String)
            m_Address.City = value
            PageIsDirty = True
            RaisePropertyChanged("City")
            Validate()
        End Set
    End Property

    Public Property State As Lookup.State
        Get
            Return If(m_Address.State Is Nothing, Nothing, New Lookup.State(m_Address.State))
        End Get
        Set(value As Lookup.State)
            m_Address.State = If(value Is Nothing, Nothing, value.StateModel)
            PageIsDirty = True
            RaisePropertyChanged("State")
            Validate()
        End Set
    End Property

    Public Property ZipCode As String
        Get
            Return m_Address.ZipCode
        End Get
        Set(value As String)
            m_Address.ZipCode = value
            PageIsDirty = True
            RaisePropertyChanged("ZipCode")
            Validate()
            RaiseEvent ZipCodeChanged()
        End Set
    End Property

    Public Property County As Model.County
        Get
            Return m_Address.County
        End Get
        Set(value As Model.County)
            m_Address.County = value
            PageIsDirty = True
            RaisePropertyChanged("County")
        End Set
    End Property

    ''' <summary>
    ''' Set by screens whose address must also pass the EBT processor's checks (vendor pre-screen).
    ''' </summary>
    Public Property IsEBTValidationEnabled As Boolean
#End Region

#Region "Validation"
    ''' <summary>
    ''' A required address needs street, city, state and zip code; an optional one needs them all
    ''' once any of them is filled in.
    ''' </summary>
    Private Sub Validate()
        ClearAllValidationErrors()
        If Not m_IsValidationActive Then Return
        If Not m_IsRequired AndAlso IsEmpty() Then Return
        CheckRequiredFields()
    End Sub

    ''' <summary>
    ''' Printing a label needs a complete address even when the address is optional.
    ''' </summary>
    Public Sub ValidateNotRequiredForPrintOnly()
        ClearAllValidationErrors()
        CheckRequiredFields()
    End Sub

    Private Sub CheckRequiredFields()
        If String.IsNullOrWhiteSpace(m_Address.StreetAddress1) Then AddValidationError("StreetAddress1", StringTable.ValidationErrorMessages.Address.StreetAddress1Required, MessageType.Erratum)
        If String.IsNullOrWhiteSpace(m_Address.City) Then AddValidationError("City", StringTable.ValidationErrorMessages.Address.CityRequired, MessageType.Erratum)
        If m_Address.State Is Nothing Then AddValidationError("State", StringTable.ValidationErrorMessages.Address.StateRequired, MessageType.Erratum)
        If String.IsNullOrWhiteSpace(m_Address.ZipCode) Then AddValidationError("ZipCode", StringTable.ValidationErrorMessages.Address.ZipCode.Required, MessageType.Erratum)
    End Sub

    Private Function IsEmpty() As Boolean
        Return String.IsNullOrWhiteSpace(m_Address.StreetAddress1) AndAlso String.IsNullOrWhiteSpace(m_Address.StreetAddress2) AndAlso
               String.IsNullOrWhiteSpace(m_Address.City) AndAlso m_Address.State Is Nothing AndAlso String.IsNullOrWhiteSpace(m_Address.ZipCode)
    End Function

    ''' <summary>
    ''' Turns validation on for good and checks the whole address, as the owning screen does when it
    ''' validates all of its fields.
    ''' </summary>
    Public Sub ValidateAll()
        m_IsValidationActive = True
        Validate()
    End Sub

    Public Overrides Sub CheckPreSaveValidation()
        Dim WasActive = m_IsValidationActive
        IsValidationActive = True
        If Not WasActive AndAlso IsValid Then m_IsValidationActive = False
    End Sub
#End Region

#Region "Commands"
    Public ReadOnly Property PrintMailingLabelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnPrintMailingLabel)
        End Get
    End Property

    Private Sub OnPrintMailingLabel(ByVal Param As Object)
        RaiseEvent PrintMailingLabelButtonClicked(m_Address)
    End Sub
#End Region

End Class

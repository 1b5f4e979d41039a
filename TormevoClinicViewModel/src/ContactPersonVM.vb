' Presents one contact person, either a local-agency or a regional-area record, as editable
' properties with validation and dirty tracking for a page. A constructor copies the model's
' person fields into private fields and pairs the record with a TelephoneControlVM, whose phone
' collection is watched so phone changes trigger revalidation. Setters clear, revalidate and mark
' the page dirty. The dirty flag and the error list both merge in the telephone view model's
' state. Before saving, CopyValues writes the fields back into the model and GetPrimaryTelephone
' sets its primary phone. When both models are set, the local-agency record is the one written.
Imports Tormevo.Model
Imports System.Collections.ObjectModel

Public Class ContactPersonVM
    Inherits ViewModelBase
#Region "Constructors"
    ''' <summary>
    ''' Creates both an empty local-agency and an empty regional-area model, but binds the telephone
    ''' view model to the local one. The ID fields stay zero and the name fields stay Nothing.
    ''' </summary>
    Public Sub New()
        m_LocalAgencyContactPerson = New LocalAgencyContactPerson
        m_RegionalAreaContactPerson = New RegionalAreaContactPerson
        ' PageIsReadOnly is read once here from the base class. A later change to this view
        ' model's flag is not passed to the telephone view model by this code.
        m_ContactPersonTelephoneVM = New TelephoneControlVM(m_LocalAgencyContactPerson) With {.PageIsReadOnly = PageIsReadOnly}
        InitializeProperties()
    End Sub

    ''' <summary>
    ''' Loads a regional-area contact. The local-agency model stays Nothing, so CopyValues and
    ''' GetPrimaryTelephone write to this record.
    ''' </summary>
    Public Sub New(ByVal raPerson As RegionalAreaContactPerson)
        m_RegionalAreaContactPerson = raPerson
        m_ContactPersonTelephoneVM = New TelephoneControlVM(m_RegionalAreaContactPerson) With {.PageIsReadOnly = PageIsReadOnly}
        m_ID = DirectCast(m_RegionalAreaContactPerson, ModelBase).ID
        m_PrimaryTelephoneID = m_RegionalAreaContactPerson.PrimaryTelephoneID
        m_PersonID = m_RegionalAreaContactPerson.PersonID

        ' The name and email fields are copied only when a Person is loaded; otherwise they stay
        ' Nothing and will fail required validation. Title lives on the contact record itself, so
        ' it is copied either way.
        If m_RegionalAreaContactPerson.Person IsNot Nothing Then
            m_FirstName = m_RegionalAreaContactPerson.Person.FirstName
            m_LastName = m_RegionalAreaContactPerson.Person.LastName

            m_EmailAddress = m_RegionalAreaContactPerson.Person.EmailAddress
            m_MiddleName = m_RegionalAreaContactPerson.Person.MiddleName
            m_Prefix = m_RegionalAreaContactPerson.Person.Prefix
            m_Suffix = m_RegionalAreaContactPerson.Person.Suffix

        End If
        m_Title = m_RegionalAreaContactPerson.Title

        InitializeProperties()
    End Sub

    ''' <summary>
    ''' Same steps as the regional constructor, but for a local-agency record; the regional model
    ''' stays Nothing.
    ''' </summary>
    Public Sub New(ByVal LocalAgencyContactPerson As LocalAgencyContactPerson)
        m_LocalAgencyContactPerson = LocalAgencyContactPerson
        m_ContactPersonTelephoneVM = New TelephoneControlVM(m_LocalAgencyContactPerson) With {.PageIsReadOnly = PageIsReadOnly}
        m_ID = DirectCast(m_LocalAgencyContactPerson, ModelBase).ID
        m_PrimaryTelephoneID = m_LocalAgencyContactPerson.PrimaryTelephoneID
        m_PersonID = m_LocalAgencyContactPerson.PersonID

        If m_LocalAgencyContactPerson.Person IsNot Nothing Then
            m_FirstName = m_LocalAgencyContactPerson.Person.FirstName
            m_LastName = m_LocalAgencyContactPerson.Person.LastName

            m_EmailAddress = m_LocalAgencyContactPerson.Person.EmailAddress
            m_MiddleName = m_LocalAgencyContactPerson.Person.MiddleName
            m_Prefix = m_LocalAgencyContactPerson.Person.Prefix
            m_Suffix = m_LocalAgencyContactPerson.Person.Suffix

        End If
        m_Title = m_LocalAgencyContactPerson.Title

        InitializeProperties()
    End Sub

    ''' <summary>
    ''' Every constructor ends here, after m_ContactPersonTelephoneVM is set. The subscription is
    ''' tied to the phone collection that exists at this moment; the ContactPersonTelephoneVM setter
    ''' does not call this.
    ''' </summary>
    Private Sub InitializeProperties()
        'Watch for Items Added to the Phone Collection
        RemoveHandler m_ContactPersonTelephoneVM.PhoneNumbersVM.CollectionChanged, AddressOf OnPhoneCollectionChanged
        AddHandler m_ContactPersonTelephoneVM.PhoneNumbersVM.CollectionChanged, AddressOf OnPhoneCollectionChanged
    End Sub

#End Region

#Region "Properties"
    Public Property ContactPersonTelephoneVM As TelephoneControlVM
        Get
            Return m_ContactPersonTelephoneVM
        End Get
        Set(value As TelephoneControlVM)
            m_ContactPersonTelephoneVM = value
            RaisePropertyChanged(NameOf(ContactPersonTelephoneVM))
        End Set
    End Property
    Private m_ContactPersonTelephoneVM As TelephoneControlVM

    ''' <summary>
    ''' This setter raises no change notification and does not mark the page dirty. The value
    ''' reaches the model only through GetPrimaryTelephone.
    ''' </summary>
    Public Property PrimaryTelephoneID As Integer?
        Get
            Return m_PrimaryTelephoneID
        End Get
        Set(value As Integer?)
            m_PrimaryTelephoneID = value
        End Set
    End Property
    Private m_PrimaryTelephoneID As Integer?

    Public Property PersonID As Integer
        Get
            Return m_PersonID
        End Get
        Set(value As Integer)
            m_PersonID = value
        End Set
    End Property
    ''' <summary>
    ''' VB names are case-insensitive, so this is the same field that m_PersonID refers to
    ''' elsewhere.
    ''' </summary>
    Private m_personID As Integer
    Private m_ID As Integer

    ''' <summary>
    ''' VB's &amp; treats Nothing as an empty string. For example, FirstName "Ann" with LastName
    ''' Nothing gives "Ann ", and two Nothing names give a single space.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            Return FirstName & " " & LastName
        End Get
    End Property

    Public Property FirstName As String
        Get
            Return m_FirstName
        End Get
        Set(ByVal value As String)
            ' The order matters. Old errors are cleared, the field is stored, and then Validate
            ' checks the new value before bindings are notified.
            ClearValidationErrors(NameOf(FirstName))
            m_FirstName = value
            Validate(NameOf(FirstName))
            PageIsDirty = True
            RaisePropertyChanged(NameOf(FirstName))
        End Set
    End Property
    Private m_FirstName As String

    Public Property LastName As String
        Get
            Return m_LastName
        End Get
        Set(ByVal value As String)
            ClearValidationErrors(NameOf(LastName))
            m_LastName = value
            Validate(NameOf(LastName))
            PageIsDirty = True
            RaisePropertyChanged(NameOf(LastName))
        End Set
    End Property
    Private m_LastName As String
    ''' <summary>
    ''' MiddleName, Prefix and Suffix are optional, so their setters skip validation and only mark
    ''' the page dirty.
    ''' </summary>
    Public Property MiddleName As String
        Get
            Return m_MiddleName
        End Get
        Set(ByVal value As String)
            m_MiddleName = value
            PageIsDirty = True
            RaisePropertyChanged(NameOf(MiddleName))
        End Set
    End Property
    Private m_MiddleName As String
    Public Property Prefix As String
        Get
            Return m_Prefix
        End Get
        Set(ByVal value As String)
            m_Prefix = value
            PageIsDirty = True
            RaisePropertyChanged(NameOf(Prefix))
        End Set
    End Property
    Private m_Prefix As String
    Public Property Suffix As String
        Get
            Return m_Suffix
        End Get
        Set(ByVal value As String)
            m_Suffix = value
            PageIsDirty = True
            RaisePropertyChanged(NameOf(Suffix))
        End Set
    End Property
    Private m_Suffix As String

    Public Property Title As String
        Get
            Return m_Title
        End Get
        Set(ByVal value As String)
            ClearValidationErrors(NameOf(Title))
            m_Title = value
            Validate(NameOf(Title))
            PageIsDirty = True
            RaisePropertyChanged(NameOf(Title))
        End Set
    End Property
    Private m_Title As String

    Public Property EmailAddress As String
        Get
            Return m_EmailAddress
        End Get
        Set(ByVal value As String)
            ClearValidationErrors(NameOf(EmailAddress))
            m_EmailAddress = value
            Validate(NameOf(EmailAddress))
            PageIsDirty = True
            RaisePropertyChanged(NameOf(EmailAddress))
        End Set
    End Property
    Private m_EmailAddress As String

    Public Property IsEmailRequired As Boolean
        Get
            Return m_IsEmailRequired
        End Get
        Set(value As Boolean)
            m_IsEmailRequired = value
            RaisePropertyChanged(NameOf(IsEmailRequired))
        End Set
    End Property
    ''' <summary>
    ''' Starts True, so an empty email is an error unless a caller clears this. Changing it does not
    ''' revalidate the current email.
    ''' </summary>
    Private m_IsEmailRequired As Boolean = True

    Public Property RegionalAreaContactPersonModel As RegionalAreaContactPerson
        Get
            Return m_RegionalAreaContactPerson
        End Get
        Set(value As RegionalAreaContactPerson)
            m_RegionalAreaContactPerson = value
        End Set
    End Property
    Private m_RegionalAreaContactPerson As RegionalAreaContactPerson

    Public Property LocalAgencyContactPersonModel As LocalAgencyContactPerson
        Get
            Return m_LocalAgencyContactPerson
        End Get
        Set(value As LocalAgencyContactPerson)
            m_LocalAgencyContactPerson = value
        End Set
    End Property
    Private m_LocalAgencyContactPerson As LocalAgencyContactPerson

    Private m_CreatedDate As Date

    ''' <summary>
    ''' The page counts as dirty if either this view model or its telephone view model is dirty. For
    ''' example, an unchanged name with an edited phone still reads True.
    ''' </summary>
    Public Overrides Property PageIsDirty As Boolean
        Get
            Return MyBase.PageIsDirty OrElse ContactPersonTelephoneVM.PageIsDirty
        End Get
        Set(value As Boolean)
            ' Only a reset to False is passed down, so saving clears both flags. Setting True
            ' marks only this level and leaves the phone view model's flag unchanged.
            If Not value Then
                ContactPersonTelephoneVM.PageIsDirty = value
            End If
            MyBase.PageIsDirty = value
        End Set
    End Property
    Private m_isNew As Boolean = True

    ''' <summary>
    ''' These three flags are written by Validate so the view can highlight the email and phone
    ''' inputs. None of them raises a change notification.
    ''' </summary>
    Public Property IsEmailAddressInValid As Boolean

    Public Property IsTelephoneInValid As Boolean

    Public Property IsEmailAddressFormatInValid As Boolean

#End Region

#Region "Methods"
    ''' <summary>
    ''' Starts from an empty error set, then checks each of the five keys for which HasBeenValidated
    ''' reports no check yet.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        Call ClearAllValidationErrors()

        ' FirstName, LastName and Title use the same test, which is failed by both Nothing and "".
        If Not HasBeenValidated(NameOf(FirstName)) Then Call Validate(NameOf(FirstName))
        If Not HasBeenValidated(NameOf(LastName)) Then Call Validate(NameOf(LastName))
        If Not HasBeenValidated(NameOf(Title)) Then Call Validate(NameOf(Title))
        If Not HasBeenValidated(NameOf(EmailAddress)) Then Call Validate(NameOf(EmailAddress))
        If Not HasBeenValidated(NameOf(ContactPersonTelephoneVM)) Then Call Validate(NameOf(ContactPersonTelephoneVM))
    End Sub

    ''' <summary>
    ''' Any add, remove or reset in the phone collection revalidates the telephone key. That
    ''' refreshes the bindings that read ValidationErrors.
    ''' </summary>
    Private Sub OnPhoneCollectionChanged(ByVal sender As Object, ByVal e As Specialized.NotifyCollectionChangedEventArgs)
        Call Validate(NameOf(ContactPersonTelephoneVM))
    End Sub

    ''' <summary>
    ''' Errors are stored per property name. A name with no branch here, such as
    ''' ContactPersonTelephoneVM, only has its errors cleared and a change raised; the telephone
    ''' errors themselves come from the ValidationErrors override.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)
        ClearValidationErrors(propertyName)

        If String.Equals(propertyName, NameOf(LastName)) Then
            If (Me.m_LastName Is Nothing) OrElse (String.IsNullOrEmpty(Me.m_LastName)) Then
                AddValidationError(propertyName, StringTable.LocalAgency.ValidationErrorMessages.ContactPersonLastName, MessageType.Erratum)
            End If
        ElseIf String.Equals(propertyName, NameOf(FirstName)) Then
            If (Me.m_FirstName Is Nothing) OrElse (String.IsNullOrEmpty(Me.m_FirstName)) Then
                AddValidationError(propertyName, StringTable.LocalAgency.ValidationErrorMessages.ContactPersonFirstName, MessageType.Erratum)
            End If
        ElseIf String.Equals(propertyName, NameOf(Title)) Then
            If (Me.m_Title Is Nothing) OrElse (String.IsNullOrEmpty(Me.m_Title)) Then
                AddValidationError(propertyName, StringTable.LocalAgency.ValidationErrorMessages.Person.TitleRequired, MessageType.Erratum)
            End If
        ElseIf String.Equals(propertyName, NameOf(EmailAddress)) Then
            ' Both flags are reset first, so each call reflects only the current value.
            IsEmailAddressInValid = False
            IsEmailAddressFormatInValid = False
            ' An empty or Nothing email fails only when IsEmailRequired is True. With it False, no
            ' error is added and both flags stay False.
            If String.IsNullOrEmpty(m_EmailAddress) Then
                If IsEmailRequired Then
                    AddValidationError(NameOf(EmailAddress), StringTable.LocalAgency.ValidationErrorMessages.Email.Required, MessageType.Erratum)
                    IsEmailAddressInValid = True
                End If
            Else
                'This is a work around for previous bug which allowed spaces to get saved to the database. This can be removed going forward.
                Me.m_EmailAddress = Me.m_EmailAddress.Trim

                If Not Tormevo.Framework.Formatting.US.ValidateEmail(Me.m_EmailAddress) Then
                    AddValidationError(NameOf(EmailAddress), StringTable.LocalAgency.ValidationErrorMessages.Email.InvalidFormat, MessageType.Erratum)
                    IsEmailAddressFormatInValid = True
                End If
            End If
        End If

        'Raise
        RaisePropertyChanged(propertyName)

    End Sub

    ''' <summary>
    ''' Callers see this view model's errors followed by the telephone view model's errors as one
    ''' sequence.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors As System.Collections.Generic.IEnumerable(Of System.Tuple(Of String, MessageType))
        Get

            Dim Errors = MyBase.ValidationErrors

            ' Concat is deferred in LINQ, so the telephone errors are read when the result is
            ' enumerated, not when this getter runs.
            Errors = Errors.Concat(ContactPersonTelephoneVM.ValidationErrors)

            Return Errors

        End Get
    End Property

    ''' <summary>
    ''' Pushes the edited values back into whichever model is set, with local-agency taking
    ''' precedence. It must run before the model is saved, or edits made on the page are lost.
    ''' </summary>
    Public Sub CopyValues()
        'Copy the VM into the Model
        If m_LocalAgencyContactPerson IsNot Nothing Then
            'Generate a new person object?
            If DirectCast(Me.m_LocalAgencyContactPerson, ModelBase).ID = 0 OrElse m_LocalAgencyContactPerson.Person Is Nothing Then
                ' A record with ID 0 is new and gets a fresh Person, which replaces any Person
                ' already attached. Existing records update the Person they already have, or get
                ' a fresh one if none was loaded.
                m_LocalAgencyContactPerson.Person = New Model.Person()
            End If
            ' These writes replace every person field, including ones left Nothing. Title is
            ' written to the contact record, not to the Person.
            m_LocalAgencyContactPerson.Person.FirstName = m_FirstName
            m_LocalAgencyContactPerson.Person.LastName = m_LastName
            m_LocalAgencyContactPerson.Person.EmailAddress = m_EmailAddress
            m_LocalAgencyContactPerson.Person.MiddleName = m_MiddleName
            m_LocalAgencyContactPerson.Person.Prefix = m_Prefix
            m_LocalAgencyContactPerson.Person.Suffix = m_Suffix
            m_LocalAgencyContactPerson.Title = m_Title

        ElseIf m_RegionalAreaContactPerson IsNot Nothing Then
            ' Same rule as the local-agency branch: a record with ID 0, or one with no Person
            ' loaded, receives a new Person.
            If DirectCast(Me.m_RegionalAreaContactPerson, ModelBase).ID = 0 OrElse m_RegionalAreaContactPerson.Person Is Nothing Then
                m_RegionalAreaContactPerson.Person = New Model.Person()
            End If
            m_RegionalAreaContactPerson.Person.FirstName = m_FirstName
            m_RegionalAreaContactPerson.Person.LastName = m_LastName
            m_RegionalAreaContactPerson.Person.EmailAddress = m_EmailAddress
            m_RegionalAreaContactPerson.Person.MiddleName = m_MiddleName
            m_RegionalAreaContactPerson.Person.Prefix = m_Prefix
            m_RegionalAreaContactPerson.Person.Suffix = m_Suffix
            m_RegionalAreaContactPerson.Title = m_Title
        End If

    End Sub

    ''' <summary>
    ''' Despite its name, this writes to the model. It copies PrimaryTelephoneID and picks the phone
    ''' from the telephone view model's collection to store as the primary telephone.
    ''' </summary>
    Public Sub GetPrimaryTelephone()

        If m_LocalAgencyContactPerson IsNot Nothing Then
            m_LocalAgencyContactPerson.PrimaryTelephoneID = Me.m_PrimaryTelephoneID
            ' FirstOrDefault takes the first phone flagged IsPrimary, or Nothing when none is
            ' flagged. If several are flagged, the earliest in the collection wins.
            m_LocalAgencyContactPerson.PrimaryTelephone = (From x In ContactPersonTelephoneVM.PhoneNumbersVM Where x.IsPrimary Select x.Phone).FirstOrDefault
        ElseIf m_RegionalAreaContactPerson IsNot Nothing Then
            m_RegionalAreaContactPerson.PrimaryTelephoneID = Me.m_PrimaryTelephoneID
            m_RegionalAreaContactPerson.PrimaryTelephone = (From x In ContactPersonTelephoneVM.PhoneNumbersVM Where x.IsPrimary Select x.Phone).FirstOrDefault
        End If
    End Sub
#End Region

End Class

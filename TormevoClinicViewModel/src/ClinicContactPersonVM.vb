' Exposes one clinic contact person for editing. Name, title and email are read and written
' straight through to the wrapped model and its Person, while a nested telephone view model holds
' the phone list. Validate checks each required field on set, and email and phones are also
' checked together: ValidateContactPersonTelephoneAndEmail reads flags that Validate leaves
' behind, so the per-property checks must run before it. A change to the phone collection reruns
' that same sequence. Dirty state and validation errors from the telephone view model are merged
' into this one.
Imports Tormevo.Framework.ViewModels
Imports Tormevo.Framework.Formatting
Imports Tormevo.Clinic.Model.Clinic
Imports Tormevo.Model

Public Class ClinicContactPersonVM
    Inherits ViewModelBase


#Region " Class Members "
    ''' <summary>
    ''' The wrapped model; the name, title, email, person ID and primary telephone ID properties
    ''' read and write it directly, so edits land in the model at once.
    ''' </summary>
    Private m_ClinicContactPerson As Tormevo.Model.ClinicContactPerson
    Private m_ContactPersonTelephoneVM As TelephoneControlVM
    Private m_MiddleName As String
    Private m_Prefix As String
    Private m_Suffix As String
#End Region


#Region " Constructor "
    ''' <summary>
    ''' Default constructor creates new contact person 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        Me.New(New Tormevo.Model.ClinicContactPerson())

    End Sub

    ''' <summary>
    ''' Initializes viewModel with an existing ClinicContactPerson object
    ''' </summary>
    ''' <param name="ClinicContactPerson"></param>
    ''' <remarks></remarks>
    Public Sub New(ClinicContactPerson As Tormevo.Model.ClinicContactPerson)
        ' A Nothing argument is replaced with a fresh model, so the constructor always has a model
        ' to build on.
        m_ClinicContactPerson = If(ClinicContactPerson IsNot Nothing, ClinicContactPerson, New Tormevo.Model.ClinicContactPerson())
        ' Built over the same model instance so phone edits reach it, and copies the read-only
        ' flag as it is at this moment.
        m_ContactPersonTelephoneVM = New TelephoneControlVM(m_ClinicContactPerson) With {.PageIsReadOnly = Me.PageIsReadOnly}


        ' An ID of 0 marks an unsaved record; it gets a new Person so the name and email
        ' properties have an object to write to, replacing any Person already attached.
        If m_ClinicContactPerson.ID = 0 Then
            m_ClinicContactPerson.Person = New Tormevo.Model.Person()
        End If

        ' Adding or removing a phone reruns the email and telephone checks, since the rule that at
        ' least one of them is present depends on the phone count.
        AddHandler m_ContactPersonTelephoneVM.PhoneNumbersVM.CollectionChanged, AddressOf OnPhoneCollectionChanged
    End Sub
#End Region

#Region " Public Instance Properties "
    Public Property ContactPersonTelephoneVM() As TelephoneControlVM
        Get
            Return m_ContactPersonTelephoneVM
        End Get
        Set(value As TelephoneControlVM)
            m_ContactPersonTelephoneVM = value
            RaisePropertyChanged("ContactPersonTelephoneVM")
        End Set
    End Property

    Public Property PrimaryTelephoneID() As Integer?
        Get
            Return m_ClinicContactPerson.PrimaryTelephoneID
        End Get

        Set(value As Integer?)
            m_ClinicContactPerson.PrimaryTelephoneID = value
        End Set
    End Property


    Public Property PersonID As Integer
        Get
            Return m_ClinicContactPerson.PersonID
        End Get
        Set(value As Integer)
            m_ClinicContactPerson.PersonID = value

        End Set
    End Property

    ''' <summary>
    ''' Joined with one space; VB treats Nothing as an empty string here, so a first name of "Ann"
    ''' with no last name gives "Ann ".
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            Return FirstName & " " & LastName
        End Get
    End Property

    Public Property FirstName() As String
        Get
            Return m_ClinicContactPerson.Person.FirstName
        End Get
        Set(value As String)
            ' Set the value, let validation report any errors
            ClearValidationErrors("FirstName")
            m_ClinicContactPerson.Person.FirstName = value
            Validate("FirstName")

            ' Any set marks the page dirty even when the value is unchanged, and PropertyChanged
            ' comes after validation so the view sees the new errors together with the value.
            PageIsDirty = True
            RaisePropertyChanged("FirstName")
        End Set
    End Property

    Public Property LastName() As String
        Get
            Return m_ClinicContactPerson.Person.LastName
        End Get
        Set(value As String)
            ' Set the value, let validation report any error
            ClearValidationErrors("LastName")
            m_ClinicContactPerson.Person.LastName = value
            Validate("LastName")

            PageIsDirty = True
            RaisePropertyChanged("LastName")
        End Set
    End Property


    ''' <summary>
    ''' Middle name, prefix and suffix are optional: their setters mark the page dirty but run no
    ''' validation.
    ''' </summary>
    Public Property MiddleName() As String
        Get
            Return m_ClinicContactPerson.Person.MiddleName
        End Get
        Set(value As String)
            m_ClinicContactPerson.Person.MiddleName = value
            PageIsDirty = True
            RaisePropertyChanged("MiddleName")
        End Set
    End Property

    Public Property Prefix() As String
        Get
            Return m_ClinicContactPerson.Person.Prefix
        End Get
        Set(value As String)
            m_ClinicContactPerson.Person.Prefix = value
            PageIsDirty = True
            RaisePropertyChanged("Prefix")
        End Set
    End Property

    Public Property Suffix() As String
        Get
            Return m_ClinicContactPerson.Person.Suffix
        End Get
        Set(value As String)
            m_ClinicContactPerson.Person.Suffix = value
            PageIsDirty = True
            RaisePropertyChanged("Suffix")
        End Set
    End Property


    Public Property Title() As String
        Get
            Return m_ClinicContactPerson.Title
        End Get
        Set(value As String)
            ' Set the value, let validation report any errors
            ClearValidationErrors("Title")
            m_ClinicContactPerson.Title = value
            Validate("Title")

            PageIsDirty = True
            RaisePropertyChanged("Title")
        End Set
    End Property

    Public Property EmailAddress() As String
        Get
            Return m_ClinicContactPerson.Person.EmailAddress
        End Get

        Set(value As String)
            'set the value and let validation report any errors
            ClearValidationErrors("EmailAddress")
            m_ClinicContactPerson.Person.EmailAddress = value
            ' Order matters: these two checks refresh IsEmailAddressInValid and
            ' IsTelephoneInValid, which the combined check on the next line then reads.
            Validate("EmailAddress")
            Validate("ContactPersonTelephoneVM")
            ValidateContactPersonTelephoneAndEmail()
            PageIsDirty = True
            RaisePropertyChanged("EmailAddress")
        End Set
    End Property

    Public Property ClinicContactPersonModel As Tormevo.Model.ClinicContactPerson
        Get
            Return m_ClinicContactPerson
        End Get

        Set(ByVal value As Tormevo.Model.ClinicContactPerson)
            m_ClinicContactPerson = value
        End Set
    End Property

    ''' <summary>
    ''' Dirty when this view model, the telephone view model or any single phone entry is dirty;
    ''' clearing the flag cascades down to all of them, while setting it True marks only this level.
    ''' </summary>
    Public Overrides Property PageIsDirty As Boolean
        Get
            Return MyBase.PageIsDirty _
                OrElse ContactPersonTelephoneVM.PageIsDirty _
                OrElse (ContactPersonTelephoneVM.PhoneNumbersVM.Any(Function(x) x.PageIsDirty))
        End Get
        Set(value As Boolean)
            If value = False Then
                ContactPersonTelephoneVM.PageIsDirty = False
                For Each TelephoneVM In ContactPersonTelephoneVM.PhoneNumbersVM
                    TelephoneVM.PageIsDirty = False
                Next
            End If
            MyBase.PageIsDirty = value
        End Set
    End Property

    ''' <summary>
    ''' Flags written by Validate: email empty, no phone entries, and email failing the format
    ''' check; they persist between calls and feed ValidateContactPersonTelephoneAndEmail.
    ''' </summary>
    Public Property IsEmailAddressInValid As Boolean

    Public Property IsTelephoneInValid As Boolean

    Public Property IsEmailAddressFormatInValid As Boolean
#End Region


#Region " Public Methods "
    ''' <summary>
    ''' Clears all errors, then runs each field check that HasBeenValidated reports as not yet run,
    ''' and always finishes with the combined email-or-telephone check so a save cannot skip it.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        ClearAllValidationErrors()

        If Not HasBeenValidated("FirstName") Then
            Validate("FirstName")
        End If
        If Not HasBeenValidated("LastName") Then
            Validate("LastName")
        End If
        If Not HasBeenValidated("Title") Then
            Validate("Title")
        End If

        If Not HasBeenValidated("EmailAddress") Then
            Validate("EmailAddress")
        End If

        If Not HasBeenValidated("ContactPersonTelephoneVM") Then
            Validate("ContactPersonTelephoneVM")
        End If
        ValidateContactPersonTelephoneAndEmail()
    End Sub

    Private Sub OnPhoneCollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        Validate("EmailAddress")
        Validate("ContactPersonTelephoneVM")
        ValidateContactPersonTelephoneAndEmail()
    End Sub


    ''' <summary>
    ''' Adds an error to EmailAddress only when the email is empty and no phones exist; otherwise it
    ''' clears EmailAddress errors unless the email failed its format check, so that error survives.
    ''' Example: an empty email with one phone clears the error, while "abc" with no phones keeps
    ''' only the format error, since a non-empty email is not counted as missing.
    ''' </summary>
    Private Sub ValidateContactPersonTelephoneAndEmail()
        If IsTelephoneInValid And IsEmailAddressInValid Then
            AddValidationError("EmailAddress", StringTable.LocalAgency.ValidationErrorMessages.ContactPersonTelephoneOrEmailRequired, MessageType.Erratum)
        Else
            If Not IsEmailAddressFormatInValid Then
                ClearValidationErrors("EmailAddress")
            End If
        End If
        RaisePropertyChanged("EmailAddress", "ContactPersonTelephoneVM")
    End Sub

    ''' <summary>
    ''' Clears the property's previous errors first so each run replaces rather than adds to them,
    ''' then applies that property's rule; names it does not recognise only get the clear and the
    ''' PropertyChanged notification.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)
        ClearValidationErrors(propertyName)
        If String.Equals(propertyName, "LastName") Then
            If LastName Is Nothing OrElse String.IsNullOrEmpty(LastName) Then
                AddValidationError(propertyName, StringTable.LocalAgency.ValidationErrorMessages.ContactPersonLastName, MessageType.Erratum)
            End If
        ElseIf String.Equals(propertyName, "FirstName") Then
            If FirstName Is Nothing OrElse String.IsNullOrEmpty(FirstName) Then
                AddValidationError(propertyName, StringTable.LocalAgency.ValidationErrorMessages.ContactPersonFirstName, MessageType.Erratum)
            End If
        ElseIf String.Equals(propertyName, "Title") Then
            If Title Is Nothing OrElse String.IsNullOrEmpty(Title) Then
                AddValidationError(propertyName, StringTable.LocalAgency.ValidationErrorMessages.Person.TitleRequired, MessageType.Erratum)
            End If
        ElseIf String.Equals(propertyName, "EmailAddress") Then

            ' Both flags are reset before checking so a value that became valid no longer counts
            ' as missing or malformed.
            IsEmailAddressInValid = False
            IsEmailAddressFormatInValid = False

            ' An empty email adds no error here; it only sets the flag, and whether it is an error
            ' depends on the phone count checked in ValidateContactPersonTelephoneAndEmail.
            If String.IsNullOrEmpty(EmailAddress) Then
                IsEmailAddressInValid = True
            Else
                ' Only the trimmed copy goes to the format check; the stored address keeps any
                ' surrounding spaces.
                Dim trimmedEmailAddress As String = EmailAddress.Trim

                If Not US.ValidateEmail(trimmedEmailAddress) Then

                    AddValidationError("EmailAddress", StringTable.LocalAgency.ValidationErrorMessages.Email.InvalidFormat, MessageType.Erratum)
                    IsEmailAddressFormatInValid = True
                End If
            End If

        ElseIf String.Equals(propertyName, "ContactPersonTelephoneVM") Then
            IsTelephoneInValid = False
            ' Zero phone entries marks the telephone side as missing; the entries' contents are
            ' not examined here.
            If (m_ContactPersonTelephoneVM.PhoneNumbersVM.Count = 0) Then
                IsTelephoneInValid = True
            End If
        End If
        RaisePropertyChanged(propertyName)
    End Sub

    ''' <summary>
    ''' Appends the telephone view model's errors to this view model's own, so a caller reading
    ''' ValidationErrors sees phone problems too.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors As IEnumerable(Of System.Tuple(Of String, MessageType))
        Get
            Dim v As IEnumerable(Of Tuple(Of String, MessageType)) = MyBase.ValidationErrors
            Return v.Concat(ContactPersonTelephoneVM.ValidationErrors)
        End Get

    End Property


    ''' <summary>
    ''' Sets the model's PrimaryTelephone to the Phone of the first entry flagged IsPrimary, in
    ''' collection order, or to the type's default when none is flagged.
    ''' </summary>
    Public Sub GetPrimaryTelephone()
        Me.ClinicContactPersonModel.PrimaryTelephone = (From x In ContactPersonTelephoneVM.PhoneNumbersVM
                                                        Where x.IsPrimary
                                                        Select x.Phone).FirstOrDefault()
    End Sub

#End Region

End Class

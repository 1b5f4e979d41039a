' Wraps a Person model so a form can edit a contact person's name and email address, with every
' property reading and writing that one model instance. The setters mark the page dirty and raise
' change notifications. The first name, last name and email setters also run Validate after
' storing the value, so errors track each edit. CheckPreSaveValidation runs before a save and
' validates any of those three fields not yet checked. The two email flags record the outcome of
' the last email check.
Imports Tormevo.Clinic.Model
Imports Tormevo.Framework
Imports Tormevo.Framework.Formatting
Imports Tormevo.Model

Public Class OrganizationContactPersonVM
    Inherits ViewModelBase

#Region "Class Variables"
    ''' <summary>
    ''' Both constructors set this field, so the property getters never read it while it is Nothing.
    ''' </summary>
    Private m_ContactPersonModel As Tormevo.Model.Person
#End Region

#Region "Properties"

    Public Property ID() As Integer
        Get
            Return m_ContactPersonModel.ID
        End Get
        Set(ByVal value As Integer)
            m_ContactPersonModel.ID = value
        End Set
    End Property

    ''' <summary>
    ''' Joins the two names with one space, so "Ann" and "Lee" give "Ann Lee". An empty last name
    ''' leaves a trailing space, as in "Ann ".
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return Me.FirstName + " " + Me.LastName
        End Get
    End Property

    Public Property FirstName() As String
        Get
            Return m_ContactPersonModel.FirstName
        End Get
        Set(ByVal value As String)
            m_ContactPersonModel.FirstName = value
            ClearValidationErrors("FirstName")
            Validate("FirstName")
            Me.PageIsDirty = True
            Me.RaisePropertyChanged("FirstName")
        End Set
    End Property
    Public Property LastName() As String
        Get
            Return m_ContactPersonModel.LastName
        End Get
        Set(ByVal value As String)
            ClearValidationErrors("LastName")
            m_ContactPersonModel.LastName = value
            ' Validation runs after the model holds the new value, so the check sees the edit. The
            ' page is marked dirty and the change is announced even when the value fails.
            Validate("LastName")
            Me.PageIsDirty = True
            Me.RaisePropertyChanged("LastName")
        End Set
    End Property
    ''' <summary>
    ''' The middle name, prefix and suffix setters skip validation, because Validate has no rule for
    ''' these fields.
    ''' </summary>
    Public Property MiddleName() As String
        Get
            Return m_ContactPersonModel.MiddleName
        End Get
        Set(ByVal value As String)
            m_ContactPersonModel.MiddleName = value
            Me.PageIsDirty = True
            Me.RaisePropertyChanged("MiddleName")
        End Set
    End Property
    Public Property Prefix() As String
        Get
            Return m_ContactPersonModel.Prefix
        End Get
        Set(ByVal value As String)
            m_ContactPersonModel.Prefix = value
            Me.PageIsDirty = True
            Me.RaisePropertyChanged("Prefix")
        End Set
    End Property
    Public Property Suffix() As String
        Get
            Return m_ContactPersonModel.Suffix
        End Get
        Set(ByVal value As String)
            m_ContactPersonModel.Suffix = value
            Me.PageIsDirty = True
            Me.RaisePropertyChanged("Suffix")
        End Set
    End Property
    Public Property EmailAddress() As String
        Get
            Return m_ContactPersonModel.EmailAddress
        End Get
        Set(ByVal value As String)
            ClearValidationErrors("EmailAddress")
            m_ContactPersonModel.EmailAddress = value
            Validate("EmailAddress")
            Me.PageIsDirty = True
            Me.RaisePropertyChanged("EmailAddress")
        End Set
    End Property
    ''' <summary>
    ''' Returns the wrapped instance itself, so the returned model already holds every edit made
    ''' through this view model.
    ''' </summary>
    Public ReadOnly Property ContactPersonModel() As Tormevo.Model.Person
        Get
            Return Me.m_ContactPersonModel
        End Get
    End Property
#End Region

#Region "Constructors"

    Public Sub New()
        m_ContactPersonModel = New Tormevo.Model.Person()
    End Sub

    ''' <summary>
    ''' A Nothing argument is replaced with a new, empty Person rather than stored.
    ''' </summary>
    Public Sub New(ByVal ContactPerson As Tormevo.Model.Person)
        If Not ContactPerson Is Nothing Then
            m_ContactPersonModel = ContactPerson
        Else
            m_ContactPersonModel = New Tormevo.Model.Person()
        End If
    End Sub

#End Region
#Region "ViewModelBase Overrides"

    ''' <summary>
    ''' Validates only the fields that HasBeenValidated reports as unchecked, so a form the user
    ''' never touched still gets its required-field errors before saving.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        If Not Me.HasBeenValidated("FirstName") Then
            Me.Validate("FirstName")
        End If
        If Not Me.HasBeenValidated("LastName") Then
            Me.Validate("LastName")
        End If
        If Not Me.HasBeenValidated("EmailAddress") Then
            Me.Validate("EmailAddress")
        End If
    End Sub

    ''' <summary>
    ''' Clears the field's old errors first, so each call reflects only the current value. Property
    ''' names without a rule only get the notification at the end.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)
        ClearValidationErrors(propertyName)

        If String.Equals(propertyName, "LastName") Then
            If Me.LastName Is Nothing OrElse String.IsNullOrEmpty(Me.LastName) Then
                AddValidationError(propertyName, StringTable.LocalAgency.ValidationErrorMessages.ContactPersonLastName, MessageType.Erratum)
            End If

        ElseIf String.Equals(propertyName, "FirstName") Then
            If Me.FirstName Is Nothing OrElse String.IsNullOrEmpty(Me.FirstName) Then
                AddValidationError(propertyName, StringTable.LocalAgency.ValidationErrorMessages.ContactPersonFirstName, MessageType.Erratum)
            End If
        ElseIf String.Equals(propertyName, "EmailAddress") Then
            ' Both flags are reset on each check, so a corrected address clears the earlier state.
            IsEmailAddressInValid = False
            IsEmailAddressFormatInValid = False

            ' An empty address only sets IsEmailAddressInValid and adds no validation error. A
            ' non-empty address is trimmed before the format check.
            If String.IsNullOrEmpty(Me.EmailAddress) Then

                IsEmailAddressInValid = True

            Else
                If Not US.ValidateEmail(Me.EmailAddress.Trim()) Then
                    AddValidationError("EmailAddress", StringTable.LocalAgency.ValidationErrorMessages.Email.InvalidFormat, MessageType.Erratum)
                    IsEmailAddressFormatInValid = True
                End If
            End If
        End If
        ' Re-raises the change for the field, so bindings re-read its error state after
        ' validation.
        Me.RaisePropertyChanged(propertyName)
    End Sub
#End Region
    ''' <summary>
    ''' Set only by the email branch of Validate.
    ''' </summary>
    Public Property IsEmailAddressInValid As Boolean
    Public Property IsEmailAddressFormatInValid As Boolean

End Class

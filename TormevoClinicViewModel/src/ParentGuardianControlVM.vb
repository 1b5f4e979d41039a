' Wraps one parent, guardian, caretaker or participant model for data entry, with each data setter
' trimming or normalising input, writing through to the model, marking the page dirty when the
' value really changes, and raising PGDataChanged plus PropertyChanged. The lookup properties
' (identity document, marital status, education level) keep a cached wrapper in step with the
' model object it holds. Validate holds the per-field rules and runs only while IsValidationActive
' is set; name, birth date, SSN and identity document setters call it after storing the new value.
' CheckPreSaveValidation re-assigns any of those five fields not yet validated so their setters
' run the same rules before saving. Error messages are prefixed with the caretaker type chosen in
' the constructor.
Imports System.Text.RegularExpressions
Imports Tormevo.Framework
Imports Tormevo.Framework.Formatting
Imports Tormevo.Logging
Imports Tormevo.Model

Public Class ParentGuardianControlVM
    Inherits ViewModelBase

    ''' <summary>
    ''' Set once in the constructor and read only there, to build m_PGCTypeErrorText.
    ''' </summary>
    Private m_PGCType As ParentGuardianCareTakerType
    ''' <summary>
    ''' Passed into the Constructor PGCtype
    ''' I'm using it as a prefix PG1: or Participant: for the reason that 
    ''' a) the method where its used might be reuse for both 
    ''' b) Only one copy of the text need to be changed
    ''' </summary>
    Private m_PGCTypeErrorText As String

    ''' <summary>
    ''' Model behind every data property; the constructor substitutes a new instance for Nothing, so
    ''' getters can dereference it without a check.
    ''' </summary>
    Private m_ParentGuardian As ParentGuardianCareTaker

    ''' <summary>
    ''' Cached lookup wrappers; the getters build them lazily from the model, and the setters
    ''' replace them and copy the wrapped model object back onto m_ParentGuardian.
    ''' </summary>
    Private m_IdentityDocument As Lookup.IdentityDocument
    Private m_MaritalStatus As Lookup.MaritalStatus
    Private m_EducationLevel As Lookup.EducationLevel

    Private m_IsParentalVisible As Boolean
    ''' <summary>
    ''' Gates both Validate and CheckPreSaveValidation; starts True, so validation runs from
    ''' construction onward.
    ''' </summary>
    Private m_IsValidationActive As Boolean = True
    ''' <summary>
    ''' The five names Validate has rules for; when validation is switched off, PropertyChanged is
    ''' raised for each so bound views drop their error display.
    ''' </summary>
    Private ReadOnly m_PropertiesToValidate As String() = New String() {"FirstName", "LastName", "DateOfBirth", "SSN", "IdentityDocument"}

    Private m_IsNameVisible As Boolean = True
    Private m_GiveFocusToPG1LastName As Boolean
    Private m_IsIdentityProofMandatory As Boolean
    Private m_IsParticipantEverCertified As Boolean = False
    Private m_HasDefaultControlFocus As Boolean = False

    Private m_CanCollectProofDetails As Boolean = True

    ''' <summary>
    ''' Raised by every data setter after the model has been updated, carrying the property name, so
    ''' a listener reading the model sees the new value.
    ''' </summary>
    Public Event PGDataChanged(ByVal DataFieldName As String)

    'TO keep track where changes are modified
    Private m_IsEBAModified As Boolean
    ''' <summary>
    ''' Set to True only by the FirstName, MiddleName, LastName and DateOfBirth setters when their
    ''' value changes; nothing in this class sets it back to False.
    ''' </summary>
    Public Property IsEBAModified As Boolean
        Get
            Return m_IsEBAModified
        End Get
        Private Set(ByVal value As Boolean)
            m_IsEBAModified = value
        End Set
    End Property

    Public ReadOnly Property ParentGuardian As ParentGuardianCareTaker
        Get
            Return m_ParentGuardian
        End Get
    End Property

    ''' <summary>
    ''' The setter normalises first: " Ann " becomes "Ann", and "   " or "" becomes Nothing, so
    ''' blank input is stored as Nothing.
    ''' </summary>
    Public Property FirstName As String
        Get
            Return m_ParentGuardian.FirstName
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            ' VB string inequality treats Nothing and "" as equal, so replacing a stored "" with
            ' Nothing (from blank input) does not mark the page dirty.
            If m_ParentGuardian.FirstName <> value Then
                PageIsDirty = True
                IsEBAModified = True
            End If
            ' The model must be updated before Validate, which reads m_ParentGuardian rather than
            ' the incoming value.
            m_ParentGuardian.FirstName = value

            Validate("FirstName")
            RaiseEvent PGDataChanged("FirstName")
            RaisePropertyChanged("FirstName")
        End Set
    End Property

    Public Property MiddleName As String
        Get
            Return m_ParentGuardian.MiddleName
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If

            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            ' Same normalisation and change test as FirstName, but no validation runs for the
            ' middle name.
            If m_ParentGuardian.MiddleName <> value Then
                PageIsDirty = True
                IsEBAModified = True
            End If
            m_ParentGuardian.MiddleName = value
            RaiseEvent PGDataChanged("MiddleName")
            RaisePropertyChanged("MiddleName")
        End Set
    End Property

    Public Property LastName As String
        Get
            Return m_ParentGuardian.LastName
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            If m_ParentGuardian.LastName <> value Then
                PageIsDirty = True
                IsEBAModified = True
            End If
            m_ParentGuardian.LastName = value
            Validate("LastName")
            RaiseEvent PGDataChanged("LastName")
            RaisePropertyChanged("LastName")
        End Set
    End Property

    ''' <summary>
    ''' Suffix, AliasName and MaidenName mark only PageIsDirty, not IsEBAModified, and are not
    ''' validated.
    ''' </summary>
    Public Property Suffix As String
        Get
            Return m_ParentGuardian.Suffix
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            If m_ParentGuardian.Suffix <> value Then
                PageIsDirty = True
            End If
            m_ParentGuardian.Suffix = value
            RaiseEvent PGDataChanged("Suffix")
            RaisePropertyChanged("Suffix")
        End Set
    End Property

    Public Property AliasName As String
        Get
            Return m_ParentGuardian.AliasName
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            If m_ParentGuardian.AliasName <> value Then
                PageIsDirty = True
            End If
            m_ParentGuardian.AliasName = value
            RaiseEvent PGDataChanged("AliasName")
            RaisePropertyChanged("AliasName")
        End Set
    End Property

    Public Property MaidenName As String
        Get
            Return m_ParentGuardian.MaidenName
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            If m_ParentGuardian.MaidenName <> value Then
                PageIsDirty = True
            End If
            m_ParentGuardian.MaidenName = value
            RaiseEvent PGDataChanged("MaidenName")
            RaisePropertyChanged("MaidenName")
        End Set
    End Property

    Public Property IsParticipantEverCertified As Boolean
        Get
            Return m_IsParticipantEverCertified
        End Get
        Set(value As Boolean)
            m_IsParticipantEverCertified = value
        End Set
    End Property

    ''' <summary>
    ''' Dirty when both values exist and differ, or when exactly one side has a value; Nothing
    ''' replaced by Nothing leaves the flags untouched.
    ''' </summary>
    Public Property DateOfBirth As Date?
        Get
            Return m_ParentGuardian.DateOfBirth
        End Get
        Set(value As Date?)
            If (m_ParentGuardian.DateOfBirth.HasValue AndAlso value.HasValue) AndAlso Not DateTime.Equals(m_ParentGuardian.DateOfBirth.Value, value.Value) Then
                PageIsDirty = True
                IsEBAModified = True
            ElseIf Not m_ParentGuardian.DateOfBirth.HasValue AndAlso value.HasValue OrElse (m_ParentGuardian.DateOfBirth.HasValue AndAlso Not value.HasValue) Then
                PageIsDirty = True
                IsEBAModified = True
            End If
            m_ParentGuardian.DateOfBirth = value
            Validate("DateOfBirth")
            RaiseEvent PGDataChanged("DateOfBirth")
            RaisePropertyChanged("DateOfBirth")
        End Set
    End Property

    ''' <summary>
    ''' SSN changes mark PageIsDirty but not IsEBAModified; after trimming, the stored value is
    ''' checked by Validate("SSN").
    ''' </summary>
    Public Property SSN As String
        Get
            Return m_ParentGuardian.SSN
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If m_ParentGuardian.SSN <> value Then
                PageIsDirty = True
            End If
            m_ParentGuardian.SSN = value
            Validate("SSN")
            RaiseEvent PGDataChanged("SSN")
            RaisePropertyChanged("SSN")
        End Set
    End Property

    ''' <summary>
    ''' Read straight from the current SystemConfiguration on every get, so it reflects
    ''' configuration at the time of binding.
    ''' </summary>
    Public ReadOnly Property IsSSNVisible As Boolean
        Get
            Return SystemConfiguration.Current.IsSSNVisible
        End Get
    End Property

    Public Property IdentityDocument As Lookup.IdentityDocument
        Get
            ' A wrapper is built from the model only when the model carries an IdentityDocumentID,
            ' and only once; later gets return the cached wrapper.
            If (m_IdentityDocument Is Nothing AndAlso m_ParentGuardian.IdentityDocumentID.HasValue) Then
                m_IdentityDocument = New Lookup.IdentityDocument(m_ParentGuardian.IdentityDocument)
            End If
            Return m_IdentityDocument
        End Get
        Set(value As Lookup.IdentityDocument)
            ' A value whose ID is 0 or negative is treated like Nothing and clears the selection,
            ' marking dirty only when a positive-ID document was previously chosen.
            If value IsNot Nothing AndAlso value.ID > 0 Then
                If (m_IdentityDocument IsNot Nothing) Then
                    If Not (m_IdentityDocument.ID = value.ID) Then
                        PageIsDirty = True
                    End If
                Else
                    PageIsDirty = True
                End If
                m_IdentityDocument = value
            Else
                If m_IdentityDocument IsNot Nothing AndAlso m_IdentityDocument.ID > 0 Then
                    PageIsDirty = True
                End If
                m_IdentityDocument = Nothing
            End If

            ' Keeps the model in step with the wrapper: clearing the wrapper also clears the
            ' model's document.
            m_ParentGuardian.IdentityDocument = If(m_IdentityDocument Is Nothing, Nothing, m_IdentityDocument.IdentityDocumentModel)
            Validate("IdentityDocument")
            RaiseEvent PGDataChanged("IdentityDocument")
            RaisePropertyChanged("IdentityDocument")
        End Set
    End Property

    ''' <summary>
    ''' True when configuration does not allow pending identity proof; it also feeds the
    ''' constructor's default for m_IsIdentityProofMandatory.
    ''' </summary>
    Public ReadOnly Property IsPendingIdentityProofNotAllowed As Boolean
        Get
            Return Not SystemConfiguration.Current.PendingIdentityProof
        End Get
    End Property

    Public Property IsIdentityProofMandatory As Boolean
        Get
            ' The stored flag applies only to participants: with IsParticipant False or Nothing
            ' the getter returns False, so Validate never demands a document for them.
            Return (m_IsIdentityProofMandatory AndAlso (IsParticipant.HasValue AndAlso IsParticipant.Value = True))
        End Get
        Set(value As Boolean)
            m_IsIdentityProofMandatory = value
        End Set
    End Property

    Public Property MaritalStatus As Lookup.MaritalStatus
        Get
            ' Unlike IdentityDocument, the cached wrapper is built whenever the model has a
            ' marital status object; no ID test is involved.
            If (m_MaritalStatus Is Nothing) AndAlso (m_ParentGuardian.MaritalStatus IsNot Nothing) Then
                m_MaritalStatus = New Lookup.MaritalStatus(m_ParentGuardian.MaritalStatus)
            End If
            Return m_MaritalStatus
        End Get
        Set(value As Lookup.MaritalStatus)
            ' Any non-Nothing value counts, even one with ID 0; dirty is set when the ID changes,
            ' when one is first chosen, or when an existing one is cleared.
            If value IsNot Nothing Then
                If (m_MaritalStatus IsNot Nothing) Then
                    If Not (m_MaritalStatus.ID = value.ID) Then
                        PageIsDirty = True
                    End If
                Else
                    PageIsDirty = True
                End If
            Else
                If (m_MaritalStatus IsNot Nothing) Then
                    PageIsDirty = True
                End If
            End If
            m_MaritalStatus = value
            m_ParentGuardian.MaritalStatus = If(m_MaritalStatus Is Nothing, Nothing, m_MaritalStatus.MaritalStatusModel)
            RaiseEvent PGDataChanged("MaritalStatus")
            RaisePropertyChanged("MaritalStatus")
        End Set
    End Property

    Public Property EducationLevel As Lookup.EducationLevel
        Get
            If (m_EducationLevel Is Nothing) AndAlso (m_ParentGuardian.EducationLevel IsNot Nothing) Then
                m_EducationLevel = New Lookup.EducationLevel(m_ParentGuardian.EducationLevel)
            End If
            Return m_EducationLevel
        End Get
        Set(value As Lookup.EducationLevel)
            ' Same change-detection rules as MaritalStatus, applied to the education level wrapper
            ' and its model.
            If value IsNot Nothing Then
                If (m_EducationLevel IsNot Nothing) Then
                    If Not (m_EducationLevel.ID = value.ID) Then
                        PageIsDirty = True
                    End If
                Else
                    PageIsDirty = True
                End If
            Else
                If (m_EducationLevel IsNot Nothing) Then
                    PageIsDirty = True
                End If
            End If
            m_EducationLevel = value
            m_ParentGuardian.EducationLevel = If(m_EducationLevel Is Nothing, Nothing, m_EducationLevel.EducationLevelModel)
            RaiseEvent PGDataChanged("EducationLevel")
            RaisePropertyChanged("EducationLevel")
        End Set
    End Property

    Public Property IsParentalVisible As Boolean
        Get
            Return m_IsParentalVisible
        End Get
        Set(value As Boolean)
            m_IsParentalVisible = value
        End Set
    End Property

    Public Property IsParticipant As Boolean?
        Get
            Return m_ParentGuardian.IsParticipant
        End Get
        Set(value As Boolean?)
            ' Nullable.Equals treats Nothing and Nothing as equal, so only a real change between
            ' True, False and Nothing marks the page dirty.
            If Not Nullable.Equals(m_ParentGuardian.IsParticipant, value) Then
                PageIsDirty = True
            End If

            ' Not on a Nothing Boolean? yields Nothing, which If treats as False, so the errors
            ' are cleared only when value is explicitly False.
            If Not value Then
                ClearValidationErrors("DateOfBirth")
                ClearValidationErrors("IdentityDocument")
            End If

            m_ParentGuardian.IsParticipant = value
            ' IsIdentityProofMandatory and IsDateofBirthRequired are refreshed too, because the
            ' first reads IsParticipant and both affect what the view shows as required.
            RaisePropertyChanged("IsParticipant", "IsIdentityProofMandatory", "IsDateofBirthRequired")
        End Set
    End Property

    ''' <summary>
    ''' Returns the validation switch itself, so a missing birth date counts as an error exactly
    ''' while validation is active.
    ''' </summary>
    Public ReadOnly Property IsDateofBirthRequired As Boolean
        Get
            Return m_IsValidationActive
        End Get

    End Property

    Public Property IsValidationActive As Boolean
        Get
            Return m_IsValidationActive
        End Get
        Set(value As Boolean)
            m_IsValidationActive = value
            RaisePropertyChanged("IsValidationActive", "IsDateofBirthRequired")
            ' Turning validation off discards all current errors at once; turning it back on does
            ' not re-run any rules until the next setter call or CheckPreSaveValidation.
            If Not m_IsValidationActive Then
                ClearAllValidationErrors()
                RaisePropertyChanged(m_PropertiesToValidate)
            End If
        End Set
    End Property

    Public Property IsNameVisible As Boolean
        Get
            Return m_IsNameVisible
        End Get
        Set(value As Boolean)
            m_IsNameVisible = value
            RaisePropertyChanged("IsNameVisible")
        End Set
    End Property

    Public Property HasDefaultControlFocus As Boolean
        Get
            Return m_HasDefaultControlFocus
        End Get
        Set(value As Boolean)
            m_HasDefaultControlFocus = value
            RaisePropertyChanged("HasDefaultControlFocus")
        End Set
    End Property

    Public Property CanCollectProofDetails As Boolean
        Get
            Return m_CanCollectProofDetails
        End Get
        Set(value As Boolean)
            m_CanCollectProofDetails = value
            RaisePropertyChanged("CanCollectProofDetails")
        End Set
    End Property

    ''' <summary>
    ''' Passes the list from ConfigurationVM through unchanged for binding in the identity document
    ''' picker.
    ''' </summary>
    Public ReadOnly Property AdultIdentityDocuments As IList(Of Lookup.IdentityDocument)
        Get
            Return ConfigurationVM.AdultIdentityDocuments
        End Get
    End Property

    Public Sub New()
        ' The parameterless form gives an empty model, no type prefix on errors, and parental
        ' details visible.
        Me.New(New ParentGuardianCareTaker, ParentGuardianCareTakerType.Unknown, True)
    End Sub

    Public Sub New(parentGuardian As ParentGuardianCareTaker, Optional PGCType As ParentGuardianCareTakerType = ParentGuardianCareTakerType.Unknown, Optional isParentalVisible As Boolean = True)

        If (parentGuardian Is Nothing) Then
            m_ParentGuardian = New ParentGuardianCareTaker
        Else
            m_ParentGuardian = parentGuardian
        End If
        m_IsParentalVisible = isParentalVisible
        m_PGCType = PGCType
        ' The Unknown type produces an empty prefix; any other type produces its enum name plus ":
        ' ", so PG1 gives messages starting "PG1: ".
        m_PGCTypeErrorText = If(m_PGCType = ParentGuardianCareTakerType.Unknown, String.Empty, m_PGCType.ToString & ": ")

        ' Proof is mandatory when pending proof is not allowed; otherwise it is mandatory only if
        ' some configured identity document is flagged IsNoProof True, meaning a no-proof choice
        ' exists to pick.
        m_IsIdentityProofMandatory = If(Me.IsPendingIdentityProofNotAllowed, True, (Configuration.Current.IdentityDocuments.Any(Function(_ID) _ID.IsNoProof.HasValue AndAlso _ID.IsNoProof.Value)))

    End Sub

    ''' <summary>
    ''' Does nothing at all while validation is inactive; otherwise it replaces this property's
    ''' errors with the result of its rules and raises PropertyChanged so the view re-reads the
    ''' error state.
    ''' </summary>
    Public Sub Validate(propertyName As String)
        If IsValidationActive Then
            ' Clearing first stops repeated calls from piling up duplicate messages for the same
            ' field.
            ClearValidationErrors(propertyName)
            Select Case propertyName
                Case "LastName"
                    If String.IsNullOrEmpty(m_ParentGuardian.LastName) Then
                        AddValidationError(propertyName, Me.m_PGCTypeErrorText & StringTable.Participant.ValidationErrorMessages.LastName.Required, MessageType.Erratum)
                    Else


                        ' AndAlso binds tighter than OrElse, so the length rule runs when
                        ' IsParticipant is Nothing, or when it is True and EditWoman.BypassCnds()
                        ' returns False.
                        If Me.IsParticipant Is Nothing OrElse Me.IsParticipant = True AndAlso Not EditWoman.BypassCnds() Then
                            Dim stringToMatch As String
                            ' Only ASCII letters count toward the limit: "O'Brien-Smith" is
                            ' reduced to "OBrienSmith", 11 letters, well under 40.
                            stringToMatch = Regex.Replace(m_ParentGuardian.LastName, "[^A-Za-z]", "")
                            If Not String.IsNullOrEmpty(stringToMatch) AndAlso stringToMatch.Length > 40 Then
                                AddValidationError(propertyName, Me.m_PGCTypeErrorText & StringTable.Participant.ValidationErrorMessages.LastName.ExceedsMaxLength, MessageType.Erratum)
                            End If
                        End If


                    End If
                Case "FirstName"
                    If String.IsNullOrEmpty(m_ParentGuardian.FirstName) Then
                        AddValidationError(propertyName, Me.m_PGCTypeErrorText & StringTable.Participant.ValidationErrorMessages.FirstName.Required, MessageType.Erratum)
                    Else

                        If Me.IsParticipant Is Nothing OrElse Me.IsParticipant = True AndAlso Not EditWoman.BypassCnds() Then
                            Dim stringToMatch As String
                            stringToMatch = Regex.Replace(m_ParentGuardian.FirstName, "[^A-Za-z]", "")
                            ' The first name limit is 12 letters: "Mary-Elizabeth" reduces to
                            ' "MaryElizabeth", 13 letters, and gets the ExceedsMaxLength error.
                            If Not String.IsNullOrEmpty(stringToMatch) AndAlso stringToMatch.Length > 12 Then
                                AddValidationError(propertyName, Me.m_PGCTypeErrorText & StringTable.Participant.ValidationErrorMessages.FirstName.ExceedsMaxLength, MessageType.Erratum)
                            End If
                        End If

                    End If
                Case "DateOfBirth"
                    If (m_ParentGuardian.DateOfBirth.HasValue) Then
                        ' A future date adds only this error; the participant and general date
                        ' checks in the Else branch run only for dates up to today.
                        If TormevoDate.Today.Date < m_ParentGuardian.DateOfBirth.Value Then
                            AddValidationError(propertyName, Me.m_PGCTypeErrorText & StringTable.Participant.ValidationErrorMessages.DateOfBirth.NotValidWithTodayDate, MessageType.Erratum)
                        Else
                            Dim validateDOB = String.Empty
                            ' Runs only when IsParticipant is True; Nothing is treated as False
                            ' here, unlike the name rules above.
                            If Me.IsParticipant Then
                                validateDOB = Validations.WomanDateOfBirth(New Date?(m_ParentGuardian.DateOfBirth.Value))
                                If Not String.IsNullOrEmpty(validateDOB) Then
                                    AddValidationError(propertyName, Me.m_PGCTypeErrorText & validateDOB, MessageType.Erratum)
                                End If
                            End If
                            ' Reset before the general check so a message left from the
                            ' participant check is not reused; both checks can add errors for one
                            ' date.
                            validateDOB = String.Empty
                            If Not Validations.ValidateDate(m_ParentGuardian.DateOfBirth.Value, validateDOB) Then
                                AddValidationError(propertyName, Me.m_PGCTypeErrorText & validateDOB, MessageType.Erratum)
                            End If
                        End If
                    ElseIf Me.IsDateofBirthRequired Then
                        AddValidationError(propertyName, Me.m_PGCTypeErrorText & StringTable.Participant.ValidationErrorMessages.DateOfBirth.Required, MessageType.Erratum)
                    End If
                Case "SSN"
                    Dim IsNotComplete As Boolean
                    ' When the check fails, the incomplete flag it reports picks the message:
                    ' InvalidFormat for an incomplete number, Invalid otherwise.
                    If Not US.ValidateSSN(m_ParentGuardian.SSN, IsNotComplete) Then
                        If IsNotComplete Then
                            AddValidationError(propertyName, Me.m_PGCTypeErrorText & StringTable.ValidationErrorMessages.SSN.InvalidFormat, MessageType.Erratum)
                        Else
                            AddValidationError(propertyName, Me.m_PGCTypeErrorText & StringTable.ValidationErrorMessages.SSN.Invalid, MessageType.Erratum)
                        End If
                    End If

                Case "IdentityDocument"
                    ' Checks the model's document rather than the wrapper, so a document cleared
                    ' through the setter triggers the prefixed Required message.
                    If Me.IsIdentityProofMandatory AndAlso m_ParentGuardian.IdentityDocument Is Nothing Then
                        AddValidationError(propertyName, Me.m_PGCTypeErrorText & StringTable.Participant.ValidationErrorMessages.ProofOfIdentification.Required, MessageType.Erratum)
                    ElseIf Me.IsIdentityProofMandatory Then
                        If m_ParentGuardian.IdentityDocument Is Nothing Then
                            AddValidationError("IdentityDocument", StringTable.Participant.ValidationErrorMessages.ProofOfIdentification.Required, MessageType.Erratum)
                        ElseIf Me.IsPendingIdentityProofNotAllowed AndAlso m_ParentGuardian.IdentityDocument IsNot Nothing AndAlso m_ParentGuardian.IdentityDocument.IsNoProof IsNot Nothing AndAlso m_ParentGuardian.IdentityDocument.IsNoProof = True Then
                            AddValidationError("IdentityDocument", StringTable.Participant.ValidationErrorMessages.ProofOfIdentification.Invalid, MessageType.Erratum)
                        End If
                    End If
                Case Else
            End Select
            ' Raised for every property name passed in, including names with no rule, since errors
            ' were cleared for them above.
            RaisePropertyChanged(propertyName)
        End If
    End Sub

#Region "Pre Save Validation"

    ''' <summary>
    ''' Forces the rules to run for any of the five checked fields not yet validated, so a field the
    ''' user never touched still shows Required before saving.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        If IsValidationActive Then
            If Not HasBeenValidated("LastName") Then
                ' Re-assigning the stored value runs the setter, which trims it again, calls
                ' Validate and raises PGDataChanged and PropertyChanged.
                Me.LastName = m_ParentGuardian.LastName
            End If
            If Not HasBeenValidated("FirstName") Then
                Me.FirstName = m_ParentGuardian.FirstName
            End If
            If Not HasBeenValidated("DateOfBirth") Then
                Me.DateOfBirth = m_ParentGuardian.DateOfBirth
            End If
            If Not HasBeenValidated("SSN") Then
                SSN = m_ParentGuardian.SSN
            End If
            If Not HasBeenValidated("IdentityDocument") Then
                ' A fresh wrapper is built from the model's document; when its ID matches the
                ' cached wrapper's, the setter does not mark the page dirty.
                Me.IdentityDocument = New Lookup.IdentityDocument(m_ParentGuardian.IdentityDocument)
            End If
        End If
    End Sub

#End Region

End Class

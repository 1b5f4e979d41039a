''' <summary>
''' The questions and answers of a family assessment contact: smoking around the family, household
''' food storage and preparation, household food insecurity; answered on the page or imported from
''' the telehealth portal, checked and saved for the family.
''' </summary>
Public Class FamilyAssessmentContactContent
    Inherits ViewModelBase

    ''' <summary>Raised after the contact was saved.</summary>
    Public Event OnFamilyAssessmentContactSave(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>Raised after a check: whether the error summary is to be shown.</summary>
    Public Event OnValidation(ByVal ShowErrorSummary As Boolean)

    ''' <summary>
    ''' The contact every answer property reads and writes directly; the page host built it and
    ''' passes the same instance, so edits made here show wherever that instance is used.
    ''' </summary>
    Private ReadOnly m_Contact As Model.FamilyAssessmentContact
    ''' <summary>
    ''' Receives this contact as its latest assessment after a successful save; Save skips that step
    ''' when it is Nothing.
    ''' </summary>
    Private ReadOnly m_Family As Model.Family

    ''' <summary>
    ''' A family already set on the contact is kept, even if it differs from Family; only an unset
    ''' one is filled in.
    ''' </summary>
    Public Sub New(ByVal Contact As Model.FamilyAssessmentContact, ByVal Family As Model.Family)
        m_Contact = Contact
        m_Family = Family
        If m_Contact.Family Is Nothing Then m_Contact.Family = Family
    End Sub

    Public ReadOnly Property FamilyAssessmentContact As Model.FamilyAssessmentContact
        Get
            Return m_Contact
        End Get
    End Property

    ''' <summary>
    ''' Each question text is shown on the page and is also the key ImportTelehealthData matches
    ''' portal questions against, so changing the string table text changes which portal answers are
    ''' imported.
    ''' </summary>
    Public ReadOnly Property SmokingQuestion As String
        Get
            Return StringTable.FamilyAssessmentContactContent.QuestionText.Smoking
        End Get
    End Property

    Public ReadOnly Property HouseholdQuestion As String
        Get
            Return StringTable.FamilyAssessmentContactContent.QuestionText.Household
        End Get
    End Property

    Public ReadOnly Property InsecurityQuestion As String
        Get
            Return StringTable.FamilyAssessmentContactContent.QuestionText.Insecurity
        End Get
    End Property

    Public Property HasSmokerInHouse As Boolean?
        Get
            Return m_Contact.HasSmokerInHouse
        End Get
        Set(value As Boolean?)
            ' Setting the value already held, including Nothing over Nothing, returns early, so an
            ' import that repeats an answer leaves the page clean and its errors untouched.
            If Nullable.Equals(m_Contact.HasSmokerInHouse, value) Then Return
            m_Contact.HasSmokerInHouse = value
            PageIsDirty = True
            ' Any new value clears this answer's error, even Nothing; the error comes back only on
            ' the next Validate.
            ClearValidationErrors("HasSmokerInHouse")
            RaisePropertyChanged("HasSmokerInHouse")
        End Set
    End Property

    Public Property HasAdequateHouseholdFoodStorageAndPreparation As Boolean?
        Get
            Return m_Contact.HasAdequateHouseholdFoodStorageAndPreparation
        End Get
        Set(value As Boolean?)
            If Nullable.Equals(m_Contact.HasAdequateHouseholdFoodStorageAndPreparation, value) Then Return
            m_Contact.HasAdequateHouseholdFoodStorageAndPreparation = value
            PageIsDirty = True
            ClearValidationErrors("HasAdequateHouseholdFoodStorageAndPreparation")
            RaisePropertyChanged("HasAdequateHouseholdFoodStorageAndPreparation")
        End Set
    End Property

    Public Property HasHouseholdFoodInsecurity As Boolean?
        Get
            Return m_Contact.HasHouseholdFoodInsecurity
        End Get
        Set(value As Boolean?)
            If Nullable.Equals(m_Contact.HasHouseholdFoodInsecurity, value) Then Return
            m_Contact.HasHouseholdFoodInsecurity = value
            PageIsDirty = True
            ClearValidationErrors("HasHouseholdFoodInsecurity")
            RaisePropertyChanged("HasHouseholdFoodInsecurity")
        End Set
    End Property

    ''' <summary>
    ''' Takes the answers of the portal's family assessment whose question is one of this page's
    ''' (matched by text); a "Yes" answer is True, "No" False, anything else leaves the answer.
    ''' </summary>
    Public Sub ImportTelehealthData(ByVal PortalData As Model.TelehealthPortalData)
        ' With no portal data or no assessment list, nothing is changed.
        If PortalData Is Nothing OrElse PortalData.FamilyAssessmentList Is Nothing Then Return
        For Each _QA As Model.TelehealthAssessmentQA In PortalData.FamilyAssessmentList
            ' For example, " yes " gives True, while "Maybe" or a missing answer gives Nothing and
            ' the question is skipped.
            Dim answer As Boolean? = ToAnswer(_QA.AnswerText)
            If Not answer.HasValue Then Continue For
            ' A question matching none of the three is ignored; if the list repeats a question,
            ' the last usable answer wins because each one goes through the setter.
            If SameText(_QA.QuestionText, SmokingQuestion) Then
                HasSmokerInHouse = answer
            ElseIf SameText(_QA.QuestionText, HouseholdQuestion) Then
                HasAdequateHouseholdFoodStorageAndPreparation = answer
            ElseIf SameText(_QA.QuestionText, InsecurityQuestion) Then
                HasHouseholdFoodInsecurity = answer
            End If
        Next
    End Sub

    ''' <summary>Every question needs an answer; raises OnValidation with whether errors are shown.</summary>
    Public Function Validate() As Boolean
        ' Clearing first keeps errors from an earlier check from lingering after their answers
        ' were given.
        ClearAllValidationErrors()
        If Not HasSmokerInHouse.HasValue Then AddValidationError("HasSmokerInHouse", StringTable.FamilyAssessmentContact.ValidationErrorMessages.AnswerSelectionRequired)
        If Not HasAdequateHouseholdFoodStorageAndPreparation.HasValue Then AddValidationError("HasAdequateHouseholdFoodStorageAndPreparation", StringTable.FamilyAssessmentContact.ValidationErrorMessages.AnswerSelectionRequired)
        If Not HasHouseholdFoodInsecurity.HasValue Then AddValidationError("HasHouseholdFoodInsecurity", StringTable.FamilyAssessmentContact.ValidationErrorMessages.AnswerSelectionRequired)
        Dim valid As Boolean = Not ValidationErrors.Any()
        ' The host's handler shows the error summary only when this check failed.
        RaiseEvent OnValidation(Not valid)
        Return valid
    End Function

    ''' <summary>Stores the contact as the family's latest assessment; False (with a message) when it fails.</summary>
    Public Function Save() As Boolean
        ' Any exception is caught: Save returns False without linking the family, clearing the
        ' dirty flag or raising the saved event, so the page stays dirty and no navigation
        ' follows.
        Try
            m_Contact.Save()
        Catch ex As Exception
            PostStatusMessage(StringTable.FamilyAssessmentContact.InformationalMessages.SaveFail, Events.StatusMessageTypeEnum.Warning)
            Return False
        End Try
        If m_Family IsNot Nothing Then m_Family.FamilyAssessmentContact = m_Contact
        ' The flag is cleared before the event is raised, so handlers, such as the host's forward
        ' navigation, see the content as clean.
        PageIsDirty = False
        PostStatusMessage(StringTable.FamilyAssessmentContact.InformationalMessages.SaveSuccess)
        RaiseEvent OnFamilyAssessmentContactSave(Me, EventArgs.Empty)
        Return True
    End Function

    Private Shared Function ToAnswer(ByVal Text As String) As Boolean?
        ' A Nothing text stays Nothing after ?.Trim() and matches neither word, so it maps to
        ' Nothing.
        If String.Equals(Text?.Trim(), "Yes", StringComparison.OrdinalIgnoreCase) Then Return True
        If String.Equals(Text?.Trim(), "No", StringComparison.OrdinalIgnoreCase) Then Return False
        Return Nothing
    End Function

    Private Shared Function SameText(ByVal First As String, ByVal Second As String) As Boolean
        ' Two Nothing texts count as the same, and surrounding spaces or letter case never cause a
        ' mismatch.
        Return String.Equals(First?.Trim(), Second?.Trim(), StringComparison.OrdinalIgnoreCase)
    End Function

End Class

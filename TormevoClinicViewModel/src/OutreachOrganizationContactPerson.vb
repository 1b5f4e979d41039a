' Edits one contact person of an outreach organization inside a popup. It keeps its own copies of
' the name, title, phone, email and primary flag, and writes them back into the wrapped
' Tormevo.Model.OutreachOrganizationContactPerson only when a save passes validation. Setters of
' the validated fields call Validate, mark the page dirty and notify the view, so errors appear as
' the user types. The save and cancel commands go through OnSave and CancelConfirmation, which
' close the popup by clearing ShowPopup. A successful save also raises SaveButtonPressed after the
' model holds the edits. Values are read from the model only in the loading constructor.
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Framework


Public Class OutreachOrganizationContactPerson
   Inherits ViewModelBase

#Region "Model"

   Private m_ID As Integer
   Private m_PersonID As Integer
   Private m_FirstName As String
   Private m_LastName As String
   Private m_Title As String
   Private m_PhoneID As Integer
   Private m_Phone As String
   Private m_EmailAddress As String
   ''' <summary>
   ''' Starts True, and its setter marks the page dirty but raises no change notification.
   ''' </summary>
   Private m_IsChecked As Boolean = True
   Private m_ShowPopup As Boolean
   Private m_IsPrimarycontact As Boolean
   ''' <summary>
   ''' Starts True; neither this flag nor ShowPopup marks the page dirty when changed.
   ''' </summary>
   Private m_IsPrimaryContactEnabled As Boolean = True
   Private m_OutreachOrganization As OutreachOrganization
   Private m_OutreachOrganizationContactPersons As List(Of OutreachOrganizationContactPerson)

   ''' <summary>
   ''' Builds an empty model with a new Person and Phone so OnSave can assign into Person and Phone
   ''' directly; IsNew keeps its default True.
   ''' </summary>
   Public Sub New()

      Me.m_OutreachOrganizationContactPerson = New Tormevo.Model.OutreachOrganizationContactPerson
      Me.m_OutreachOrganizationContactPerson.Person = New Tormevo.Model.Person
      Me.m_OutreachOrganizationContactPerson.Phone = New Tormevo.Model.Phone
      ' The phone type fields are fixed at 1 and both call flags are cleared; the loading
      ' constructor reapplies the same values, so a phone passing through either constructor
      ' carries them.
      Me.m_OutreachOrganizationContactPerson.Phone.PhoneTypeID = 1
      Me.m_OutreachOrganizationContactPerson.Phone.lkPhoneTypeID = 1
      Me.m_OutreachOrganizationContactPerson.Phone.IsDoNotCall = False
      Me.m_OutreachOrganizationContactPerson.Phone.IsAutoDial = False



   End Sub
   ''' <summary>
   ''' Keeps the passed model instance itself, so OnSave later writes into the same object the
   ''' caller supplied; the model's Person and Phone must not be Nothing.
   ''' </summary>
   Public Sub New(ByVal OutreachOrganizationContact As Tormevo.Model.OutreachOrganizationContactPerson)

      Me.m_OutreachOrganizationContactPerson = OutreachOrganizationContact
      Me.ID = Me.m_OutreachOrganizationContactPerson.ID
      Me.PersonID = Me.m_OutreachOrganizationContactPerson.PersonID
      ' Going through the setters runs Validate and sets PageIsDirty for each validated field,
      ' which is why the dirty flag is reset at the end.
      Me.FirstName = Me.m_OutreachOrganizationContactPerson.Person.FirstName
      Me.LastName = Me.m_OutreachOrganizationContactPerson.Person.LastName
      Me.Title = Me.m_OutreachOrganizationContactPerson.Title

      Me.PhoneID = Me.m_OutreachOrganizationContactPerson.PhoneID
      Me.Phone = Me.m_OutreachOrganizationContactPerson.Phone.Number
      Me.m_OutreachOrganizationContactPerson.Phone.PhoneTypeID = 1
      Me.m_OutreachOrganizationContactPerson.Phone.lkPhoneTypeID = 1
      Me.m_OutreachOrganizationContactPerson.Phone.IsDoNotCall = False
      Me.m_OutreachOrganizationContactPerson.Phone.IsAutoDial = False

      Me.EmailAddress = Me.m_OutreachOrganizationContactPerson.Person.EmailAddress
      ' IsPrimary is nullable on the model; .Value throws InvalidOperationException when it has no
      ' value, so a loaded contact must carry a primary flag.
      Me.IsPrimary = Me.m_OutreachOrganizationContactPerson.IsPrimary.Value
      Me.IsNew = False
      ' Undoes the dirty marks left by the setters above, so a freshly loaded contact can be
      ' cancelled without the confirmation prompt.
      Me.PageIsDirty = False


   End Sub

   Public Property ID() As Integer
      Get
         Return m_ID
      End Get
      Set(ByVal value As Integer)
         m_ID = value
      End Set
   End Property
   Public Property PersonID() As Integer
      Get
         Return m_PersonID
      End Get
      Set(ByVal value As Integer)
         m_PersonID = value
      End Set
   End Property

   ''' <summary>
   ''' VB string concatenation treats Nothing as empty, so with neither name set this returns a
   ''' single space; it raises no notification of its own when the names change.
   ''' </summary>
   Public ReadOnly Property Name() As String
      Get
         Return Me.FirstName + " " + Me.LastName
      End Get
   End Property

   Public Property FirstName() As String
      Get
         Return m_FirstName
      End Get
      Set(ByVal value As String)
         m_FirstName = value
         ' Validate raises PropertyChanged for the same name as well, so the view is notified
         ' twice per assignment.
         Validate("FirstName")
         PageIsDirty = True
         RaisePropertyChanged("FirstName")
      End Set
   End Property
   Public Property LastName() As String
      Get
         Return m_LastName
      End Get
      Set(ByVal value As String)
         m_LastName = value
         Validate("LastName")
         PageIsDirty = True
         RaisePropertyChanged("LastName")
      End Set
   End Property
   Public Property Title() As String
      Get
         Return m_Title
      End Get
      Set(ByVal value As String)
         ' Title has no validation rule, so assignment only marks the page dirty and notifies.
         m_Title = value
         PageIsDirty = True
         RaisePropertyChanged("Title")
      End Set
   End Property

   Public Property PhoneID() As Integer
      Get
         Return m_PhoneID
      End Get
      Set(ByVal value As Integer)
         m_PhoneID = value
      End Set
   End Property

   Public Property Phone() As String
      Get
         Return m_Phone
      End Get
      Set(ByVal value As String)
         m_Phone = value
         Validate("Phone")
         PageIsDirty = True
         RaisePropertyChanged("Phone")
      End Set
   End Property

   Public Property EmailAddress() As String
      Get
         Return m_EmailAddress
      End Get
      Set(ByVal value As String)
         m_EmailAddress = value
         Validate("EmailAddress")
         PageIsDirty = True
         RaisePropertyChanged("EmailAddress")
      End Set
   End Property
   Public Property IsChecked() As Boolean
      Get
         Return m_IsChecked
      End Get
      Set(ByVal value As Boolean)
         m_IsChecked = value
         PageIsDirty = True
      End Set
   End Property
   Public Property IsPrimary() As Boolean
      Get
         Return m_IsPrimarycontact
      End Get
      Set(ByVal value As Boolean)
         m_IsPrimarycontact = value
         PageIsDirty = True
         RaisePropertyChanged("IsPrimary")
      End Set
   End Property
   Public Property IsPrimaryContactEnabled() As Boolean
      Get
         Return m_IsPrimaryContactEnabled
      End Get
      Set(ByVal value As Boolean)
         m_IsPrimaryContactEnabled = value
         RaisePropertyChanged("IsPrimaryContactEnabled")
      End Set
   End Property
   Public Property ShowPopup() As Boolean
      Get
         Return m_ShowPopup
      End Get
      Set(ByVal value As Boolean)
         m_ShowPopup = value
         RaisePropertyChanged("ShowPopup")
      End Set
   End Property

   Private m_OutreachOrganizationContactPerson As New Tormevo.Model.OutreachOrganizationContactPerson
   Public Property OutreachOrganizationContactPersonModel() As Tormevo.Model.OutreachOrganizationContactPerson
      Get
         Return Me.m_OutreachOrganizationContactPerson
      End Get
      Set(ByVal value As Tormevo.Model.OutreachOrganizationContactPerson)
         Me.m_OutreachOrganizationContactPerson = value
      End Set
   End Property
   Private m_isNew As Boolean = True
   Public Property IsNew() As Boolean
      Get
         Return Me.m_isNew
      End Get
      Set(ByVal value As Boolean)
         Me.m_isNew = value
      End Set
   End Property

#End Region

#Region "Events"

   Public Event SaveButtonPressed()
   Public Event CancelButtonPressed()
#End Region

#Region "Command Properties"
   ''' <summary>
   ''' Each read builds a new RelayCommand bound to OnSave.
   ''' </summary>
   Public ReadOnly Property BPSaveCommand() As System.Windows.Input.ICommand
      Get
         Return New RelayCommand(AddressOf OnSave)
      End Get
   End Property

   Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
      Get
         Return New RelayCommand(AddressOf OnCancel)
      End Get
   End Property

   Private Sub OnCancel(ByVal value As Object)
      ' Only unsaved edits trigger the Yes/No/Cancel prompt; a clean page goes straight to the No
      ' branch and closes.
      If Me.PageIsDirty Then
         ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Cancel", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf CancelConfirmation, False)
      Else
         CancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
      End If
   End Sub

   Private Sub CancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
      ' No discards: errors and the dirty flag are cleared and the popup closes, but the edited
      ' fields are not reverted and the model is left untouched.
      If e.Result = MessageBoxResult.No Then
         ClearAllValidationErrors()
         PageIsDirty = False
         Me.ShowPopup = False

      ElseIf e.Result = MessageBoxResult.Yes Then
         ' Yes saves; if validation fails there, the popup stays open with the error summary
         ' shown.
         OnSave(Nothing)
      ElseIf e.Result = MessageBoxResult.Cancel Then
         ' Cancel keeps the popup open with the edits intact.
         Return
      End If
   End Sub

   ''' <summary>
   ''' Runs full validation and, only when it passes, copies the edited fields into the wrapped
   ''' model and closes the popup; ID, PersonID and PhoneID are not written back.
   ''' </summary>
   Private Sub OnSave(ByVal NavigateTo As Object)
      Me.ClearAllValidationErrors()
      CheckPreSaveValidation()
      If IsValid Then
         Me.m_OutreachOrganizationContactPerson.Person.FirstName = Me.m_FirstName
         Me.m_OutreachOrganizationContactPerson.Person.LastName = Me.m_LastName
         Me.m_OutreachOrganizationContactPerson.Person.EmailAddress = Me.m_EmailAddress
         Me.m_OutreachOrganizationContactPerson.Phone.Number = Me.m_Phone
         Me.m_OutreachOrganizationContactPerson.Title = Me.m_Title
         Me.m_OutreachOrganizationContactPerson.IsPrimary = Me.m_IsPrimarycontact

         Me.PageIsDirty = False
         Me.ShowPopup = False
         ' Raised after the model holds the edited values, so handlers can read them from
         ' OutreachOrganizationContactPersonModel.
         RaiseEvent SaveButtonPressed()
      Else
         ' On failure nothing is copied and the popup stays open with the summary visible.
         Me.IsValidationErrorSummaryVisible = True
      End If
   End Sub
#End Region


   ''' <summary>
   ''' Clears this property's previous errors, then adds at most one new error, checked in order, so
   ''' a value failing several rules shows only the first.
   ''' </summary>
   Private Sub Validate(ByVal propertyName As String)
      ClearValidationErrors(propertyName)

      If String.Equals(propertyName, "LastName") Then
         ' Whitespace-only names pass. The limit is 50 characters, so a 51-character last name
         ' gets the length message while a 50-character one passes; first names follow the same
         ' rule.
         If (m_LastName Is Nothing OrElse String.IsNullOrEmpty(m_LastName)) Then
            AddValidationError(propertyName, StringTable.ValidationErrorMessages.Name.LastName, MessageType.Erratum)
         ElseIf m_LastName.Length > 50 Then
            AddValidationError(propertyName, StringTable.OutreachOrganizationContactperson.ValidationErrorMessages.LengthMax, MessageType.Erratum)
         End If
      ElseIf String.Equals(propertyName, "FirstName") Then
         If (m_FirstName Is Nothing OrElse String.IsNullOrEmpty(m_FirstName)) Then
            AddValidationError(propertyName, StringTable.ValidationErrorMessages.Name.FirstName, MessageType.Erratum)
         ElseIf m_FirstName.Length > 50 Then
            AddValidationError(propertyName, StringTable.OutreachOrganizationContactperson.ValidationErrorMessages.LengthMax, MessageType.Erratum)
         End If
      ElseIf String.Equals(propertyName, "Phone") Then
         ' Len treats Nothing as 0, so an unset phone reports Required; the format is checked
         ' before the area code.
         If (Len(Phone) = 0) Then
            AddValidationError(propertyName, StringTable.ValidationErrorMessages.PhoneNumber.Required, MessageType.Erratum)
         ElseIf Formatting.US.ValidatePhoneNumberFormat(Phone) = False Then
            AddValidationError(propertyName, StringTable.ValidationErrorMessages.PhoneNumber.InvalidFormat, MessageType.Erratum)
         ElseIf Formatting.US.ValidateAreaCodeFormat(Phone) = False Then
            AddValidationError(propertyName, StringTable.ValidationErrorMessages.PhoneNumber.InvalidAreaCode, MessageType.Erratum)
         End If
      ElseIf String.Equals(propertyName, "EmailAddress") Then
         ' Email is optional, and empty or Nothing adds no error. A non-empty value is trimmed in
         ' the field itself, so surrounding spaces are dropped from both the stored and the saved
         ' value.
         If (Not String.IsNullOrEmpty(m_EmailAddress)) Then
            m_EmailAddress = m_EmailAddress.Trim()
            If Formatting.US.ValidateEmail(m_EmailAddress) = False Then
               AddValidationError(propertyName, StringTable.ValidationErrorMessages.Email.InvalidFormat, MessageType.Erratum)
            End If
         End If
      End If

      ' Notifies after any trim so the view shows the stored value; the summary is hidden only
      ' once no property has errors left.
      RaisePropertyChanged(propertyName)
      If ValidationErrors.Count = 0 Then
         IsValidationErrorSummaryVisible = False
      End If
   End Sub


   ''' <summary>
   ''' Called by OnSave; it clears every error, then runs Validate for each field the base class
   ''' reports as not yet validated. Title has no rule, so validating it only raises its change
   ''' notification.
   ''' </summary>
   Public Overrides Sub CheckPreSaveValidation()
      ClearAllValidationErrors()

      If HasBeenValidated("FirstName") = False Then
         Validate("FirstName")
      End If
      If HasBeenValidated("LastName") = False Then
         Validate("LastName")
      End If
      If HasBeenValidated("Title") = False Then
         Validate("Title")
      End If
      If HasBeenValidated("Phone") = False Then
         Validate("Phone")
      End If
      If HasBeenValidated("EmailAddress") = False Then
         Validate("EmailAddress")
      End If
   End Sub
End Class

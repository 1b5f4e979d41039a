' View model behind a popup for adding a communication type: the user enters a name, picks a
' functional area and ticks Mail and/or Email. The name and contact-method setters mark the page
' dirty and immediately re-run one check each. The Save command re-runs both checks through
' Validate, then calls Save, and on success closes the popup and publishes a navigation event. All
' checks share the base class's single error list, and each one clears it first, so only the most
' recent check's errors are shown.
Imports Tormevo.Clinic.ViewModel.DataSourceServices
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model
Imports Tormevo.Common.Security
Imports Tormevo.Common.Effects
Imports Tormevo.Framework.Enums
Imports System.Windows


Public Class AddCommunicationTypePopup
    Inherits ViewModelBase
    Implements ISavable


#Region " Events "

#End Region

#Region " Properties "

    ' Private Data 
    Private m_ShowPopup As Boolean
    ''' <summary>
    ''' Replaced in the constructor by Initialize with every functional area from the model.
    ''' </summary>
    Private m_FunctionalAreaList As New List(Of CommunicationFunctionalArea)
    Private m_SelectedFunctionalArea As CommunicationFunctionalArea
    Private m_CommunicationTypeName As String
    ''' <summary>
    ''' At least one of these must be True for either contact-method check to pass.
    ''' </summary>
    Private m_IsMail, m_IsEMail As Boolean

    Public Property IsEMail() As Boolean
        Get
            Return m_IsEMail
        End Get
        Set(ByVal Value As Boolean)
            m_IsEMail = Value
            Me.PageIsDirty = True
            ' This check clears the whole error list, so a name error found earlier disappears
            ' until the name changes again or Validate runs.
            ValidateMethodOfContact()
            Me.RaisePropertyChanged("IsEMail")

        End Set
    End Property

    Public Property IsMail() As Boolean
        Get
            Return m_IsMail
        End Get
        Set(ByVal Value As Boolean)
            m_IsMail = Value
            Me.PageIsDirty = True
            ValidateMethodOfContact()
            Me.RaisePropertyChanged("IsMail")

        End Set
    End Property

    Public Property CommunicationTypeName() As String
        Get
            Return m_CommunicationTypeName
        End Get
        Set(ByVal Value As String)
            m_CommunicationTypeName = Value
            Me.PageIsDirty = True
            ' Rebuilds the error list from the name rules alone, which drops any contact-method
            ' error shown before.
            Me.ValidateCommunicationType()
            Me.RaisePropertyChanged("CommunicationTypeName")

        End Set
    End Property

    Public Property SelectedFunctionalArea() As CommunicationFunctionalArea
        Get
            Return m_SelectedFunctionalArea
        End Get
        Set(ByVal Value As CommunicationFunctionalArea)
            m_SelectedFunctionalArea = Value
            ' Choosing an area counts as an edit for the dirty check, but no rule checks it.
            Me.PageIsDirty = True
            Me.RaisePropertyChanged("SelectedFunctionalArea")

        End Set
    End Property


    Public Property FunctionalAreaList() As List(Of CommunicationFunctionalArea)
        Get
            Return m_FunctionalAreaList
        End Get
        Set(ByVal Value As List(Of CommunicationFunctionalArea))
            m_FunctionalAreaList = Value
            RaisePropertyChanged("FunctionalAreaList")
        End Set
    End Property

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    ''' Shared counter reset by Validate and ValidateMethodOfContact; ValidateCommunicationType
    ''' keeps its own local count instead.
    ''' </summary>
    Private _ErrorCount As Integer

#End Region

#Region " Constructor "
    Public Sub New()
        Initialize()
    End Sub


#End Region

#Region "Commands"

    Private Sub OnCancel(param As Object)
        ' The popup closes only when there are no unsaved edits.
        If Me.PageIsDirty = True Then

        Else
            ShowPopup = False

        End If
    End Sub

    Private Sub OnSave(param As Object)
        ' Order matters: Save runs only when there are edits and Validate passes, and the flag is
        ' cleared only after Save reports success.
        If Me.PageIsDirty = True Then
            If Validate() = True Then
                If Save() = True Then
                    Me.PageIsDirty = False
                    Dim msgArgs As New StatusMessageEventArgs(m_CommunicationTypeName + " was saved successfully.", StatusMessageTypeEnum.Informational)

                    ShowPopup = False

                    ' The list screen is reached by publishing a NavigateEvent with a new
                    ' ManageCommunicationTypes instance as its data context, not by calling the
                    ' view directly.
                    Dim Payload As New NavigationPayload
                    Payload.Destination = "ManageCommunicationTypes"
                    Payload.DataContext = New ManageCommunicationTypes

                    EventAggregatorservice.EventService.GetEvent(Of NavigateEvent).Publish(Payload)

                Else
                    Dim msgArgs As New StatusMessageEventArgs(m_CommunicationTypeName + " save failed.", StatusMessageTypeEnum.Informational)

                End If
            Else
                Dim msgArgs As New StatusMessageEventArgs(m_CommunicationTypeName + " save failed.", StatusMessageTypeEnum.Informational)
                'save failed
            End If
        Else
            Dim msgArgs As New StatusMessageEventArgs("There is nothing new to save.", StatusMessageTypeEnum.Informational)

        End If
    End Sub

    ''' <summary>
    ''' Each read builds a new RelayCommand around OnSave, so bindings get a fresh command object
    ''' each time.
    ''' </summary>
    Public ReadOnly Property SaveCommand() As System.Windows.Input.ICommand
        Get

            Dim save As New System.Action(Of Object)(AddressOf OnSave)
            Return New RelayCommand(save)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get

            Dim cancel As New System.Action(Of Object)(AddressOf OnCancel)
            Return New RelayCommand(cancel)
        End Get
    End Property

#End Region

#Region " Private Methods "
    ''' <summary>
    ''' The list is written to the field directly, so no FunctionalAreaList change notification is
    ''' raised during construction.
    ''' </summary>
    Private Sub Initialize()
        'reset vars here
        m_FunctionalAreaList = Tormevo.Model.CommunicationFunctionalArea.GetAllCommunicationFunctionalAreas()
    End Sub

#End Region

#Region " Public Methods "

    Public Function Save() As Boolean Implements ISavable.Save
        Return False
    End Function

#End Region

#Region " Validate "

    Public Function Validate() As Boolean Implements ISavable.Validate

        Dim EmailInList As IEnumerable(Of CommunicationType)
        Dim Name As String


        _ErrorCount = 0
        ' Clearing first keeps errors from earlier setter checks out of the result; only the two
        ' checks below decide the outcome.
        ClearAllValidationErrors()
        If (m_IsMail = False And m_IsEMail = False) Then
            AddValidationError("Communication Type", "Mail, Email, or Both must be checked", MessageType.Erratum)
            _ErrorCount += 1

        End If

        Dim _CommunicationType As New CommunicationType
        Dim CommunicationTypeList As New List(Of Model.CommunicationType)

        ' A Nothing name is treated as empty. Spaces are removed and the text is lower-cased, so "
        ' Phone Call " becomes "phonecall" and is rejected as empty only if nothing remains.
        Name = Trim(If(m_CommunicationTypeName, String.Empty).Replace(" ", String.Empty)).ToLower
        If (String.IsNullOrEmpty(Name)) Then
            AddValidationError("Communication Type", StringTable.Appointment.Templates.CommunicationType.ValidationErrorMessages.CommunicationType, MessageType.Erratum)
            _ErrorCount += 1
        Else

            CommunicationTypeList = Model.CommunicationType.GetCommunicationTypeByClinicID(Model.Clinic.Current.ID)
            ' Existing names get the same normalization, so "Phone call" also becomes "phonecall"
            ' and counts as a duplicate. Each match yields a new CommunicationType, so the result
            ' only signals that a match exists and is not the stored record.
            EmailInList = (From _CT In CommunicationTypeList Where Trim(_CT.Name.ToString.Replace(" ", String.Empty)).ToLower = Name Select New CommunicationType)
            _CommunicationType = EmailInList.FirstOrDefault()

            If _CommunicationType IsNot Nothing Then
                AddValidationError("Communication Type", "Name already exists in list of communication types", MessageType.Erratum)
                _ErrorCount += 1
            End If
        End If

        ' Valid only when neither the contact-method rule nor the name rule added an error.
        If _ErrorCount = 0 Then Return True
        Return False
    End Function
    Public Function ValidateMethodOfContact() As Integer
        'validation here refresh error list
        _ErrorCount = 0
        ClearAllValidationErrors()
        If (m_IsMail = False And m_IsEMail = False) Then
            AddValidationError("Communication Type", "Mail, Email, or Both must be checked", MessageType.Erratum)
            _ErrorCount += 1

        End If
        ' The summary's visibility is set from the base class's IsValid after the list is rebuilt.
        Me.IsValidationErrorSummaryVisible = Not Me.IsValid

        Return _ErrorCount
    End Function

    Private Function ValidateCommunicationType() As Integer

        Dim EmailInList As IEnumerable(Of CommunicationType)
        Dim InvalidName As String
        'validation here refresh error list
        ClearAllValidationErrors()
        Dim ErrorCount = 0
        Dim _CommunicationType As New CommunicationType
        Dim CommunicationTypeList As New List(Of Model.CommunicationType)

        ' Uses the same space-stripping and lower-casing as Validate, so names that differ only in
        ' spaces or case match here too.
        InvalidName = Trim(m_CommunicationTypeName.Replace(" ", String.Empty)).ToLower
        If (String.IsNullOrEmpty(InvalidName)) Then
            AddValidationError("Communication Type", StringTable.Appointment.Templates.CommunicationType.ValidationErrorMessages.CommunicationType, MessageType.Erratum)
            ErrorCount += 1
        Else
            CommunicationTypeList = Model.CommunicationType.GetCommunicationTypeByClinicID(Model.Clinic.Current.ID)
            ' A match is looked up among this clinic's communication types only, chosen through
            ' the current clinic's ID.
            EmailInList = (From _CT In CommunicationTypeList Where Trim(_CT.Name.ToString.Replace(" ", String.Empty)).ToLower = InvalidName Select New CommunicationType)
            _CommunicationType = EmailInList.FirstOrDefault()

            If _CommunicationType IsNot Nothing Then
                AddValidationError("Communication Type", "Name already exists in list of communication types", MessageType.Erratum)
                ErrorCount += 1
            End If
        End If
        Me.IsValidationErrorSummaryVisible = Not Me.IsValid

        ' Raises a change for "EditName", a name that does not belong to any property declared in
        ' this class.
        RaisePropertyChanged("EditName")
        Return ErrorCount
    End Function

#End Region 'Validate

End Class

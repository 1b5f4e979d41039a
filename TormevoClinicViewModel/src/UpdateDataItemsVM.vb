' Drives a screen that runs data-update commands chosen from the permissions under
' UpdateDataTools. Setting ParticipantID resolves the individual and family IDs. Selecting an item
' refreshes the combo box from that item's command. The Update command then copies the IDs, the
' date and the combo choice into a new command instance, validates it, executes it and appends a
' log to StatusText. StatusText only grows during a session, except when a new participant ID
' clears it.
Imports Tormevo.Model

Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Input

Imports Tormevo.Clinic.ViewModel.Events

Imports Tormevo.Framework
Imports Tormevo.Clinic.ViewModel.UpdateDataItems.BindingClasses

Public Class UpdateDataItemsVM
    Inherits ViewModelBase


#Region " Fields "

    Private m_Name As String


    Private m_UpdateDataItemsItemVMs As New ObservableCollection(Of UpdateDataItemsItem)

    Private m_SelectedIndex As Integer = 0
    Private m_SelectedUpdateDataItemsItem As UpdateDataItemsItem
    Private m_StatusText As String
    Private m_ComboxBox1ItemsList As New ObservableCollection(Of GeneralListItem)
    Private m_ParticipantID As String
    Private m_ParticipantName As String
    ''' <summary>
    ''' These stay 0 until a participant is found, and are reset to 0 when a lookup fails; every
    ''' command built here receives them.
    ''' </summary>
    Private m_IndividualID As Integer
    Private m_FamilyID As Integer

    Private m_Message As String

    Private m_Calendar1Value As Date? = Nothing

    Private m_ComboxBox1Item As New GeneralListItem

#End Region 'Fields


#Region " Observables "

#Region " Data-bound data Update Data Items "


#End Region

#End Region


#Region " Properties "

    Public Property UpdateDataItemsList() As ObservableCollection(Of UpdateDataItemsItem)
        Get
            Return m_UpdateDataItemsItemVMs
        End Get
        Set(ByVal value As ObservableCollection(Of UpdateDataItemsItem))
            m_UpdateDataItemsItemVMs = value
            RaisePropertyChanged("UpdateDataItemsList")
        End Set
    End Property

    Public Property SelectedIndex() As Integer
        Get
            Return m_SelectedIndex
        End Get
        Set(ByVal value As Integer)
            m_SelectedIndex = value
            RaisePropertyChanged("SelectedIndex")
        End Set
    End Property


    Public Property SelectedUpdateDataItemsItem() As UpdateDataItemsItem
        Get
            Return m_SelectedUpdateDataItemsItem
        End Get
        Set(ByVal value As UpdateDataItemsItem)
            m_SelectedUpdateDataItemsItem = value
            ' The refresh is forced because the newly selected command may offer a different combo
            ' list, whatever its participant-change flag says.
            RefreshComboBox1Items(True)
            RaisePropertyChanged("SelectedUpdateDataItemsItem")
        End Set
    End Property

    Public Property ParticipantID() As String
        Get
            Return m_ParticipantID
        End Get
        Set(ByVal value As String)
            m_ParticipantID = value
            ' The lookup runs before the notification, so ParticipantName and StatusText are
            ' already updated when listeners react.
            HandleParticipantIDChanged()
            RaisePropertyChanged("ParticipantID")
        End Set
    End Property


    Public Property ParticipantName() As String
        Get
            Return m_ParticipantName
        End Get
        Set(ByVal value As String)
            m_ParticipantName = value
            RaisePropertyChanged("ParticipantName")
        End Set
    End Property


    Public Property Message() As String
        Get
            Return m_Message
        End Get
        Set(ByVal value As String)
            ' Notifies only on a real change; Object.Equals also handles either value being
            ' Nothing.
            If Not Object.Equals(m_Message, value) Then
                m_Message = value
                RaisePropertyChanged("Message")
            End If
        End Set
    End Property

    Public Property ComboxBox1ItemsList() As ObservableCollection(Of GeneralListItem)
        Get
            Return m_ComboxBox1ItemsList
        End Get
        Set(ByVal value As ObservableCollection(Of GeneralListItem))
            m_ComboxBox1ItemsList = value
            RaisePropertyChanged("ComboxBox1ItemsList")
        End Set
    End Property


    Public Property ComboxBox1Item() As GeneralListItem
        Get
            ' A missing selection yields an empty item, so UpdateDataItem can read
            ' ComboxBox1Item.ID without a null check; the ID is then Nothing.
            If m_ComboxBox1Item Is Nothing Then
                Return New GeneralListItem()
            Else
                Return m_ComboxBox1Item
            End If
        End Get
        Set(ByVal value As GeneralListItem)
            m_ComboxBox1Item = value
            RaisePropertyChanged("ComboxBox1Item")
        End Set
    End Property


    Public Property StatusText() As String
        Get
            Return m_StatusText
        End Get
        Set(ByVal value As String)
            m_StatusText = value
            RaisePropertyChanged("StatusText")
        End Set
    End Property


    Public Property Calendar1Value() As Date?
        Get
            Return m_Calendar1Value
        End Get
        Set(ByVal value As Date?)
            m_Calendar1Value = value
            RaisePropertyChanged("Calendar1Value")
        End Set
    End Property

#End Region 'Properties

#Region " Constructors "

    Public Sub New()

        ' Only child permissions of UpdateDataTools are listed, sorted by Description.
        ' SelectedIndex starts at 0, but SelectedUpdateDataItemsItem stays Nothing until the view
        ' sets it.
        For Each UpdateDataItem As AppPermission In SecurityModule.GetAllAppPermissionsByParentCode(AppPermission.appPermission.UpdateDataTools).OrderBy(Function(x) x.Description)

                m_UpdateDataItemsItemVMs.Add(New UpdateDataItemsItem(UpdateDataItem))

        Next

        Me.ListenforErrorChanges = True  ' Turns on the event handler to check for new error on change
        Me.HelpLink = Help.Update_Data_Items

        Return
    End Sub 'New

#End Region 'Constructors

#Region " Commands "

    ' --- Close Command ---
    Public ReadOnly Property CloseCommand() As ICommand
        Get
            ' Each read of a command property builds a new RelayCommand.
            Return New RelayCommand(New System.Action(Of Object)(AddressOf OnClose))
        End Get
    End Property

    ' --- Copy To Clipboard Command ---
    Public ReadOnly Property CopyToClipboardCommand() As ICommand
        Get
            Return New RelayCommand(New System.Action(Of Object)(AddressOf OnCopyToClipboard))

        End Get
    End Property

    Public ReadOnly Property UpdateDataItemCommand() As ICommand
        Get
            ' The command can run only while PageIsReadOnly is False.
            Return New RelayCommand(Sub(o) UpdateDataItem(),
                                    Function() Not PageIsReadOnly)
        End Get
    End Property

#End Region 'Commands

#Region " Methods "

#Region " Event Handlers "

    Private Sub OnClose(ByVal Param As Object)
        ' The following sends us back to the previous view. 
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub


    Private Sub OnCopyToClipboard(ByVal value As Object)
        ' A Nothing StatusText becomes an empty string before it is handed to the clipboard.
        Clipboard.SetText(If(StatusText, String.Empty))
    End Sub


#End Region

    Private Sub HandleParticipantIDChanged()
        ' Clearing StatusText here makes the log restart for each new participant.
        StatusText = ""

        Dim clientIndividual as Individual = Family.GetIndividualByParticipantID(m_ParticipantID)
        If clientIndividual Is Nothing Then
            ParticipantName = "NOT FOUND"
            m_IndividualID = 0
            m_FamilyID = 0
        Else
            ParticipantName = clientIndividual.FullName
            m_IndividualID = clientIndividual.ID
            m_FamilyID = clientIndividual.FamilyID
        End If

        ' This call is not forced, so the combo list reloads only when the selected command sets
        ' RefreshComboBox1OnParticipantIDChange.
        RefreshComboBox1Items()

        StatusText &= "Lookup Individual By Participant ID:" & m_ParticipantID & vbCrLf
        StatusText &= "Participant Name:" & ParticipantName & vbCrLf

        RaisePropertyChanged("StatusListItems")

    End Sub

    ''' <summary>
    ''' Does nothing without a selected item. The participant IDs are copied into the command before
    ''' GetComboBox1Items is called, so the list reflects the current participant.
    ''' </summary>
    Private Sub RefreshComboBox1Items(Optional ByVal forceRefresh As Boolean = False)
        If SelectedUpdateDataItemsItem Is Nothing Then
            Return
        End If
        Dim u As New UpdateDataItemBase
        Dim updateDataCmd As IUpdateDataItemCommand = u.GetCommandByEnum(SelectedUpdateDataItemsItem.AppPermissionCode2)
        If forceRefresh OrElse updateDataCmd.RefreshComboBox1OnParticipantIDChange Then
            updateDataCmd.FamilyID = m_FamilyID
            updateDataCmd.IndividualID = m_IndividualID

            ComboxBox1ItemsList.Clear()
            For Each n In updateDataCmd.GetComboBox1Items()
                ComboxBox1ItemsList.Add(n)
            Next
        End If
    End Sub


    ''' <summary>
    ''' The order of steps matters. The inputs are copied in, then Validate is called. Any
    ''' validation error stops the run with " ! " lines and "No Update Performed.", before Execute
    ''' is called. On success, Execute and OnExecuteSuccess run, and the log lines get the " + "
    ''' prefix. If Execute returns False, the same log lines keep " ! ". With no selection, only the
    ''' opening line is appended.
    ''' </summary>
    Private Sub UpdateDataItem()
        StatusText &= "Performing Update of Data Item..." & vbCrLf
        If SelectedUpdateDataItemsItem IsNot Nothing Then

            ' A new command instance is built for each update, so nothing carries over from
            ' RefreshComboBox1Items or from earlier runs.
            Dim u As New UpdateDataItemBase
            Dim updateDataCmd As IUpdateDataItemCommand = u.GetCommandByEnum(SelectedUpdateDataItemsItem.AppPermissionCode2)

            updateDataCmd.IndividualID = m_IndividualID

            updateDataCmd.FamilyID = m_FamilyID
            updateDataCmd.Date1Value = Calendar1Value
            updateDataCmd.String1Value = ComboxBox1Item.ID
            updateDataCmd.ParticipantName = ParticipantName


            updateDataCmd.Validate()

            ' Check for validation errors
            If updateDataCmd.ValidationErrors.Any Then
                StatusText &= "Validation Errors Encountered:" & vbCrLf
                For Each s As String In updateDataCmd.ValidationErrors
                    StatusText &= " ! " & s & vbCrLf
                Next
                StatusText &= "No Update Performed." & vbCrLf & vbCrLf
                Return
            End If


            StatusText &= "Validation Successful." & vbCrLf


            Dim prefix As String = " ! "

            If updateDataCmd.Execute() Then

                updateDataCmd.OnExecuteSuccess()

                StatusText &= "Data Item(s) Updated:" & vbCrLf
                prefix = " + "

            End If


            For Each s As String In updateDataCmd.ExecutionLogItems
                StatusText &= prefix & s & vbCrLf
            Next

            StatusText &= vbCrLf
            Return
        End If
    End Sub
#End Region 'Methods


End Class

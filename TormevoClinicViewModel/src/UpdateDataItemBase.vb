' Shared base for administrative update commands. Each command carries the identifying IDs plus
' one date input and one string input. Validate adds messages to ValidationErrors and may fill
' IDs. Execute turns the fields into an UpdateDataItemRequest through GetUpdateDataItemRequest,
' and OnExecuteSuccess runs follow-up work. Commands in this code set IDs in Validate that Execute
' then sends, so Validate has to run first. GetCommandByEnum picks the concrete command for a
' permission code.
Imports Tormevo
Imports Tormevo.Clinic.ViewModel.UpdateDataItems
Imports Tormevo.Framework
Imports Tormevo.Clinic.ViewModel.UpdateDataItems.BindingClasses
Imports Tormevo.Model


''' <summary>
''' Base class for updating persisted data objects (eg tables) which involve administrative functions
''' </summary>
Public Class UpdateDataItemBase
    Implements IUpdateDataItemCommand

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The three lists start out empty, so derived classes add to them directly.
    ''' </summary>
    Public Property ValidationMessages As New List(Of String) Implements IUpdateDataItemCommand.ValidationMessages
    Public Property ValidationErrors As New List(Of String) Implements IUpdateDataItemCommand.ValidationErrors
    Public Property ExecutionLogItems As New List(Of String) Implements IUpdateDataItemCommand.ExecutionLogItems


    Public Property IndividualID As Integer Implements IUpdateDataItemCommand.IndividualID
    Public Property FamilyID As Integer Implements IUpdateDataItemCommand.FamilyID
    Public Property PregnancyID As Integer Implements IUpdateDataItemCommand.PregnancyID
    Public Property ApplicationID As Integer Implements IUpdateDataItemCommand.ApplicationID
    Public Property ParticipationID As Integer Implements IUpdateDataItemCommand.ParticipationID
    Public Property CertificationID As Integer Implements IUpdateDataItemCommand.CertificationID

    Public Property Date1Value As Nullable(Of Date) Implements IUpdateDataItemCommand.Date1Value
    Public Property Date1ValuePRE As Date Implements IUpdateDataItemCommand.Date1ValuePRE

    Public Property String1Value As String Implements IUpdateDataItemCommand.String1Value
    Public Property String1ValuePRE As String Implements IUpdateDataItemCommand.String1ValuePRE
    Public Property ParticipantName As String Implements IUpdateDataItemCommand.ParticipantName
    ''' <summary>
    ''' Set to True by derived commands whose combo choices depend on the participant.
    ''' </summary>
    Public Property RefreshComboBox1OnParticipantIDChange As Boolean Implements IUpdateDataItemCommand.RefreshComboBox1OnParticipantIDChange


    ''' <summary>
    ''' Items for ComboBox1. Empty in the base class.
    ''' </summary>
    ''' <remarks>
    ''' Your derived class should override this to supply its own choices
    ''' </remarks>
    Public Overridable Function GetComboBox1Items() As List(Of GeneralListItem) Implements IUpdateDataItemCommand.GetComboBox1Items
        Return New List(Of GeneralListItem)
    End Function

    Public Overridable Sub Validate() Implements IUpdateDataItemCommand.Validate
        ' do nothing in base class
    End Sub

    ''' <summary>
    ''' Returns False, so a command that does not override Execute reports failure.
    ''' </summary>
    Public Overridable Function Execute() As Boolean Implements IUpdateDataItemCommand.Execute
        'do nothing in base class
        Return False
    End Function

    Public Overridable Sub OnExecuteSuccess() Implements IUpdateDataItemCommand.OnExecuteSuccess
        'do nothing in base class
    End Sub

    ''' <summary>
    ''' Creates a new command on each call. A code with no matching case returns Nothing.
    ''' </summary>
    Public Function GetCommandByEnum(ByVal permissionCode As Integer) As IUpdateDataItemCommand
        Select Case permissionCode
            Case 200043
                Return New UpdateDataItemEstimatedDeliveryDate
                'add new commands here
            Case 200044
                Return New UpdateGender()
            Case 200045
                Return New DeletePregnancyHistory()
            Case 200046
                Return New UpdateApplicantCategory()
            Case 200047
                Return New UpdateDateOfBirth()
            Case 200048
                Return New DeleteParticipation()
            Case 200049
                Return New UpdateCertEndDate()
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Copies the six IDs, Date1Value, String1Value and ParticipantName into a fresh request, and
    ''' stores the alert enum as its Integer value in SystemAlertID. The PRE values and the combo
    ''' refresh flag are not part of the request.
    ''' </summary>
    Protected Function GetUpdateDataItemRequest(ByVal SystemAlertEnum As Model.SystemAlert) As UpdateDataItemRequest
        Dim request As New UpdateDataItemRequest
        request.IndividualID = Me.IndividualID
        request.FamilyID = Me.FamilyID
        request.PregnancyID = Me.PregnancyID
        request.ApplicationID = Me.ApplicationID
        request.ParticipationID = Me.ParticipationID
        request.CertificationID = Me.CertificationID
        request.SystemAlertID = CInt(SystemAlertEnum)

        request.Date1Value = Me.Date1Value
        request.String1Value = Me.String1Value
        request.ParticipantName = Me.ParticipantName

        Return request
    End Function

End Class

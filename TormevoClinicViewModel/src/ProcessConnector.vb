' View model for the connector drawn between process pictures. It works out line and text
' positions from `Width`, `TextBlockWidth` and `Height`. It picks arrowheads and corner names from
' the point and bend directions. It shows the group's result as a colour and a status code.
' Commands restart the group through the parent, raise `OnScheduleTask`, or open a
' `BatchFileProcessConfig` popup that shares this connector's message box view model.
Imports System.Windows
Imports System.Windows.Input

Public Class ProcessConnector
    Inherits ViewModelBase

#Region " Enums "

    ''' <summary>
    ''' Chooses the arrowheads: Left shows only the left one, Right only the right one, Both shows
    ''' both (see `LeftArrow`/`RightArrow`).
    ''' </summary>
    Enum ConnectorDirection
        Left
        Right
        Both
    End Enum

    ''' <summary>
    ''' Sets the sign of `BendAmount` and swaps the corner names and the text block top.
    ''' </summary>
    Enum BendDirection
        Up
        Down
    End Enum

#End Region ' Enums

#Region " Private Members "

    Private m_ProcessGroup As Model.BatchProcessGroup
    Private m_BatchGroup As Model.Lookup.BatchGroups
    ''' <summary>
    ''' Stored as a magnitude; the sign is applied on read from `DirectionToBend`.
    ''' </summary>
    Private m_BendAmount As Double = 0.8
    Private m_FileProcessConfigVM As BatchFileProcessConfig
    Private m_Parent As IProcessFlow
    ''' <summary>
    ''' One instance per connector, reused by every configuration popup it opens.
    ''' </summary>
    Private m_MessageBoxVM As New MessageBoxVM

#End Region 'Private Members

#Region " Public "

    Public Event OnScheduleTask(ByVal BatchGroup As Model.Lookup.BatchGroups)

#End Region ' Public 

#Region " Properties "

    ''' <summary>
    ''' Amount connector bends down to where it connects to the next process
    ''' </summary>
    Public Property BendAmount() As Double
        Get
            ' With the stored 0.8, Up returns 0.8 and Down returns -0.8.
            Return If(DirectionToBend = BendDirection.Up, m_BendAmount, -m_BendAmount)
        End Get
        Set(ByVal value As Double)
            ' Storing the absolute value means setting -0.5 stores 0.5; the sign can only come
            ' from `DirectionToBend`.
            m_BendAmount = Math.Abs(value)
        End Set
    End Property

    Public Property Name As String

    Public Property EditSettingsButtonVisible As Boolean = True

    Public Property DirectionToPoint As ConnectorDirection = ConnectorDirection.Right

    Public Property DirectionToBend As BendDirection = BendDirection.Up

    ''' <summary>
    ''' This and the layout values below are auto properties with no change notification, so the
    ''' derived positions are only recalculated when read.
    ''' </summary>
    Public Property TextBlockWidth As Double = 250

    Public Property TextBlockFrameWidth As Double = 300

    Public Property Height As Double = 100

    Public Property Width As Double = 600

    Public ReadOnly Property LineWidth As Double
        Get
            ' Splits the space left beside the text block into two equal lines; the defaults give
            ' (600 - 250) / 2 = 175.
            Return (Width - TextBlockWidth) / 2
        End Get
    End Property

    Public ReadOnly Property StatusIconStartPosition As Double
        Get
            ' With the defaults, 175 - 50 = 125, so the icon sits 50 units before the end of the
            ' left line.
            Return ((Width - TextBlockWidth) / 2) - 50
        End Get
    End Property

    Public ReadOnly Property SecondLineLeftPoint As Double
        Get
            ' With the defaults, 175 + 250 = 425, where the right line starts after the text
            ' block.
            Return LineWidth + TextBlockWidth
        End Get
    End Property

    Public ReadOnly Property TextBlockTopPoint As Double
        Get
            ' Up puts the text near the top at 5; Down puts it at `Height` (100 by default).
            Return If(DirectionToBend = BendDirection.Up, 5, Height)
        End Get
    End Property

    Public ReadOnly Property IsSuccessful() As Boolean?
        Get
            Return m_ProcessGroup.IsSuccessful
        End Get
    End Property

    Public ReadOnly Property ExecutedOnSchedule As Boolean
        Get
            Return m_ProcessGroup.ExecutedOnSchedule
        End Get
    End Property

    Public ReadOnly Property DisplayColor As String
        Get
            ' Uses the same rule as `ProcessStatus`: the first colour for failure, the second for
            ' success, the third when not run on schedule or the result is unknown.
            If (Me.ExecutedOnSchedule And Me.IsSuccessful.HasValue) Then
                If Me.IsSuccessful.Value = False Then
                    Return "#FFA3160F"
                Else
                    Return "#FF09740F"
                End If
            Else
                Return "#FF8B8584"
            End If
        End Get
    End Property

    Public ReadOnly Property ProcessStatus() As Integer?
        Get
            ' Same mapping as `ProcessCalcPicture`: 2 failure, 1 success, 0 otherwise.
            If (Me.ExecutedOnSchedule And Me.IsSuccessful.HasValue) Then
                If Me.IsSuccessful.Value = False Then
                    Return 2
                Else
                    Return 1
                End If
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property StartTime() As Date?
        Get
            Return m_ProcessGroup.ProcessStartDateTime
        End Get
    End Property

    Public ReadOnly Property EndTime() As Date?
        Get
            Return m_ProcessGroup.ProcessEndDateTime
        End Get
    End Property

    Public ReadOnly Property LeftArrow() As String
        Get
            ' Left arrowhead appears for Left and Both.
            If (DirectionToPoint = ConnectorDirection.Right) Then
                Return "NoArrow"
            Else
                Return "StealthArrow"
            End If
        End Get
    End Property

    Public ReadOnly Property RightArrow() As String
        Get
            ' Right arrowhead appears for Right and Both.
            If (DirectionToPoint = ConnectorDirection.Left) Then
                Return "NoArrow"
            Else
                Return "StealthArrow"
            End If
        End Get
    End Property

    Public ReadOnly Property LeftStartCorner() As String
        Get
            ' Up gives the left segment BottomLeft and the right segment TopLeft; Down swaps them.
            If (DirectionToBend = BendDirection.Up) Then
                Return "BottomLeft"
            Else
                Return "TopLeft"
            End If
        End Get
    End Property

    Public ReadOnly Property RightStartCorner() As String
        Get
            If (DirectionToBend = BendDirection.Up) Then
                Return "TopLeft"
            Else
                Return "BottomLeft"
            End If
        End Get
    End Property

    Public ReadOnly Property BatchGroup As Model.Lookup.BatchGroups
        Get
            Return m_BatchGroup
        End Get
    End Property

    Public Property FileProcessConfigVM As BatchFileProcessConfig
        Get
            Return m_FileProcessConfigVM
        End Get
        Set(ByVal value As BatchFileProcessConfig)
            m_FileProcessConfigVM = value
            ' Notifies so bindings move to the newly created popup view model.
            RaisePropertyChanged("FileProcessConfigVM")
        End Set
    End Property

    Public ReadOnly Property RestartProcessCommand As ICommand
        Get
            Return New Framework.RelayCommand(AddressOf OnRestartProcess)
        End Get
    End Property
#Region "ScheduleButton"
    Public ReadOnly Property ScheduleProcessCommand As ICommand
        Get
            Return New Framework.RelayCommand(AddressOf OnScheduleProcess)
        End Get
    End Property

    ''' <summary>
    ''' Unlike `ProcessCalcPicture`, nothing here sets it at construction, so the schedule button
    ''' starts hidden for every group.
    ''' </summary>
    Private Property m_IsScheduleCommandVisible As Boolean = False
    ''' <summary>
    ''' Pass Through from Security for Read/Write Scheduling
    ''' </summary>
    Public Property IsScheduleCommandVisible As Boolean
        Get
            Return Me.m_IsScheduleCommandVisible
        End Get
        Set(value As Boolean)
            Me.m_IsScheduleCommandVisible = value
            Me.RaisePropertyChanged("IsScheduleCommandVisible")
        End Set
    End Property

#End Region ' Schedule Button

    Public ReadOnly Property ConfigureProcessCommand As ICommand
        Get
            Return New Framework.RelayCommand(AddressOf OnConfigureProcess)
        End Get
    End Property

    Public Overrides Property PageIsReadOnly As Boolean
        Get
            ' Reads ignore the stored value and always ask `SecurityManager` for the `ProcessFlow`
            ' role.
            Return SecurityManager.IsReadOnly(Model.Security.Role.ProcessFlow, False)
        End Get
        Set(value As Boolean)
            MyBase.PageIsReadOnly = value
        End Set
    End Property


#End Region ' Properties

#Region " Constructors "

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="batchGroup">Batch File to process</param>
    ''' <param name="systemProcess">Process group to display</param>
    Public Sub New(ByVal batchGroup As Model.Lookup.BatchGroups, ByVal systemProcess As Model.BatchProcessGroup, ByVal parent As IProcessFlow)
        m_BatchGroup = batchGroup
        m_ProcessGroup = systemProcess
        ' `systemProcess` is dereferenced, so it must not be Nothing.
        Me.Name = systemProcess.Name
        m_Parent = parent
    End Sub

#End Region 'Constructor

    Private Sub OnConfigureProcess(ByVal o As Object)
        ' Put the shared message box on this view model first, so the popup created next uses the
        ' same instance.
        Me.MessageBoxVM = m_MessageBoxVM
        FileProcessConfigVM = New BatchFileProcessConfig(m_BatchGroup) With {.MessageBoxVM = Me.MessageBoxVM}

        ' Setting False before True makes the True assignment a change from False, even when the
        ' new view model starts with `ShowPopup` already True.
        FileProcessConfigVM.ShowPopup = False
        FileProcessConfigVM.ShowPopup = True
    End Sub

    Private Sub OnScheduleProcess(ByVal o As Object)
        ' The command parameter must be a boxed `BatchGroups` value, or `DirectCast` throws.
        RaiseEvent OnScheduleTask(DirectCast(o, Model.Lookup.BatchGroups))
    End Sub

    Private Sub OnRestartProcess(ByVal o As Object)
        If m_ProcessGroup.IsCurrentlyRunning Then
            ShowMessageBox(StringTable.ProcessPictures.RestartProcess, "Unable To Start Process", MessageBoxButton.OK, MessageBoxImage.Warning, Nothing, False)
        Else
            ' A connector built without a parent ignores the restart command.
            If m_Parent IsNot Nothing Then
                m_Parent.RestartProcess(DirectCast(o, Model.Lookup.BatchGroups), Nothing)
            End If
        End If
    End Sub


End Class

''' <summary>
''' Selector of the program (chart of accounts) levels of a fiscal year.
''' </summary>
Public Class ProgramLevel
    Inherits ViewModelBase

    Private m_FiscalYearID As Integer
    Private m_LevelInfos As List(Of Model.LevelInfo)
    Private ReadOnly m_SelectedLevelIDs(3) As Integer

    ''' <summary>A selector over the fiscal year's program levels; DisplayLevelsCode shows codes beside the names.</summary>
    Public Sub New(FiscalYearID As Integer, DisplayLevelsCode As Boolean, IsSubTotalEnabled As Boolean)
        Me.DisplayLevelsCode = DisplayLevelsCode
        Me.IsSubTotalEnabled = IsSubTotalEnabled
        Me.FiscalYearID = FiscalYearID
    End Sub

    Public Property DisplayLevelsCode As Boolean
    Public Property IsSubTotalEnabled As Boolean
    Public Property IsDefaultFocused As Boolean

    ''' <summary>Changing the fiscal year reloads its levels and clears the selection.</summary>
    Public Property FiscalYearID As Integer
        Get
            Return m_FiscalYearID
        End Get
        Set(value As Integer)
            m_FiscalYearID = value
            m_LevelInfos = Model.LevelInfo.GetLevelInfosbyFiscalYearId(value)
            Array.Clear(m_SelectedLevelIDs, 0, m_SelectedLevelIDs.Length)
            RaisePropertyChanged(NameOf(FiscalYearID), NameOf(SelectedLevel1ID), NameOf(SelectedLevel2ID), NameOf(SelectedLevel3ID), NameOf(SelectedLevel4ID), NameOf(LevelInfoID))
        End Set
    End Property

    Public Property SelectedLevel1ID As Integer
        Get
            Return m_SelectedLevelIDs(0)
        End Get
        Set(value As Integer)
            SelectLevel(0, value)
        End Set
    End Property

    Public Property SelectedLevel2ID As Integer
        Get
            Return m_SelectedLevelIDs(1)
        End Get
        Set(value As Integer)
            SelectLevel(1, value)
        End Set
    End Property

    Public Property SelectedLevel3ID As Integer
        Get
            Return m_SelectedLevelIDs(2)
        End Get
        Set(value As Integer)
            SelectLevel(2, value)
        End Set
    End Property

    Public Property SelectedLevel4ID As Integer
        Get
            Return m_SelectedLevelIDs(3)
        End Get
        Set(value As Integer)
            SelectLevel(3, value)
        End Set
    End Property

    ''' <summary>
    ''' The program level (LevelInfo) of the selected codes; 0 when the selection names none. A level
    ''' left at 0 matches a level info without that level.
    ''' </summary>
    Public ReadOnly Property LevelInfoID As Integer
        Get
            Dim match = m_LevelInfos.FirstOrDefault(Function(_L) Matches(_L.Level1ID, 0) AndAlso Matches(_L.Level2ID, 1) AndAlso Matches(_L.Level3ID, 2) AndAlso Matches(_L.Level4ID, 3))
            Return If(match Is Nothing OrElse m_SelectedLevelIDs(0) = 0, 0, match.ID)
        End Get
    End Property

    ''' <summary>Marks each level that the fiscal year uses but that is not selected.</summary>
    Public Sub ValidateAll()
        Dim names = {NameOf(SelectedLevel1ID), NameOf(SelectedLevel2ID), NameOf(SelectedLevel3ID), NameOf(SelectedLevel4ID)}
        For level As Integer = 0 To 3
            Dim index As Integer = level
            ClearValidationErrors(names(index))
            If m_SelectedLevelIDs(index) = 0 AndAlso m_LevelInfos.Any(Function(_L) _L.GetLevelID(index + 1).HasValue) Then
                AddValidationError(names(index), "Level " & (index + 1) & " is required.", MessageType.Erratum)
            End If
        Next
    End Sub

    Private Function Matches(LevelID As Integer?, Index As Integer) As Boolean
        Return LevelID.GetValueOrDefault() = m_SelectedLevelIDs(Index)
    End Function

    ''' <summary>Selecting a level clears the levels below it, as their codes depend on it.</summary>
    Private Sub SelectLevel(Index As Integer, LevelID As Integer)
        m_SelectedLevelIDs(Index) = LevelID
        For below As Integer = Index + 1 To 3
            m_SelectedLevelIDs(below) = 0
        Next
        RaisePropertyChanged(NameOf(SelectedLevel1ID), NameOf(SelectedLevel2ID), NameOf(SelectedLevel3ID), NameOf(SelectedLevel4ID), NameOf(LevelInfoID))
    End Sub

End Class

' Copies chart-of-accounts level entries from a chosen state fiscal year into the target year
' fixed at construction. Initialize fills PreviousYears with the current state fiscal year
' followed by earlier ones and preselects the first entry. The copy command validates first. It
' then saves each source entry whose LevelInfoString is absent from the target year, closes the
' popup, posts a status message and raises CodesCopied.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Model

Public Class ChartofAccountsCopyCodes
    Inherits ViewModelBase


    Public ReadOnly Property CopyCodesCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCopyCodes)
        End Get
    End Property
    Private m_SelectedToFiscalyearId As Integer
    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")


        End Set
    End Property
    Private m_SelectedFromYear As FiscalYearHelperClass
    Public Property SelectedFromYear As FiscalYearHelperClass
        Get
            Return m_SelectedFromYear
        End Get
        Set(value As FiscalYearHelperClass)
            m_SelectedFromYear = value
            RaisePropertyChanged("SelectedFromYear")
        End Set
    End Property

    Private Sub OnCopyCodes(value As Object)
        CheckPreSaveValidation()
        If (Me.IsValid = True) Then
            Dim levelinfos2Add As New List(Of LevelInfo)
            Dim FromyearLevelinfos As List(Of LevelInfo) = LevelInfo.GetLevelInfosbyFiscalYearId(SelectedFromYear.FiscalyearVM.ID)
            Dim ToyearLevelinfos As List(Of LevelInfo) = LevelInfo.GetLevelInfosbyFiscalYearId(m_SelectedToFiscalyearId)
            ' Entries are matched only by LevelInfoString. Example: source strings A, B, C against
            ' target A, C leave just B to add. Source entries are not checked against each other,
            ' so two source entries both named B would both be added.
            For Each fromyearLevelinfo As LevelInfo In FromyearLevelinfos
                Dim levelinforeplicated As Boolean = False
                For Each toyearlevelinfo As LevelInfo In ToyearLevelinfos
                    If fromyearLevelinfo.LevelInfoString = toyearlevelinfo.LevelInfoString Then
                        levelinforeplicated = True
                        Exit For
                    End If
                Next
                If levelinforeplicated = False Then
                    levelinfos2Add.Add(fromyearLevelinfo)
                End If
            Next
            For Each levelinfo2Add In levelinfos2Add
                Dim newtoyearlevelinfo As New LevelInfo
                ' This assignment replaces the freshly created instance with the source object.
                ' The next lines therefore change the loaded from-year object itself: ID becomes
                ' 0, the fiscal year switches to the target and IsCurrentFFY is cleared before
                ' Save.
                newtoyearlevelinfo = levelinfo2Add
                newtoyearlevelinfo.ID = 0
                newtoyearlevelinfo.FiscalYearID = m_SelectedToFiscalyearId
                newtoyearlevelinfo.IsCurrentFFY = False
                newtoyearlevelinfo.Save()
            Next
            ' This runs only after every save has returned; an exception from Save leaves the
            ' popup open and skips the message and the event.
            ShowPopup = False
            PostStatusMessage(StringTable.Finance.ChartofAccounts.InformationMessages.CopiedCodesSucessfully)
            RaiseEvent CodesCopied()

        Else
            ' Validation failed; the check below flags an empty SelectedFromYear, and nothing is
            ' read or saved.
            ShowValidationErrorSummaryPopup = True

        End If
    End Sub


    Public ReadOnly Property CopyCodesCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnCancel(value As Object)
        ShowPopup = False
    End Sub
    Private Sub Cancelconfirmation(args As MessageBoxButtonPressedEventArgs)

    End Sub

    Public Event CodesCopied()

    Private m_PreviousYears As ObservableCollection(Of FiscalYearHelperClass)
    Public Property PreviousYears As ObservableCollection(Of FiscalYearHelperClass)
        Get
            Return m_PreviousYears
        End Get
        Set(value As ObservableCollection(Of FiscalYearHelperClass))
            m_PreviousYears = value
            RaisePropertyChanged("PreviousYears")
        End Set
    End Property

    Private Sub Initialize()
        PreviousYears = New ObservableCollection(Of FiscalYearHelperClass)
        ' Index 0 is the current state fiscal year, so it becomes the default source; the earlier
        ' years follow in the order GetPreviousStateFiscalYears returns them.
        PreviousYears.Add(New FiscalYearHelperClass(FiscalYear.GetCurrent(YearTypeEnum.State)))
        For Each previousYear As FiscalYear In LevelInfo.GetPreviousStateFiscalYears()
            PreviousYears.Add(New FiscalYearHelperClass(previousYear))
        Next
        SelectedFromYear = PreviousYears(0)
    End Sub


    Public Sub New(selectedToFiscalYearId As Integer)
        Me.m_SelectedToFiscalyearId = selectedToFiscalYearId
        Initialize()

    End Sub
#Region "Validations"

    Public Overrides Sub CheckPreSaveValidation()
        ClearAllValidationErrors()
        If HasBeenValidated("SelectedFromYear") = False Then
            Me.Validate()
        End If
    End Sub


    Private Sub Validate()
        If SelectedFromYear Is Nothing Then
            AddValidationError("SelectedFromYear", StringTable.Finance.ChartofAccounts.ValidationErrors.YearEmpty, MessageType.Erratum)
        End If

    End Sub
#End Region


End Class

Public Class FiscalYearHelperClass
    Private m_Fiscalyear As FiscalYear

    Public Sub New(fiscalyear As FiscalYear)
        m_Fiscalyear = fiscalyear
    End Sub

    Public ReadOnly Property FiscalyearVM As FiscalYear
        Get
            Return m_Fiscalyear
        End Get

    End Property
    Public ReadOnly Property Year As Integer
        Get
            ' The year shown is the calendar year of EndDate, so a fiscal year spanning two
            ' calendar years shows the later one.
            Return m_Fiscalyear.EndDate.Year
        End Get
    End Property

End Class

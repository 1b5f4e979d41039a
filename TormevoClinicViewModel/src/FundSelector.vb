Imports Tormevo.Model
Imports Tormevo.Framework.PAF.Util

''' <summary>
''' Supports selecting a fund and fiscal year
''' </summary>
Public Class FundSelector
    Inherits ViewModelBase

    ''' <summary>
    ''' Class to contain the Agency ID and name
    ''' </summary>
    Public Class Agency
        ''' <summary>
        ''' Initialize a new Agency object
        ''' </summary>
        Public Sub New(ID As Integer, name As String, agencyType As AgencyTypeEnum)
            Me.ID = ID
            Me.Name = name
            Me.AgencyType = agencyType
        End Sub

        ''' <summary>
        ''' Whether it is a state or local agency
        ''' </summary>
        Public Enum AgencyTypeEnum
            State
            Local
        End Enum

        ''' <summary>
        ''' The PKey ID of the Agency
        ''' </summary>
        Public Property ID As Integer
        ''' <summary>
        ''' The name of the Agency
        ''' </summary>
        Public Property Name As String
        ''' <summary>
        ''' Whether this is a state or local Agency
        ''' </summary>
        Public Property AgencyType As AgencyTypeEnum
    End Class

    Private m_FundSelectionVisible As Boolean = True ''' Whether or not the FundSelection is visible
    Private m_AgencySelectionVisible As Boolean = True ''' Whether or not the AgencySelection is visible
    Private m_FiscalYearSelectionVisible As Boolean = True ''' Whether or not the FiscalYear Selection is visible
    Private m_Funds As Dictionary(Of Integer, String)  ''' List of Funds to be displayed in the ComboBox
    Private m_SelectedFundID As Integer ''' The ID of the Selected Fund
    Private m_SelectedFiscalYearLabelvisible As Boolean = False
    Private m_SelectedStatefiscalYear As FiscalYear
    Private m_FiscalYearTypesVisible As Boolean

    ''' <summary>
    ''' Raised if the SelectedFund, Agency, FiscalYearType, or Year changes
    ''' </summary>
    Public Event FundSelectorChanged()

    ''' <summary>
    ''' Get/Set whether fiscal year should be enabled
    ''' </summary>
    Public Overridable Property IsFiscalYearEnabled As Boolean = True

    ''' <summary>
    ''' Get/Set whether Agency should be enabled
    ''' </summary>
    Public Overridable Property IsAgencySelectionEnabled As Boolean = True

    ''' <summary>
    ''' Get/Set whether Fund should be enabled
    ''' </summary>
    Public Overridable Property IsFundSelectionEnabled As Boolean = True
    ''' <summary>
    ''' Get/Set Whether Fund is focused Element
    ''' </summary>
    Public Overridable Property IsFundFocusedElement As Boolean = False

    ''' <summary>
    ''' Get/Set SelectedStatefiscalYear
    ''' </summary>
    Public Property SelectedStatefiscalYear As FiscalYear
        Get
            Return m_SelectedStatefiscalYear
        End Get
        Set(ByVal value As FiscalYear)
            m_SelectedStatefiscalYear = value
            RaisePropertyChanged("SelectedStatefiscalYear")
        End Set
    End Property
    ''' <summary>
    ''' Get/Set FiscalYearTypes Visibility
    ''' </summary>
    Public Property FiscalYearTypesVisible As Boolean
        Get
            Return m_FiscalYearTypesVisible
        End Get
        Set(ByVal value As Boolean)
            m_FiscalYearTypesVisible = value
            RaisePropertyChanged("FiscalYearTypesVisible")
        End Set
    End Property
    ''' <summary>
    ''' Get/Set SelectedFiscalYearLabelvisible
    ''' </summary>
    Public Property SelectedFiscalYearLabelvisible As Boolean
        Get
            Return m_SelectedFiscalYearLabelvisible
        End Get
        Set(ByVal value As Boolean)
            m_SelectedFiscalYearLabelvisible = value
            RaisePropertyChanged("SelectedFiscalYearLabelvisible")
        End Set
    End Property

    ''' <summary>
    ''' Get/set the list of funds
    ''' </summary>
    Public Property Funds As Dictionary(Of Integer, String)
        Get
            If (m_Funds Is Nothing) Then
                ' Loaded on first read and cached. Assigning Nothing makes the next read reload
                ' from Fund.GetAllFunds. ToDictionary throws if two funds share an ID.
                m_Funds = Fund.GetAllFunds().ToDictionary(Function(f) f.ID, Function(f) f.Name)
            End If
            Return m_Funds
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            m_Funds = value
        End Set
    End Property

    ''' <summary>
    ''' Get/set the selected fundID
    ''' </summary>
    Public Property SelectedFundID As Integer
        Get
            ' Zero or a negative ID means no fund is chosen, so the first fund enumerated stands
            ' in. An empty Funds gives key 0.
            If m_SelectedFundID > 0 Then
                Return m_SelectedFundID
            Else
                Return Funds.FirstOrDefault.Key
            End If
        End Get
        Set(ByVal value As Integer)
            m_SelectedFundID = value
            ' SelectedFundName is derived from the ID, so both are raised together.
            RaisePropertyChanged("SelectedFundID", "SelectedFundName")

            RaiseEvent FundSelectorChanged()
        End Set
    End Property

    ''' <summary>
    ''' Get the Selectedfund name from the SelectedfundID
    ''' </summary>
    Public ReadOnly Property SelectedFundName As String
        Get
            ' Throws if SelectedFundID is not a key of Funds, for example when Funds is empty or
            ' SetSelectedFund was given an ID that was never loaded.
            Return Funds(SelectedFundID)
        End Get
    End Property

    ''' <summary>
    ''' whether or not the FundSelection is visible
    ''' </summary>
    Public Property FundSelectionVisible As Boolean
        Get
            Return m_FundSelectionVisible
        End Get
        Set(value As Boolean)
            m_FundSelectionVisible = value
            RaisePropertyChanged("FundSelectionVisible")
        End Set
    End Property

    Private m_Agencies As List(Of Agency) ''' List of Agencies to be displayed in the ComboBox
    Private m_SelectedAgency As Agency ''' The Selected Agency


    ''' <summary>
    ''' Get the list of Agencies
    ''' </summary>
    Public ReadOnly Property Agencies As List(Of Agency)
        Get
            Return m_Agencies
        End Get
    End Property

    ''' <summary>
    ''' Get/set the selected agency
    ''' </summary>
    Public Property SelectedAgency As Agency
        Get
            If m_SelectedAgency IsNot Nothing Then
                Return m_SelectedAgency
            Else
                ' Falls back to the first agency, which is a state agency when any exist because
                ' SetAgencies adds those first. Returns Nothing when the list is empty.
                Return Agencies.FirstOrDefault
            End If
        End Get
        Set(ByVal value As Agency)
            m_SelectedAgency = value
            RaisePropertyChanged("SelectedAgency")

            RaiseEvent FundSelectorChanged()
        End Set
    End Property

    ''' <summary>
    ''' Whether or not the AgencySelection is visible
    ''' </summary>
    Public Property AgencySelectionVisible As Boolean
        Get
            Return m_AgencySelectionVisible
        End Get
        Set(value As Boolean)
            m_AgencySelectionVisible = value
            RaisePropertyChanged("AgencySelectionVisible")
        End Set
    End Property

    Private m_FiscalYearTypes As List(Of String) ''' List of FiscalYearTypes (FFY,SFY,CFY) to be displayed in the ComboBox
    Private m_SelectedFiscalYearType As YearTypeEnum ''' The selected FiscalYearType

    ''' <summary>
    ''' Get the list of FiscalYearTypes
    ''' </summary>
    Public ReadOnly Property FiscalYearTypes As List(Of String)
        Get
            ' Built once, so configuration changes after the first read are not picked up.
            If m_FiscalYearTypes Is Nothing Then
                m_FiscalYearTypes = New List(Of String) From {"FFY", "SFY", "Calendar"}
                ' The "Agency FY" choice is offered only when the configured state FIPS code is
                ' 37.
                If (SystemConfiguration.Current.StateFipsCode = 37) Then
                    m_FiscalYearTypes.Add("Agency FY")
                End If
            End If
            Return m_FiscalYearTypes
        End Get
    End Property

    ''' <summary>
    ''' Get/Set SelectedFiscalYearType
    ''' </summary>
    Public Property SelectedFiscalYearType As String
        Get
            ' These strings must match FiscalYearTypes and the setter's cases. An unmapped enum
            ' value shows as "FFY".
            Select Case m_SelectedFiscalYearType
                Case YearTypeEnum.FFY
                    Return "FFY"
                Case YearTypeEnum.SFY
                    Return "SFY"
                Case YearTypeEnum.CFY
                    Return "Calendar"
                Case YearTypeEnum.IndianaFY
                    Return "Agency FY"
                Case Else
                    Return "FFY"
            End Select
        End Get
        Set(ByVal value As String)
            ' Any unrecognized string, including Nothing, selects FFY.
            Select Case value
                Case "FFY"
                    m_SelectedFiscalYearType = YearTypeEnum.FFY
                Case "SFY"
                    m_SelectedFiscalYearType = YearTypeEnum.SFY
                Case "Calendar"
                    m_SelectedFiscalYearType = YearTypeEnum.CFY
                Case "Agency FY"
                    m_SelectedFiscalYearType = YearTypeEnum.IndianaFY
                Case Else
                    m_SelectedFiscalYearType = YearTypeEnum.FFY
            End Select
            ' Order matters. The field is set first because both helpers read it. The fiscal year
            ' is looked up with the current year before SetFiscalYears rebuilds the list and
            ' clamps the year. A clamp goes through the SelectedYear setter, which looks the
            ' fiscal year up again.
            SetSelectedFiscalYear()
            SetFiscalYears()

            RaisePropertyChanged("SelectedFiscalYearType")
            RaiseEvent FundSelectorChanged()
        End Set
    End Property

    Private m_FiscalYears As List(Of Integer) ''' List of Years in which to display in the selected FiscalYear
    Private m_SelectedYear As Integer ''' The selected Year
    Private m_FirstFiscalYearSelection As Integer?
    Private m_LastFiscalYearSelection As Integer?

    ''' <summary>
    ''' get/set the list of FiscalYears
    ''' </summary>
    Public Property FiscalYears As List(Of Integer)
        Get
            Return m_FiscalYears
        End Get
        Set(ByVal value As List(Of Integer))
            m_FiscalYears = value
            RaisePropertyChanged("FiscalYears")
        End Set
    End Property
    ''' <summary>
    ''' Get/set SelectedYear
    ''' </summary>
    Public Property SelectedYear As Integer
        Get
            Return m_SelectedYear
        End Get
        Set(ByVal value As Integer)
            ' No PropertyChanged is raised here. SetSelectedFiscalYear goes through the
            ' SelectedFiscalYear setter, which raises SelectedYear and may overwrite this field
            ' with the found year's end year.
            m_SelectedYear = value
            SetSelectedFiscalYear()

            RaiseEvent FundSelectorChanged()
        End Set
    End Property

    ''' <summary>
    ''' Whether or not the FiscalYear Selection is visible
    ''' </summary>
    Public Property FiscalYearSelectionVisible As Boolean
        Get
            Return m_FiscalYearSelectionVisible
        End Get
        Set(value As Boolean)
            m_FiscalYearSelectionVisible = value
            RaisePropertyChanged("FiscalYearSelectionVisible")
        End Set
    End Property

    Private m_SelectedFiscalYear As FiscalYear
    ''' <summary>
    ''' Gets or sets the SelectedFiscalYear hosted by the FundSelector AS A FiscalYear object
    ''' </summary>
    Public Property SelectedFiscalYear As FiscalYear
        Get
            Return m_SelectedFiscalYear
        End Get
        Set(value As FiscalYear)
            m_SelectedFiscalYear = value
            If value IsNot Nothing Then
                ' A fiscal year is identified by the calendar year it ends in. One running from
                ' October 2020 to September 2021 gives SelectedYear 2021.
                m_SelectedYear = value.EndDate.Year
                ' The type comes from the object, so assigning a fiscal year of another type also
                ' switches SelectedFiscalYearType.
                m_SelectedFiscalYearType = value.YearTypeID
                ' Also tracks the state fiscal year ending in the same calendar year, whatever
                ' type is selected.
                SelectedStatefiscalYear = FiscalYear.GetFiscalYear(m_SelectedFiscalYear.EndDate.Year, YearTypeEnum.SFY)

            End If
            ' Raised even when value is Nothing, which leaves year and type as they were.
            RaisePropertyChanged("SelectedYear", "SelectedFiscalYearType")
        End Set
    End Property

    ''' <summary>
    ''' Gets the start date from the selected Fiscal Year. If no Fiscal Year is selected, will return the first day of the selected year.
    ''' </summary>
    Public ReadOnly Property FiscalYearStartDate As Date
        Get
            If SelectedFiscalYear IsNot Nothing Then
                Return SelectedFiscalYear.StartDate
            Else
                ' Without a fiscal year the bounds are the calendar year. SelectedYear 2023 gives
                ' 1 Jan 2023 to 31 Dec 2023.
                Return New Date(SelectedYear, 1, 1)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets the end date from the selected Fiscal Year. If no Fiscal Year is selected, will return the last day of the selected year.
    ''' </summary>
    Public ReadOnly Property FiscalYearEndDate As Date
        Get
            If SelectedFiscalYear IsNot Nothing Then
                Return SelectedFiscalYear.EndDate
            Else
                Return New Date(SelectedYear, 12, 31)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Initializes a fund selection component
    ''' </summary>
    ''' <param name="appPermissionCode">The permission code used to load the user's agencies</param>
    Public Sub New(appPermissionCode As Integer)
        ' Assigned first because SetAgencies loads agencies with this code.
        Me.AppPermissionCode = appPermissionCode
        ' Set on the field rather than the property, so no FundSelectorChanged is raised while
        ' building. SetFiscalYears then clamps it into the loaded range.
        m_SelectedYear = TormevoDate.Year
        SetFiscalYears()

        ' The default fiscal year is the state one for FIPS code 37 and the federal one otherwise.
        ' Assigning it also sets the year and type from the returned object.
        If (SystemConfiguration.Current.StateFipsCode = 37) Then
            SelectedFiscalYear = FiscalYear.GetCurrent(YearTypeEnum.SFY)
        Else
            SelectedFiscalYear = FiscalYear.GetCurrent(YearTypeEnum.FFY)
        End If
        FiscalYearTypesVisible = True
        SetAgencies()
    End Sub
    ''' <summary>
    ''' Overload of Constructors taking an additional variable "showStateFiscalYearOnly"
    ''' </summary>
    ''' <param name="appPermissionCode">The permission code used to load the user's agencies</param>
    ''' <param name="showStateFiscalYearOnly">Whether only the state fiscal year is shown</param>
    Public Sub New(appPermissionCode As Integer, showStateFiscalYearOnly As Boolean)
        Me.AppPermissionCode = appPermissionCode

        m_SelectedYear = TormevoDate.Year

        ' The type setter already rebuilds the year list and looks up a fiscal year. The later
        ' SelectedFiscalYear assignment then replaces year and type with the current state fiscal
        ' year's.
        If (SystemConfiguration.Current.StateFipsCode = 37) Then
            SelectedFiscalYearType = "Agency FY"
        Else
            SelectedFiscalYearType = "SFY"
        End If

        SetFiscalYears()
        SelectedFiscalYear = FiscalYear.GetCurrent(YearTypeEnum.SFY)
        ' This overload shows only the fiscal year label; the type, fund and agency pickers are
        ' hidden.
        FiscalYearTypesVisible = False
        SelectedFiscalYearLabelvisible = True
        FundSelectionVisible = False
        AgencySelectionVisible = False
        SetAgencies()
    End Sub

    ''' <summary>
    ''' Sets the SelectedFund
    ''' </summary>
    ''' <param name="ID">The Id of the Fund to set</param>
    Public Sub SetSelectedFund(ID As Integer)
        ' Unlike the SelectedFundID setter, this raises no FundSelectorChanged, and the ID is not
        ' checked against Funds.
        m_SelectedFundID = ID
        RaisePropertyChanged("SelectedFundID", "SelectedFundName")
    End Sub

    ''' <summary>
    ''' Sets the SelectedAgency
    ''' </summary>
    ''' <param name="ID">The Id of the Agency to set</param>
    Public Sub SetSelectedAgency(ID As Integer, state As Boolean)
        ' With no agencies loaded, the current selection is kept.
        If Agencies Is Nothing OrElse Agencies.Count = 0 Then Return
        ' State and local agencies come from separate sources, so both the ID and the type must
        ' match. No match stores Nothing, and the getter then falls back to the first agency. More
        ' than one match throws. No FundSelectorChanged is raised.
        m_SelectedAgency = Agencies.Where(Function(_Agency) _Agency.ID = ID And _Agency.AgencyType = If(state, Agency.AgencyTypeEnum.State, Agency.AgencyTypeEnum.Local)).SingleOrDefault()
        RaisePropertyChanged("SelectedAgency")
    End Sub

    ''' <summary>
    ''' Sets the list of fiscal years in the fund selector based on the currently selected fiscal year type.
    ''' Also attempts to set the currently selected year to a value in the list of years.  If the selected
    ''' year is not in the list, the smallest or largest fiscal year is selected.
    ''' </summary>
    Private Sub SetFiscalYears()

        ' Compares display strings, so the type field must already be set.
        If SelectedFiscalYearType = "FFY" Then
            ' Years are listed newest first, each as the calendar year its period ends in.
            FiscalYears = FiscalYear.GetFederal() _
                .OrderByDescending(Function(_Year) _Year.EndDate) _
                .Select(Function(_Year) _Year.EndDate.Year) _
                .ToList()
        ElseIf SelectedFiscalYearType = "SFY" Then
            FiscalYears = FiscalYear.GetState() _
                .OrderByDescending(Function(_Year) _Year.EndDate) _
                .Select(Function(_Year) _Year.EndDate.Year) _
                .ToList()
        ElseIf SelectedFiscalYearType = "Agency FY" Then
            FiscalYears = FiscalYear.GetAgency() _
                .OrderByDescending(Function(_Year) _Year.EndDate) _
                .Select(Function(_Year) _Year.EndDate.Year) _
                .ToList()
        Else
            FiscalYears = FiscalYear.GetCalendar() _
                .OrderByDescending(Function(_Year) _Year.EndDate) _
                .Select(Function(_Year) _Year.EndDate.Year) _
                .ToList()
        End If

        ' Setting the selected year may throw an exception if the year is not in the list. If this happens, swallow the exception.
        Try
            ' Only out-of-range years move, to the nearest end, and the move raises
            ' FundSelectorChanged through the setter. A year inside the range but missing from the
            ' list is kept. An empty list makes Max throw, which is caught and leaves the year
            ' unchanged.
            If SelectedYear > FiscalYears.Max Then
                SelectedYear = FiscalYears.Max()
            ElseIf SelectedYear < FiscalYears.Min() Then
                SelectedYear = FiscalYears.Min()
            End If
        Catch

        End Try
    End Sub
    ''' <summary>
    ''' Sets the SelectedFiscalYear from the selected year and fiscal year type.
    ''' </summary>
    Private Sub SetSelectedFiscalYear()
        ' Uses the stored enum rather than the display string, so "Agency FY" is looked up as
        ' IndianaFY.
        SelectedFiscalYear = FiscalYear.GetFiscalYear(SelectedYear, m_SelectedFiscalYearType)
    End Sub

    ''' <summary>
    ''' Set list of agencies which the app user has permissions to
    ''' </summary>
    Private Sub SetAgencies()
        '  Dont load again if already loaded
        If m_Agencies Is Nothing OrElse Not m_Agencies.Any() Then
            ' Loaded only while the list is missing or empty. State agencies are added before
            ' local ones, which decides the SelectedAgency fallback.
            m_Agencies = New List(Of Agency)
            ' Requires AppUser.LoggedInUser to be set.
            For Each stAgency In AppUser.GetStateAgenciesByAppUserAppPermissionCode(AppUser.LoggedInUser.ID, AppPermissionCode)
                m_Agencies.Add(New Agency(stAgency.ID, stAgency.StateAgencyName, Agency.AgencyTypeEnum.State))
            Next
            For Each locAgency In AppUser.GetLocalAgenciesByAppUserAppPermissionCode(AppUser.LoggedInUser.ID, AppPermissionCode)
                m_Agencies.Add(New Agency(locAgency.ID, locAgency.DisplayName, Agency.AgencyTypeEnum.Local))
            Next
        End If
    End Sub
End Class

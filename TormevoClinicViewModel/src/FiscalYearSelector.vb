' Lets a view pick a year kind and then a year, and resolves that pair to one FiscalYear record.
' All records are loaded once into m_AllFiscalYears when the object is built. LoadFiscalYears
' filters them by the type ID that matches the chosen kind string and fills FiscalYears with their
' end years, newest first. Changing SelectedFiscalYearType reloads that list. SelectedFiscalYear
' then looks up the single record whose type ID and year match the current kind and SelectedYear.
' The kind strings in FiscalYearTypes, LoadFiscalYears and SelectedFiscalYear must be spelled the
' same, or lookups fall to their default branches.
Imports Tormevo.Model

Public Class FiscalYearSelector : Inherits ViewModelBase

    Private m_ShowFiscalYearType As Boolean = True
    Private m_FiscalYearTypes As IList(Of String)
    ''' <summary>
    ''' Starts as FFY, so the parameterless constructor lists type-1 years.
    ''' </summary>
    Private m_SelectedFiscalYearType As String = "FFY"
    Private m_FiscalYears As IList(Of Integer)
    Private m_SelectedYear As Integer
    ''' <summary>
    ''' The field initializer runs before the constructor body, so LoadFiscalYears already has the
    ''' full record list when New calls it.
    ''' </summary>
    Private m_AllFiscalYears As IList(Of FiscalYear) = FiscalYear.GetAllFiscalYears()


    Public Sub New()
        LoadFiscalYears()
    End Sub

    Public Sub New(ByVal ShowFiscalYearType As Boolean)
        ' Chains to New() first, so the year list is already loaded before the flag is stored.
        Me.New()
        m_ShowFiscalYearType = ShowFiscalYearType
    End Sub


    ''' <summary>
    ''' Gets a list of the different fiscalyear (Federal or state) and calendar year options
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FiscalYearTypes As IList(Of String)
        Get
            ' Built once and cached. The configuration is read only on the first get, so a later
            ' change to it does not alter the list.
            If m_FiscalYearTypes Is Nothing Then
                m_FiscalYearTypes = New List(Of String)
                ' The extra agency option is added at the front of the list only when the
                ' configured state code equals 37.
                If SystemConfiguration.Current.StateFipsCode = 37 Then
                    m_FiscalYearTypes.Add("Agency FY")
                End If
                m_FiscalYearTypes.Add("FFY")         'federal fiscal year
                m_FiscalYearTypes.Add("SFY")         'state fiscal year
                m_FiscalYearTypes.Add("Calendar")    'calendar year
            End If
            Return m_FiscalYearTypes
        End Get
    End Property


    Public Property SelectedFiscalYearType As String
        Get
            Return m_SelectedFiscalYearType
        End Get
        Set(value As String)
            m_SelectedFiscalYearType = value
            ' LoadFiscalYears sets SelectedYear to the newest year of the new kind. The next line
            ' then assigns 0, so SelectedYear ends as 0 after any type change.
            LoadFiscalYears()
            SelectedYear = 0
        End Set
    End Property


    Public Property FiscalYears As IList(Of Integer)
        Get
            Return m_FiscalYears
        End Get
        Set(value As IList(Of Integer))
            m_FiscalYears = value
            RaisePropertyChanged("FiscalYears")
        End Set
    End Property


    Public Property SelectedYear As Integer
        Get
            Return m_SelectedYear
        End Get
        Set(value As Integer)
            m_SelectedYear = value
            RaisePropertyChanged("SelectedYear")
        End Set
    End Property

    Public ReadOnly Property SelectedFiscalYear As FiscalYear
        Get
            If SelectedFiscalYearType = "FFY" Then
                ' SingleOrDefault gives Nothing when no record matches, for example when
                ' SelectedYear is 0. It throws if two records of one type share the year.
                Return m_AllFiscalYears.Where(Function(_Year) _Year.EndDate.Year = SelectedYear AndAlso _Year.YearTypeID = 1).SingleOrDefault()
            ElseIf SelectedFiscalYearType = "SFY" Then
                Return m_AllFiscalYears.Where(Function(_Year) _Year.EndDate.Year = SelectedYear AndAlso _Year.YearTypeID = 2).SingleOrDefault()
            ElseIf SelectedFiscalYearType = "Calendar" Then
                ' Calendar years match on the start year; every other kind matches on the end
                ' year.
                Return m_AllFiscalYears.Where(Function(_Year) _Year.StartDate.Year = SelectedYear AndAlso _Year.YearTypeID = 3).SingleOrDefault()
            ElseIf SelectedFiscalYearType = "Agency FY" Then
                Return m_AllFiscalYears.Where(Function(_Year) _Year.EndDate.Year = SelectedYear AndAlso _Year.YearTypeID = 4).SingleOrDefault()
            Else
                Return Nothing
            End If
        End Get
    End Property


    Private Sub LoadFiscalYears()
        ' Any kind other than FFY, SFY or Agency FY, including Calendar, falls to the type-3
        ' branch.
        If SelectedFiscalYearType = "FFY" Then
            ' Sorting by end date descending puts the most recent year first. There is no
            ' Distinct, so two records ending in the same year give that year twice.
            FiscalYears = m_AllFiscalYears.Where(Function(_Year) _Year.YearTypeID = 1).OrderByDescending(Function(_Year) _Year.EndDate).Select(Function(_Year) _Year.EndDate.Year).ToList()
        ElseIf SelectedFiscalYearType = "SFY" Then
            FiscalYears = m_AllFiscalYears.Where(Function(_Year) _Year.YearTypeID = 2).OrderByDescending(Function(_Year) _Year.EndDate).Select(Function(_Year) _Year.EndDate.Year).ToList()
        ElseIf SelectedFiscalYearType = "Agency FY" Then
            FiscalYears = m_AllFiscalYears.Where(Function(_Year) _Year.YearTypeID = 4).OrderByDescending(Function(_Year) _Year.EndDate).Select(Function(_Year) _Year.EndDate.Year).ToList()
        Else
            FiscalYears = m_AllFiscalYears.Where(Function(_Year) _Year.YearTypeID = 3).OrderByDescending(Function(_Year) _Year.EndDate).Select(Function(_Year) _Year.EndDate.Year).ToList()
        End If
        ' When no records exist for the kind, SelectedYear keeps its previous value.
        If (FiscalYears IsNot Nothing AndAlso FiscalYears.Count > 0) Then
            SelectedYear = FiscalYears(0)
        End If
    End Sub
End Class

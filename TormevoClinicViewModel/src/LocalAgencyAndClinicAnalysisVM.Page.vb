''' <summary>
''' The page's inputs: the dates, the local agencies and clinics of the signed-in user's state agency to
''' choose from, and the report that RunCommand runs over the chosen ones.
''' </summary>
Partial Public Class LocalAgencyAndClinicAnalysisVM

    ''' <summary>The five report generators, by name.</summary>
    Public ReadOnly Property Reports As String() = {"NoShowRates", "RatioOfInfantsToParticipants", "RatioOfFormulaIssuanceToPostPartumWomen", "RatioOfNoIncomeToTotalCerts", "BenefitIssuanceOutsideNormalHoursOfOperation"}
    ''' <summary>
    ''' OnRun matches this value exactly against the names in Reports, and its Select Case has no
    ''' Else, so a value outside that list runs no report.
    ''' </summary>
    Public Property SelectedReport As String = "NoShowRates"
    ''' <summary>
    ''' Two months before today gives three monthly points: DateDiff counts 2 month boundaries, and
    ''' the generators loop 0 To 2.
    ''' </summary>
    Public Property StartDate As Date = Tormevo.Model.TormevoDate.Today.Date.AddMonths(-2)
    Public Property EndDate As Date = Tormevo.Model.TormevoDate.Today.Date
    Public ReadOnly Property LocalAgencies As List(Of SelectItem)
    Public ReadOnly Property Clinics As List(Of SelectItem)

    ''' <summary>
    ''' Local agencies are limited to the signed-in user's state agency and sorted by name. Clinics
    ''' are then kept only if their LocalAgencyID is one of those agencies, and are sorted by clinic
    ''' name.
    ''' </summary>
    Public Sub New()
        Dim StateAgencyID As Integer = Tormevo.Model.AppUser.SelectedStateAgency.ID
        Dim _LocalAgencies = AppUserSearch.LocalAgencyNamesAndAlternateIds.Where(Function(_Item) _Item.StateAgencyID = StateAgencyID).OrderBy(Function(_Item) _Item.LocalAgencyName).ToList()
        LocalAgencies = _LocalAgencies.Select(Function(_Item) New SelectItem(_Item.ID, _Item.LocalAgencyName, "LocalAgency")).ToList()
        Dim LocalAgencyIDs As List(Of Integer) = _LocalAgencies.Select(Function(_Item) _Item.ID).ToList()
        Clinics = AppUserSearch.ClinicNamesAndAlternateIds.Where(Function(_Item) LocalAgencyIDs.Contains(_Item.LocalAgencyID)).OrderBy(Function(_Item) _Item.ClinicName).
            Select(Function(_Item) New SelectItem(_Item.ID, _Item.ClinicName, "Clinic")).ToList()
    End Sub

    Public ReadOnly Property RunCommand As ICommand
        Get
            ' Each read of the property builds a new command that has only an execute action.
            Return New RelayCommand(AddressOf OnRun)
        End Get
    End Property

    ''' <summary>Runs the chosen report over the checked local agencies and clinics.</summary>
    Private Sub OnRun(Parameter As Object)
        ' The checked items are read at run time. With nothing checked, NoShowRates and
        ' BenefitIssuanceOutsideNormalHoursOfOperation still add the statewide average series.
        Dim ChosenAgencies As List(Of SelectItem) = LocalAgencies.Where(Function(_Item) _Item.IsSelected).ToList()
        Dim ChosenClinics As List(Of SelectItem) = Clinics.Where(Function(_Item) _Item.IsSelected).ToList()
        Select Case SelectedReport
            Case "NoShowRates" : NoShowRates(StartDate, EndDate, ChosenAgencies, ChosenClinics)
            Case "RatioOfInfantsToParticipants" : RatioOfInfantsToParticipants(StartDate, EndDate, ChosenAgencies, ChosenClinics)
            Case "RatioOfFormulaIssuanceToPostPartumWomen" : RatioOfFormulaIssuanceToPostPartumWomen(StartDate, EndDate, ChosenAgencies, ChosenClinics)
            Case "RatioOfNoIncomeToTotalCerts" : RatioOfNoIncomeToTotalCerts(StartDate, EndDate, ChosenAgencies, ChosenClinics)
            Case "BenefitIssuanceOutsideNormalHoursOfOperation" : BenefitIssuanceOutsideNormalHoursOfOperation(StartDate, EndDate, ChosenAgencies, ChosenClinics)
        End Select
    End Sub

End Class

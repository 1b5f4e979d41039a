''' <summary>
''' The chart state the report generators fill (series, axis format, scope) and the clinic look-ups
''' they chart by.
''' </summary>
Partial Public Class LocalAgencyAndClinicAnalysisVM

    Private m_ReportDataSet As ObservableCollection(Of ReportResults)
    Private m_YAxisFormat As String
    Private m_StateScope As Boolean
    Private m_LocalScope As Boolean

    ''' <summary>The series of the chart; each generator starts a new collection.</summary>
    Public Property ReportDataSet As ObservableCollection(Of ReportResults)
        Get
            Return m_ReportDataSet
        End Get
        Set(value As ObservableCollection(Of ReportResults))
            m_ReportDataSet = value
            RaisePropertyChanged("ReportDataSet")
        End Set
    End Property

    Public Property YAxisFormat As String
        Get
            Return m_YAxisFormat
        End Get
        Set(value As String)
            m_YAxisFormat = value
            RaisePropertyChanged("YAxisFormat")
        End Set
    End Property

    ''' <summary>The selected clinics are charted as one series.</summary>
    Public Property StateScope As Boolean
        Get
            Return m_StateScope
        End Get
        Set(value As Boolean)
            m_StateScope = value
            RaisePropertyChanged("StateScope")
        End Set
    End Property

    ''' <summary>One series per selected local agency.</summary>
    Public Property LocalScope As Boolean
        Get
            Return m_LocalScope
        End Get
        Set(value As Boolean)
            m_LocalScope = value
            RaisePropertyChanged("LocalScope")
        End Set
    End Property

    ''' <summary>The shell's dispatcher, which owns the bound ReportDataSet.</summary>
    Private ReadOnly Property UIDispatcher As Windows.Threading.Dispatcher
        Get
            Return Shell.UIDispatcher
        End Get
    End Property

    ''' <summary>
    ''' Gives every series its own color, by its place in ReportDataSet, so the state average
    ''' (always first) keeps the same color from run to run. The palette repeats past its end.
    ''' </summary>
    Private Sub ChooseColor()
        Dim Palette As Windows.Media.Color() = {Windows.Media.Colors.Black, Windows.Media.Colors.Blue, Windows.Media.Colors.Red,
            Windows.Media.Colors.Green, Windows.Media.Colors.Orange, Windows.Media.Colors.Purple, Windows.Media.Colors.Brown,
            Windows.Media.Colors.Teal, Windows.Media.Colors.Magenta, Windows.Media.Colors.Olive}
        For i As Integer = 0 To ReportDataSet.Count - 1
            ReportDataSet(i).Color = Palette(i Mod Palette.Length)
        Next
    End Sub

    ''' <summary>Every clinic under the signed-in user's state agency, deduplicated and sorted.</summary>
    Private Function GetAllClinicIDsUnderStateAgency() As List(Of Integer)
        Dim LocalAgencyIDs As List(Of Integer) = Model.LocalAgency.GetLocalAgenciesByStateAgencyID(Model.AppUser.SelectedStateAgency.ID).Select(Function(_LA) _LA.ID).Distinct().ToList()
        Return Model.Clinic.GetClinicsByLocalAgencyIDs(LocalAgencyIDs).Select(Function(_C) _C.ID).Distinct().OrderBy(Function(ID) ID).ToList()
    End Function

    Private Function GetClinicIDsForLocalAgencyID(LocalAgencyID As Integer) As List(Of Integer)
        Return Model.Clinic.GetClinicsByLocalAgencyIDs({LocalAgencyID}).Select(Function(_C) _C.ID).Distinct().ToList()
    End Function

End Class

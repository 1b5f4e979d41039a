''' <summary>
''' Popup of the local agency statistics screen with the staff charts of the agency's clinics.
''' </summary>
Public Class LocalAgencyStatisticsStaffCharts
    Inherits StatisticsChartsPopup

    Private ReadOnly m_LocalAgencyID As Integer

    ''' <summary>
    ''' The charts of the local agency over the selected clinics, each clinic labelled by its alternate ID
    ''' and name.
    ''' </summary>
    Public Sub New(ByVal LocalAgencyID As Integer, ClinicIDs As List(Of Integer), ClinicAlternateIDs As Dictionary(Of Integer, String), ClinicNames As Dictionary(Of Integer, String))
        MyBase.New(ClinicIDs, ClinicAlternateIDs, ClinicNames)
        m_LocalAgencyID = LocalAgencyID
    End Sub

    Public ReadOnly Property LocalAgencyID As Integer
        Get
            Return m_LocalAgencyID
        End Get
    End Property

    Protected Overrides Sub LoadStatistics()
        ' The staff of the agency's clinics by category: how many hold each role at them.
        StartChart("Staff By Category", "Roles", "Staff")
        Dim roleNames As Dictionary(Of Integer, String) = Model.AppRole.GetAllAppRoles().ToDictionary(Function(_R) _R.ID, Function(_R) _R.Name)
        Dim assignments = ClinicIDs.SelectMany(Function(_ID) Model.AppUserAppRoleClinic.GetAppUserAppRoleClinicsByClinic(_ID)).ToList()
        For Each role In assignments.GroupBy(Function(_A) _A.AppRoleID).OrderBy(Function(_G) _G.Key)
            Dim staff As Integer = role.Select(Function(_A) _A.AppUserID).Distinct().Count()
            Demo.Series1.Add(New SelectedChartsData With {.DependantValue = staff, .IndependantValue = If(roleNames.ContainsKey(role.Key), roleNames(role.Key), role.Key.ToString()),
                                                         .ToolTip = If(roleNames.ContainsKey(role.Key), roleNames(role.Key), Nothing), .DataPointToolTip = "Staff"})
            Demo.XMax = Math.Max(Demo.XMax, staff)
        Next
    End Sub
End Class

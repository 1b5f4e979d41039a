Namespace Tormevo.Model

    ' Permission codes (AppPermission.Code) of the administration screens, each enum under the name its
    ' screens use, numbered on from SecurityCodes.Screens.vb (a hundred to an enum, from 974601).

    ''' <summary>Checked by ClinicDashboard (opening a family from the workflow dashboard).</summary>
    Public Enum TormevoFeature
        BeginApplication = 974601
    End Enum

    ''' <summary>Checked by ClinicStatistics.</summary>
    Public Enum XferCode
        DemoCharts = 974701
    End Enum

    ''' <summary>Checked by EditDashboard.</summary>
    Public Enum FeatureIdEnum
        EditMainDashboard = 974801
    End Enum

End Namespace

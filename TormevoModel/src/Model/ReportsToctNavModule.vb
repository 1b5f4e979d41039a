Namespace Tormevo.Model

    ''' <summary>
    ''' Links a report to a report category (navigation module) it is listed under.
    ''' </summary>
    Public Class ReportsToctNavModule
        Inherits ModelBase

        Public Property ReportsID As Integer
        ''' <summary>The category's ID (ctReportCategory.ID).</summary>
        Public Property ctNavModuleID As Integer
        ''' <summary>The linked category itself.</summary>
        Public Property ctNavModules As New List(Of ctReportCategory)

    End Class

    ''' <summary>
    ''' Links a report to the permission that lets a user run it, one per category it is listed under.
    ''' </summary>
    Public Class ReportsToAppPermission
        Inherits ModelBase

        Public Property ReportsID As Integer
        Public Property AppPermissionID As Integer
        ''' <summary>The linked permission itself.</summary>
        Public Property AppPermissions As New List(Of AppPermission)

    End Class

End Namespace

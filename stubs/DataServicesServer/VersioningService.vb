''' <summary>
''' Stand-in for the state server's versioning service: answers from its own settings
''' (StateApplicationVersion, StateDatabaseVersions as "ID=name;...", TormevoReleaseSourcePath) and
''' reads each database version's script from DatabaseScriptsDirectory\{ID}.sql.
''' </summary>
Public Class VersioningService
    Implements IVersioningDataService

    Public Function GetStateApplicationVersion() As String Implements IVersioningDataService.GetStateApplicationVersion
        Return ConfigurationManager.AppSettings("StateApplicationVersion")
    End Function

    Public Function GetStateDatabaseVersion() As Dictionary(Of Integer, String) Implements IVersioningDataService.GetStateDatabaseVersion
        Return (From version In If(ConfigurationManager.AppSettings("StateDatabaseVersions"), "").Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
                Let pair = version.Split("="c)
                Select ID = Integer.Parse(pair(0)), Name = pair(1).Trim()).ToDictionary(Function(v) v.ID, Function(v) v.Name)
    End Function

    Public Function GetStateDatabaseSqlScripts() As Dictionary(Of Integer, String()) Implements IVersioningDataService.GetStateDatabaseSqlScripts
        Dim scripts As New Dictionary(Of Integer, String())
        For Each id As Integer In GetStateDatabaseVersion().Keys
            Dim script As String = Path.Combine(If(ConfigurationManager.AppSettings("DatabaseScriptsDirectory"), ""), id & ".sql")
            If File.Exists(script) Then scripts.Add(id, File.ReadAllLines(script))
        Next
        Return scripts
    End Function

    Public Function GetTormevoReleaseSourcePath() As String Implements IVersioningDataService.GetTormevoReleaseSourcePath
        Return ConfigurationManager.AppSettings("TormevoReleaseSourcePath")
    End Function

    Public Sub OfflineCanConnnect() Implements IVersioningDataService.OfflineCanConnnect
    End Sub

End Class

Namespace Tormevo.Model

    ''' <summary>
    ''' Versions of the state system: the application and database versions the clients must match,
    ''' the SQL scripts that bring an offline hub's database up to date and where the release
    ''' packages are kept.
    ''' </summary>
    <ServiceContract()>
    Public Interface IVersioningDataService

        <OperationContract()>
        Function GetStateApplicationVersion() As String

        ''' <summary>Version names keyed by DatabaseVersionID.</summary>
        <OperationContract()>
        Function GetStateDatabaseVersion() As Dictionary(Of Integer, String)

        ''' <summary>The script lines of each database version, keyed by DatabaseVersionID.</summary>
        <OperationContract()>
        Function GetStateDatabaseSqlScripts() As Dictionary(Of Integer, String())

        <OperationContract()>
        Function GetTormevoReleaseSourcePath() As String

        ''' <summary>Returns when the offline web server answers; throws otherwise.</summary>
        <OperationContract()>
        Sub OfflineCanConnnect()

    End Interface

End Namespace

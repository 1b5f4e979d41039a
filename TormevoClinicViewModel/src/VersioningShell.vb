' Checks whether an offline client can reach its local SQL database and the versioning service,
' and compares database version lists from two sources. The offline list is read with direct SQL
' from the DatabaseVersion table through DisconnectedParameters.DatabaseConnectionString, after
' GetOfflineInfo has been called, and the state list comes from the versioning data service.
' HubVersionUpdates returns the state versions whose names are not yet recorded offline. When the
' offline table is empty, it first inserts every state version that is not newer than this
' assembly's version, then reads both lists again.
Imports System.Reflection
Imports Tormevo.Model
Imports System.Data.SqlClient
Imports Tormevo.Logging
Imports System.Windows.Interop
Imports System.Data.Entity
Imports System.Linq
Imports Tormevo.ProxyService.DisconnectedParameters

Public Class VersioningShell
  Inherits ViewModelBase

  Private m_Test As Boolean

#Region "Constructor"

  Public Sub New()

  End Sub

  ''' <summary>
  ''' True only for the three offline client types listed; every other client type gives False.
  ''' </summary>
  Public Function IsOffLineHub() As Boolean

    Select Case DataSync.Framework.DataSyncMain.ClientType
      Case Tormevo.Model.ClientTypeEnum.OFFLINE_HUB, Tormevo.Model.ClientTypeEnum.OFFLINE_CPA, Tormevo.Model.ClientTypeEnum.OFFLINE_DTC
        Return True
      Case Else
        Return False
    End Select

  End Function


  ''' <summary>
  ''' A connection probe: True means Open succeeded, while an empty connection string or any
  ''' exception gives False. The Finally block closes the connection on every path, including the
  ''' early returns.
  ''' </summary>
  Public Function ValidateOfflineDatabase() As Boolean
    'We will check to see if we can successfully connect to the database configured.
    Dim conn As New SqlConnection

    Try
      conn.ConnectionString = Tormevo.ProxyService.DisconnectedParameters.DatabaseConnectionString
      If conn.ConnectionString IsNot Nothing AndAlso conn.ConnectionString.Length > 0 Then
        conn.Open()
      Else
        Return False
      End If
    Catch
      Return False
    Finally
      conn.Close()
    End Try

    Return True
  End Function

  ''' <summary>
  ''' Any exception from the service call is swallowed and reported as False, so the caller cannot
  ''' tell a network failure from a service-side error.
  ''' </summary>
  Public Function ValidateOfflineWebServer() As Boolean

    Try
      Dim defaultClinicService As IVersioningDataService =
DataServicesFactory.GetVersioningDataservice()
      defaultClinicService.OfflineCanConnnect()

    Catch
      Return False
    End Try

    Return True

  End Function

  ''' <summary>
  ''' Keys come from the first column and names from the second. A duplicate ID would make Add
  ''' throw, and an empty connection string gives an empty dictionary without touching the database.
  ''' </summary>
  Public Shared Function GetOfflineDatabaseVersions() As Dictionary(Of Integer, String)

    Call GetOfflineInfo(BrowserInteropHelper.IsBrowserHosted)
    Dim OfflineDbVersions As New Dictionary(Of Integer, String)

    If (Not String.IsNullOrEmpty(DatabaseConnectionString)) Then

      ' Retrieving Database Versions from the Offline Database
      Using SqlConnection As New SqlConnection(DatabaseConnectionString)
      Dim Command = New SqlCommand("Select DatabaseVersionID, VersionName From DatabaseVersion", SqlConnection)
      Dim dt = New DataTable()
      SqlConnection.Open()
      Dim adapter As New SqlDataAdapter(Command)
      adapter.Fill(dt)

      If dt.Rows.Count > 0 Then

        For Each row As DataRow In dt.Rows
          OfflineDbVersions.Add(Convert.ToInt32(row(0)), row(1).ToString())
        Next

      End If
      End Using

      Return OfflineDbVersions

    Else
      Return New Dictionary(Of Integer, String)
    End If

  End Function

  ''' <summary>
  ''' Only the counts are compared, not the contents. For example, offline {1:"1.0"} and state
  ''' {5:"2.0"} count as no difference.
  ''' </summary>
  Public Function IsDBVersionDifferences() As Boolean

    Dim VersioningService As IVersioningDataService = DataServicesFactory.GetVersioningDataservice()
    Dim OfflineDatabases As New Dictionary(Of Integer, String)
    Dim StateVersion As New Dictionary(Of Integer, String)

    OfflineDatabases = GetOfflineDatabaseVersions()
    StateVersion = VersioningService.GetStateDatabaseVersion()

    If OfflineDatabases.Count = StateVersion.Count Then
      Return False
    Else
      Return True
    End If

  End Function

  ''' <summary>
  ''' Item1 is the value of the last entry the dictionary enumerates; an empty dictionary gives
  ''' Nothing there. Item2 is the executing assembly's version.
  ''' </summary>
  Public Function SoftwareDBVersions() As Tuple(Of String, String)
    Dim VersioningService As IVersioningDataService = DataServicesFactory.GetVersioningDataservice()
    Dim StateVersion As New Dictionary(Of Integer, String)

    StateVersion = VersioningService.GetStateDatabaseVersion()
    Return New Tuple(Of String, String)(StateVersion.LastOrDefault.Value,
    System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString())

  End Function

  Public Shared Function HubVersionUpdates() As Dictionary(Of Integer, String)

    Dim VersioningService As IVersioningDataService = DataServicesFactory.GetVersioningDataservice()
    Dim Result As New Dictionary(Of Integer, String)
    Dim OfflineDatabases As New Dictionary(Of Integer, String)
    Dim StateVersion As New Dictionary(Of Integer, String)

    OfflineDatabases = GetOfflineDatabaseVersions()
    StateVersion = VersioningService.GetStateDatabaseVersion()

    ' This is new build logic - if OfflineDatabases count is greater than zero
    If OfflineDatabases IsNot Nothing AndAlso OfflineDatabases.Count > 0 Then

      For Each item As KeyValuePair(Of Integer, String) In StateVersion

        ' Matching is by version name, not by key, because the IDs in the two databases need not
        ' agree.
        If OfflineDatabases.ContainsValue(item.Value) = False Then
          Result.Add(item.Key, item.Value)
        End If

      Next

    Else

      ' Seeding path for an empty offline table: the client assembly version decides which state
      ' versions are recorded locally.
      Dim ClientVersion As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString()
      Dim ValidateResult As Int32

      For Each item As KeyValuePair(Of Integer, String) In StateVersion
        ValidateResult = CompareVersions(ClientVersion, item.Value)

        If ValidateResult = 0 Or ValidateResult > 0 Then
          UpdateOfflineDatabaseVersions(item.Value)
        End If
      Next

      GetOfflineDatabaseVersions().Clear()
      VersioningService.GetStateDatabaseVersion().Clear()

      ' Clear local variables
      OfflineDatabases.Clear()
      StateVersion.Clear()

      ' get updated version
      OfflineDatabases = GetOfflineDatabaseVersions()
      StateVersion = VersioningService.GetStateDatabaseVersion()

      ' Runs on the re-read lists, so Result only covers state versions still missing after
      ' seeding; if nothing was inserted, Result stays empty.
      If OfflineDatabases IsNot Nothing AndAlso OfflineDatabases.Count > 0 Then
        For Each item As KeyValuePair(Of Integer, String) In StateVersion
          If OfflineDatabases.ContainsValue(item.Value) = False Then
            Result.Add(item.Key, item.Value)
          End If
        Next
      End If
    End If

    Return Result

  End Function

  ' If client version is less than server version(items in Version dictionary)
  Private Shared Function CompareVersions(ClientVersion As String, ServerVersion As String) As Integer

    ' The Version constructor throws on a malformed string or on one with only a major part, such
    ' as "2", so an invalid version name stops HubVersionUpdates.
    Dim VerClient As New Version(ClientVersion)
    Dim VerServer As New Version(ServerVersion)
    Return VerClient.CompareTo(VerServer)

  End Function

  Private Shared Function UpdateOfflineDatabaseVersions(VersionUpdate As String) As Boolean

    Call GetOfflineInfo(BrowserInteropHelper.IsBrowserHosted)
    If (DatabaseConnectionString.IsNullOrEmpty) Then
      Return False
    End If

    ' Retrieving Database Versions from the Offline Database
    Using SqlConnection As New SqlConnection(DatabaseConnectionString)
    ' The version name is passed as a parameter and Nothing becomes an empty string. The dates
    ' come from the server's GetDate, and the audit user ID is fixed at 1.
    Dim DBCommand As New SqlCommand("insert into DatabaseVersion (VersionName, CreatedDate, CreatedByAppUserId, LastModifiedDate, LastModifiedByAppUserID) " +
                                "Values(@VersionName, GetDate(), 1, GetDate(), 1)", SqlConnection)
    DBCommand.Parameters.AddWithValue("@VersionName", If(VersionUpdate, String.Empty))
    SqlConnection.Open()
    DBCommand.ExecuteNonQuery()

    SqlConnection.Close()
    End Using
    ' True only after the insert has run; an open or insert failure throws instead of returning
    ' False.
    Return True

  End Function

#End Region

End Class

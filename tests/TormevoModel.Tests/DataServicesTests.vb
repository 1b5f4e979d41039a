<Collection("DataServices")>
Public Class DataServicesTests

    Private ReadOnly m_Server As DataServicesFixture
    Private ReadOnly m_Client As DataServicesClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Server = Fixture
        m_Client = Fixture.Client
    End Sub

    <Fact>
    Public Sub VersionCheckAnswersTheServersStateApplicationVersion()
        ' Reads the server's own exe config, so the expected version is whatever that file holds,
        ' not a fixed string.
        Dim serverSettings = ConfigurationManager.OpenExeConfiguration(m_Server.ServerExe).AppSettings.Settings
        Assert.Equal(serverSettings("StateApplicationVersion").Value, m_Client.GetStateApplicationVersion())
    End Sub

    <Fact>
    Public Sub UploadedTemplateIsDownloadedAgain()
        Dim template As Byte() = {80, 75, 3, 4, 0, 255}

        Assert.True(m_Client.UploadWordTemplate(template, "Welcome.docx"))

        Assert.Equal(template, m_Client.DownloadWordTemplate("Welcome.docx"))
        Assert.Null(m_Client.DownloadWordTemplate("Missing.docx"))
    End Sub

    <Fact>
    Public Sub SavedUpcsAreFoundByTheirSubcategoryAndPackageTypesAlone()
        ' Subcategory 41 gets one UPC with package type 3 and one without; subcategory 42's UPC
        ' must show in neither search.
        Dim packageTypeID As Integer = m_Client.AddOrUpdateUpc("0412300", 41, 3)
        m_Client.AddOrUpdateUpc("041000012345", 41, Nothing)
        m_Client.AddOrUpdateUpc("0412400", 42, 3)

        Assert.True(packageTypeID > 0)
        Assert.Equal({"0412300", "041000012345"}, m_Client.GetUpcCodesBySubcategoryID(41, False))
        ' True keeps only UPCs that have a package type, so the typeless code drops out.
        Assert.Equal({"0412300"}, m_Client.GetUpcCodesBySubcategoryID(41, True))
    End Sub

    <Fact>
    Public Sub OfflineClientTalksToItsOfflineServer()
        Try
            DisconnectedParameters.OfflineServerName = "offline-hub"
            DisconnectedParameters.Online = False
            Assert.Equal("offline-hub", ProxyServicesManager.ServicesAddress.Host)
            DisconnectedParameters.Online = True
            Assert.Equal("localhost", ProxyServicesManager.ServicesAddress.Host)
        Finally
            ' Reset even when an assertion fails, so later tests do not see the offline server
            ' name.
            DisconnectedParameters.OfflineServerName = Nothing
        End Try
    End Sub


    <Fact>
    Public Sub SavedFamilyIsFoundByItsID()
        Dim familyID As Integer = m_Client.SaveFamily(40712)

        Assert.True(familyID > 0)
        Assert.Equal("40712", m_Client.GetWicID(familyID))
        Assert.Null(m_Client.GetWicID(familyID + 1000))
    End Sub

    <Fact>
    Public Sub SavedRiskSettingsAreCurrentWithNumberedCodes()
        Assert.Equal({"New store", "TIP: 1", "TIP: 35"}, m_Client.SaveAndReadRiskSettings("New store", "TIP: {0}"))
    End Sub

End Class

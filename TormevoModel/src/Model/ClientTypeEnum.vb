Namespace Tormevo.Model

    ''' <summary>
    ''' The kind of installation a client runs as: connected to the state server, the offline server
    ''' (hub) itself, one of the offline clients (CPA, DTC) working through a hub, or a client
    ''' disconnected from its hub. Read from the ClientType setting (see DataSync.Framework.DataSyncMain).
    ''' </summary>
    Public Enum ClientTypeEnum
        ONLINE
        OFFLINE_HUB
        OFFLINE_CPA
        OFFLINE_DTC
        DisconnectedHUB
    End Enum

    ''' <summary>IDs (NavPage.ID) of the vendor portal pages the shell shows under another page's ID.</summary>
    Public Enum PortalPages
        ManagePriceSurveys = 900601
        PriceSurvey
    End Enum

End Namespace

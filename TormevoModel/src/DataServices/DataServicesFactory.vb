Namespace Tormevo.Model

    ''' <summary>
    ''' Hands out the data services. Each wrapper is made on first use and kept until
    ''' ResetDataServiceConnections (sign-out, or a switch between the state and the offline server).
    ''' </summary>
    Public NotInheritable Class DataServicesFactory

        ''' <summary>
        ''' One cached wrapper per wrapper type, keyed by the concrete type given to GetWrapper. The
        ''' dictionary is also the lock object, so GetWrapper and ResetDataServiceConnections never
        ''' run over it at the same time.
        ''' </summary>
        Private Shared ReadOnly m_Wrappers As New Dictionary(Of Type, IDisposable)

        ''' <summary>
        ''' The private constructor keeps callers from making instances, since every member is
        ''' Shared.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Returns the cached wrapper of type TWrapper, or makes one with its parameterless
        ''' constructor (the New constraint allows this) and caches it. The IDisposable constraint
        ''' lets ResetDataServiceConnections dispose it.
        ''' </summary>
        Private Shared Function GetWrapper(Of TWrapper As {IDisposable, New})() As TWrapper
            SyncLock m_Wrappers
                Dim wrapper As IDisposable = Nothing
                ' The lookup and the Add run under one lock, so two threads asking at once get the
                ' same instance, and Add never meets a key that is already there.
                If Not m_Wrappers.TryGetValue(GetType(TWrapper), wrapper) Then
                    wrapper = New TWrapper()
                    m_Wrappers.Add(GetType(TWrapper), wrapper)
                End If
                ' The cast holds because the entry was stored under GetType(TWrapper).
                Return CType(wrapper, TWrapper)
            End SyncLock
        End Function

        ''' <summary>Drops every open data-service connection; the next Get... connects anew.</summary>
        Public Shared Sub ResetDataServiceConnections()
            SyncLock m_Wrappers
                For Each wrapper As IDisposable In m_Wrappers.Values
                    ' If a Dispose throws, the loop stops before Clear, so every entry stays
                    ' cached.
                    wrapper.Dispose()
                Next
                ' Once the dictionary is cleared, the next Get... call builds a fresh wrapper and
                ' never returns one already disposed.
                m_Wrappers.Clear()
            End SyncLock
        End Sub

        ''' <summary>
        ''' Each Get... method asks for its own ProxyService wrapper type, so each keeps a separate
        ''' entry and gets the same instance back until the next reset.
        ''' </summary>
        Public Shared Function GetLoginDataservice() As ILoginDataService
            Return GetWrapper(Of ProxyService.LoginDataServiceWrapper)()
        End Function

        Public Shared Function GetVersioningDataservice() As IVersioningDataService
            Return GetWrapper(Of ProxyService.VersioningDataServiceWrapper)()
        End Function

        Public Shared Function GetCommonDataservice() As ICommonDataService
            Return GetWrapper(Of ProxyService.CommonDataServiceWrapper)()
        End Function

        Public Shared Function GetSecurityDataservice() As ISecurityDataService
            Return GetWrapper(Of ProxyService.SecurityDataServiceWrapper)()
        End Function

        Public Shared Function GetFoodDataService() As IFoodDataService
            Return GetWrapper(Of ProxyService.FoodDataServiceWrapper)()
        End Function

        Public Shared Function GetVendorDataservice() As IVendorDataService
            Return GetWrapper(Of ProxyService.VendorDataServiceWrapper)()
        End Function

        Public Shared Function GetCertificationDataService() As ICertificationDataService
            Return GetWrapper(Of ProxyService.CertificationDataServiceWrapper)()
        End Function

        Public Shared Function GetAppointmentDataService() As IAppointmentDataService
            Return GetWrapper(Of ProxyService.AppointmentDataServiceWrapper)()
        End Function

        Public Shared Function GetFinanceDataService() As IFinanceDataService
            Return GetWrapper(Of ProxyService.FinanceDataServiceWrapper)()
        End Function

        Public Shared Function GetFamilyDataservice() As IFamilyDataService
            Return GetWrapper(Of ProxyService.FamilyDataServiceWrapper)()
        End Function

        Public Shared Function GetDocumentGenerationDataService() As IDocumentGenerationDataService
            Return GetWrapper(Of ProxyService.DocumentGenerationDataServiceWrapper)()
        End Function

        Public Shared Function GetDataSyncDataservice() As IDataSyncDataService
            Return GetWrapper(Of ProxyService.DataSyncDataServiceWrapper)()
        End Function

        Public Shared Function GetInventoryDataservice() As IInventoryDataService
            Return GetWrapper(Of ProxyService.InventoryDataServiceWrapper)()
        End Function

        ''' <summary>
        ''' Like the methods above, this one returns its wrapper through the interface, so callers
        ''' never depend on the proxy type.
        ''' </summary>
        Public Shared Function GetCarePlanDataService() As ICarePlanDataService
            Return GetWrapper(Of ProxyService.CarePlanDataServiceWrapper)()
        End Function

    End Class

End Namespace

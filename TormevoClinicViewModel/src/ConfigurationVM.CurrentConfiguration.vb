Imports System
Imports System.Collections.Generic
Imports System.Data.Entity
Imports System.Linq
Imports System.Transactions
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Clinic.ViewModel.Util
Imports Tormevo.Model
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports System.Runtime.CompilerServices
Imports System.Data.SqlClient

Partial Public Class ConfigurationVM
    Inherits ViewModelBase

#Region "Declarations - Feedback, Persisted Data"
    Private Shared m_Configuration As Model.Configuration = Model.Configuration.Current
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Clears out any data loaded when a user logs in on logout.
    ''' </summary>
    Public Shared Sub ResetConfigurationDataOnLogout()
        Configuration.Current.ResetConfigurationDataOnLogout()
        ' Re-reads the current configuration so later lookups use the one in place after the
        ' reset, even if the reset replaced the instance.
        m_Configuration = Configuration.Current
        m_RiskFactorAssignmentTypes = Nothing
    End Sub
#End Region

#Region "Configuration Lookup Lists"
    ''' <summary>
    ''' A list of Risk Factor Assignment Types 
    ''' </summary>
    Public Shared ReadOnly Property RiskFactorAssignmentTypes As IList(Of RiskFactorAssignmentType)
        Get
            ' Built once on first read from the configuration held at that moment; every later
            ' read returns this same list until the logout reset clears it.
            If m_RiskFactorAssignmentTypes Is Nothing Then
                m_RiskFactorAssignmentTypes = m_Configuration.RiskFactorAssignmentTypes.Select(Function(_RFAT) New RiskFactorAssignmentType(_RFAT)).ToList
            End If
            Return m_RiskFactorAssignmentTypes
        End Get
    End Property
#End Region

#Region "Security"
    Public Shared Function GetAppConfigurationValue(key As String) As String
        ' The service is fetched on every call, so each key is looked up again rather than
        ' cached here.
        Dim configDS As IConfigurationDataService = DataServicesFactory.GetSecurityDataservice()
        Return configDS.GetConfigurationValue(key)
    End Function
#End Region

End Class

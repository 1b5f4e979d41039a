''' <summary>
''' Popup that shows a report (built from its report parameters) in the report viewer.
''' </summary>
Public Class ReportViewerControl
    Inherits ViewModelBase

    Private m_ReportParameters As List(Of ReportParameterItem)
    Private m_ReportName As String

    Public Sub New()
    End Sub

    ''' <summary>
    ''' ReportName may be empty: the parameters (pReportID and the like) then tell the report server which report to run.
    ''' </summary>
    Public Sub New(ReportParameters As List(Of ReportParameterItem), ReportName As String)
        m_ReportParameters = ReportParameters
        m_ReportName = ReportName
    End Sub

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    ''' The report's address: the report server of the "ReportServerUrl" setting, the report name, then each
    ''' parameter value as name=value (a parameter with several values is repeated).
    ''' </summary>
    Public ReadOnly Property ReportUrl As String
        Get
            Dim query As New List(Of String)
            If Not String.IsNullOrEmpty(m_ReportName) Then query.Add("ReportName=" & Uri.EscapeDataString(m_ReportName))
            If m_ReportParameters IsNot Nothing Then
                For Each item In m_ReportParameters
                    For Each value In item.ItemValues
                        query.Add(Uri.EscapeDataString(item.ItemName) & "=" & Uri.EscapeDataString(If(value, String.Empty)))
                    Next
                Next
            End If
            Return System.Configuration.ConfigurationManager.AppSettings("ReportServerUrl") & "?" & String.Join("&", query)
        End Get
    End Property

    ''' <summary>Shows the report in the browser.</summary>
    Public Sub OpenIEWindow()
        Process.Start(ReportUrl)
    End Sub
End Class

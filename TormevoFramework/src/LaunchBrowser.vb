' Opens a URL in the browser named by the ReportsBrowser app setting, or else in the system
' default.
Imports System.Configuration

Public Class LaunchBrowser
    Public Sub OpenIEWindow(ByVal URL As String)
        Dim myAppsSettings As String = ConfigurationManager.AppSettings("ReportsBrowser")
        If Not String.IsNullOrWhiteSpace(URL) Then
            ' The setting must match exactly, case included. Any other or missing value lets the
            ' shell open the URL, and a blank URL does nothing.
            If myAppsSettings = "IExplore.exe" Then
                ' Open URL in IExplore 
                System.Diagnostics.Process.Start("IExplore.exe", URL)
            ElseIf myAppsSettings = "MSEdge.exe" Then
                ' Open URL in MSEdge 
                System.Diagnostics.Process.Start("MSEdge.exe", URL)
            Else
                ' Open URL in default browser
                System.Diagnostics.Process.Start(URL)

            End If
        End If

    End Sub

End Class

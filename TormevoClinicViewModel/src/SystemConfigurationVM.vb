' Exposes shared system configuration settings, read from SystemConfiguration.Current on each
' access and holding no state here.
Imports Tormevo.Model
Imports System.ComponentModel

Public Class SystemConfigurationVM
    Public Shared ReadOnly Property RequiredUpperCase() As Boolean
        Get
            Return SystemConfiguration.Current.RequiredUpperCase
        End Get
    End Property
    Public Shared Sub LoadSystemConfigurations()
        Dim days As Integer = SystemConfiguration.Current.DaysInAdvance
    End Sub
End Class

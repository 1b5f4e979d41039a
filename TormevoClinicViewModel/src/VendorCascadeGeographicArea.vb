' Represents one geographic area node in the vendor cascade tree and holds that area's vendor
' leaves. Checking or unchecking the area pushes the value down to its vendors. Name and the
' vendor collection are set without change notification; only IsChecked notifies.
Imports Tormevo.Model
Imports System.Collections.ObjectModel

Public Class VendorCascadeGeographicArea
    Inherits ViewModelBase


    Private m_IsChecked As Boolean
    Public Property IsChecked() As Boolean
        Get
            Return m_IsChecked
        End Get
        Set(ByVal value As Boolean)
            ' Each eligible vendor takes the new value and each ineligible one is forced to False.
            ' For example, setting True on an area with eligible A and ineligible B checks A and
            ' leaves B False. Children are updated before the area's own flag and notification,
            ' and a null collection changes only the area flag.
            If VendorPriceSurveyCascades IsNot Nothing Then
                For Each vsps As VendorPriceSurveyCascade In VendorPriceSurveyCascades
                    If vsps.IsEligibleForPriceSurveyCascade = False Then
                        vsps.IsChecked = False
                    Else
                        vsps.IsChecked = value
                    End If

                Next
            End If
            m_IsChecked = value
            RaisePropertyChanged("IsChecked")
        End Set
    End Property

    Private m_Name As String
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    Private m_VendorPriceSurveyCascades As ObservableCollection(Of VendorPriceSurveyCascade)
    Public Property VendorPriceSurveyCascades() As ObservableCollection(Of VendorPriceSurveyCascade)
        Get
            Return m_VendorPriceSurveyCascades
        End Get
        Set(ByVal value As ObservableCollection(Of VendorPriceSurveyCascade))
            m_VendorPriceSurveyCascades = value
        End Set
    End Property

End Class

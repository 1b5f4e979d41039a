' Represents one vendor leaf in the cascade tree: identity and display fields, a check state and
' an eligibility flag. Only IsChecked raises PropertyChanged; every other setter stores its value
' silently. ToolTip and VendorRecordDisplay are worked out from the other fields each time they
' are read.
Imports Tormevo.Model
Imports System.ComponentModel
Public Class VendorPriceSurveyCascade
    Inherits ViewModelBase


    ''' <summary>
    ''' Compared with PriceSurveyCascade.VendorId to choose which leaves get checked automatically.
    ''' </summary>
    Private m_VendorID As Integer
    Public Property VendorID() As Integer
        Get
            Return m_VendorID
        End Get
        Set(ByVal value As Integer)
            m_VendorID = value
        End Set
    End Property

    Private m_IsChecked As Boolean
    ''' <summary>
    ''' Written by the parent area's IsChecked setter and by PriceSurveyCascade's check and uncheck
    ''' helpers; it notifies even when the value does not change.
    ''' </summary>
    Public Property IsChecked() As Boolean
        Get
            Return m_IsChecked
        End Get
        Set(ByVal value As Boolean)

            m_IsChecked = value
            RaisePropertyChanged("IsChecked")
        End Set
    End Property

    Private m_IsEligibleForPriceSurveyCascade As Boolean
    ''' <summary>
    ''' Read by the parent area's IsChecked setter, which keeps ineligible vendors unchecked when
    ''' the whole area is toggled.
    ''' </summary>
    Public Property IsEligibleForPriceSurveyCascade() As Boolean
        Get
            Return m_IsEligibleForPriceSurveyCascade
        End Get
        Set(ByVal value As Boolean)
            m_IsEligibleForPriceSurveyCascade = value
        End Set
    End Property

    Private m_ToolTip As String
    Public Property ToolTip() As String
        Get
            ' The getter overwrites the stored field on every read, so a value assigned through
            ' the setter is never returned; the text depends only on eligibility.
            If IsEligibleForPriceSurveyCascade = True Then
                m_ToolTip = "This Vendor is allowed to cascade this price survey."
            Else
                m_ToolTip = "This Vendor isn't allowed to cascade this price survey, currently."
            End If

            Return m_ToolTip
        End Get
        Set(ByVal value As String)
            m_ToolTip = value
        End Set
    End Property

    Private m_VendorName As String
    Public Property VendorName() As String
        Get
            Return m_VendorName
        End Get
        Set(ByVal value As String)
            m_VendorName = value
        End Set
    End Property

    Private m_GeographicAreaName As String
    Public Property GeographicAreaName() As String
        Get
            Return m_GeographicAreaName
        End Get
        Set(ByVal value As String)
            m_GeographicAreaName = value
        End Set
    End Property


    Private m_VendorAddressDisplay As String
    Public Property VendorAddressDisplay() As String
        Get
            Return m_VendorAddressDisplay
        End Get
        Set(ByVal value As String)
            m_VendorAddressDisplay = value
        End Set
    End Property

    Private m_VendorSNAPId As String
    Public Property VendorSNAPId() As String
        Get
            Return m_VendorSNAPId
        End Get
        Set(ByVal value As String)
            m_VendorSNAPId = value
        End Set
    End Property

    Private m_WicId As String
    Public Property WicId() As String
        Get
            Return m_WicId
        End Get
        Set(ByVal value As String)
            m_WicId = value
        End Set
    End Property

    Public ReadOnly Property VendorRecordDisplay() As String
        Get
            ' With WicId "W1", VendorName "V" and VendorAddressDisplay "A" this gives "W1: V at
            ' A"; with an empty WicId it gives "V at A". A null name or address joins as empty
            ' text through the & operator.
            If Not String.IsNullOrEmpty(WicId) Then
                Return WicId & ": " & VendorName & " at " & VendorAddressDisplay
            Else
                Return VendorName & " at " & VendorAddressDisplay
            End If
        End Get
    End Property

End Class

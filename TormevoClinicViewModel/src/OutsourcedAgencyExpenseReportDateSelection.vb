' Backs a popup for picking a report month from the 25 most recent months, newest first, starting
' with the month of TormevoDate. OK hides the popup and raises OKClicked with the chosen month and
' year, while cancel only hides it.
Imports System.Collections.ObjectModel
Imports Tormevo.Model

Public Class OutsourcedAgencyExpenseReportDateSelection
    Inherits ViewModelBase

    Public Event OKClicked(ByVal month As Integer, ByVal year As Integer)

    Private m_ShowPopup As Boolean

    Public Overloads Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            MyBase.RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Private m_DateList As List(Of DateTime)

    Public ReadOnly Property DateList() As ReadOnlyCollection(Of Date)
        Get
            ' Wraps the list on each read, so binders see the same months but cannot add or remove
            ' any.
            Return New ReadOnlyCollection(Of DateTime)(m_DateList)
        End Get
    End Property

    Private m_SelectedDate As DateTime
    Public Overloads Property SelectedDate() As DateTime
        Get
            Return m_SelectedDate
        End Get
        Set(value As DateTime)
            m_SelectedDate = value
            MyBase.RaisePropertyChanged("SelectedDate")
        End Set
    End Property

    Public ReadOnly Property OKCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnOKClicked)
        End Get
    End Property

    Private Sub OnOKClicked(ByVal o As Object)
        Me.ShowPopup = False
        ' Only month and year are passed on, and the day is dropped.
        RaiseEvent OKClicked(SelectedDate.Month, SelectedDate.Year)
    End Sub

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancelClicked)
        End Get
    End Property

    Private Sub OnCancelClicked(ByVal o As Object)
        Me.ShowPopup = False
    End Sub

    Public Sub New()
        m_DateList = New List(Of DateTime)(25)
        ' Starts on day 1 so AddMonths never has to clamp the day: stepping back from March 1
        ' gives February 1, then January 1.
        Dim date1 As DateTime = New DateTime(TormevoDate.Year, TormevoDate.Month, 1)
        For index As Integer = 0 To 24
            m_DateList.Add(date1)
            date1 = date1.AddMonths(-1)
        Next
        ' Defaults to the newest month, the one taken from TormevoDate.
        m_SelectedDate = m_DateList.First
    End Sub

End Class

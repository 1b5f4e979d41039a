' Builds the text of an ineligibility notice from a list of reasons and reports when the user
' acknowledges it. The first list entry is a preamble, and the remaining entries are joined into
' the missing-information sentence. Setting the list raises a change for Text rather than for the
' list itself. The OK command hides the popup and raises OkButtonPressed for the owner to handle.
Imports Tormevo.Framework
Imports Tormevo.Model
Imports System.Windows.Input

Public Class IneligibilityNoticeVM
    Inherits ViewModelBase

#Region "Fields"
    Private m_IneligibilityReasons As List(Of String)
    Private m_FilePath As String
    Private m_ShowPopup As Boolean
    Private m_PopupTitle As String

#End Region

#Region "Properties"

    Public Property IneligibilityReasons As List(Of String)
        Get
            Return m_IneligibilityReasons
        End Get
        Set(value As List(Of String))
            m_IneligibilityReasons = value
            ' Text is computed from this list, so bound views are told to re-read Text.
            RaisePropertyChanged("Text")
        End Set
    End Property

    Public ReadOnly Property [Text] As String

        Get
            ' A missing or empty list gives no notice text at all, not even the preamble.
            If IneligibilityReasons Is Nothing OrElse IneligibilityReasons.Count = 0 Then
                Return String.Empty

            End If

            ' For example, {"Dear client", "Income", "Residency"} gives the preamble "Dear client"
            ' and the reasons "Income, Residency". A one-entry list gives an empty reasons part.
            Dim preAmble As String = m_IneligibilityReasons(0)

            Dim ReasonsList As String =
                String.Join(", ", (From reason In m_IneligibilityReasons.Skip(1) Select reason).ToArray())

            ' Placeholder {1} puts a line break before the reasons, and TormevoDate is formatted
            ' with the short date pattern "d".
            Dim IneligibilityNoticeBody As String = String.Format("You are Ineligible for the WIC Program on {0} for the Following Reason(s): {1} Missing {2} Information.",
                                                                  TormevoDate.ToString("d"),
                                                                  Environment.NewLine,
                                                                  ReasonsList
                                                                  )

            ' The preamble and the body are separated by one blank line.
            Return String.Format(preAmble + Environment.NewLine + Environment.NewLine + IneligibilityNoticeBody)

        End Get
    End Property


    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Property PopupTitle As String
        Get
            Return m_PopupTitle
        End Get
        Set(value As String)
            m_PopupTitle = value
            RaisePropertyChanged("PopupTitle")
        End Set
    End Property

#End Region

#Region "Constructor"
    Public Sub New(FilePath As String)
        m_FilePath = FilePath
    End Sub

    Public Sub New()
    End Sub

#End Region

#Region "Commands"
    Public Event OkButtonPressed()

    Public ReadOnly Property BPOKCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnOK)
        End Get
    End Property

    ''' <summary>
    ''' The popup is hidden before the event is raised, so handlers already see it closed.
    ''' </summary>
    Private Sub OnOK(ByVal param As Object)
        ShowPopup = False
        RaiseEvent OkButtonPressed()
    End Sub
#End Region

End Class

''' <summary>
''' Holds the plain data types used by case file search and status screens, plus a family search
''' subclass that adds a ShowPopup flag with change notification and passes fixed arguments to the
''' FamilySearch base constructor.
''' </summary>
Public Class CaseFileSearchResult
    Public Property CaseFileID As Integer
    Public Property CaseFileNumber As String
    Public Property CivilRightsIndicator As Boolean
    Public Property OpenDate As Nullable(Of DateTime)
    Public Property ClosedDate As Nullable(Of DateTime)
    Public Property Status As String
    Public Property WICStaff As String
    Public Property WICID As String
End Class
Public Class CaseFileStatus
    Public Property Status As String
End Class

Public Class CaseFileFamilySearch
    Inherits FamilySearch

    Private m_ShowPopup As Boolean
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal Value As Boolean)
            m_ShowPopup = Value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Sub New()
        MyBase.New(True, False, Nothing)
    End Sub

End Class

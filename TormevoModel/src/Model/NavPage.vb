Namespace Tormevo.Model
    ''' <summary>
    ''' Nav Page record, as the view models read it.
    ''' </summary>
    Public Class NavPage
        Inherits ModelBase

        Public Property ParentID As Integer?
        Public Property LocationType As String
        Public Property LinkText As String
        Public Property NavModuleID As Integer?
        Public Property DisplayOrder As Integer
        Public Property AllowDisconnected As Boolean
        Public Property NavModule As Lookup.NavModule
        Public Property WICCategories As List(Of Lookup.WICCategory)
        Public Property View As String
        Public Property ViewModel As String
        Public Property Icon As String

        Private m_LinkTextWithAccessKey As String

        ''' <summary>The link text with its access key marked (an underscore before the first letter), as WPF menus show it.</summary>
        Public Property LinkTextWithAccessKey As String
            Get
                If m_LinkTextWithAccessKey IsNot Nothing OrElse String.IsNullOrEmpty(LinkText) OrElse LinkText.Contains("_") Then Return If(m_LinkTextWithAccessKey, LinkText)
                Return "_" & LinkText
            End Get
            Set(value As String)
                m_LinkTextWithAccessKey = value
            End Set
        End Property

        Public Shared Function GetNavPages() As IList(Of NavPage)
            Return DataServicesFactory.GetCommonDataService().GetNavPages()
        End Function
    End Class
End Namespace

' Plain ID/Description pair that fills and selects combo box entries. It raises no change
' notifications, so edits made after binding are not shown.
Namespace UpdateDataItems.BindingClasses

    Public Class GeneralListItem

        Private m_ID As String
        Private m_Description As String

        Public Sub New()
        End Sub

        Public Property ID() As String
            Get
                Return m_ID
            End Get
            Set(ByVal value As String)
                m_ID = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return m_Description
            End Get
            Set(ByVal value As String)
                m_Description = value
            End Set
        End Property

    End Class

End Namespace

' Wraps a Fund for binding. Name reads and writes the wrapped Fund directly, so edits change the
' shared model object, not a copy.
Imports Tormevo.Model

Public Class FundHelperClass
    Private m_Fund As Fund
    Public ReadOnly Property FundVM As Fund
        Get
            Return m_Fund
        End Get
    End Property

    Public Sub New(fund As Fund)
        m_Fund = fund
    End Sub

    Public Property Name As String
        Get
            Return m_Fund.Name
        End Get
        Set(value As String)
            m_Fund.Name = value
        End Set
    End Property

End Class

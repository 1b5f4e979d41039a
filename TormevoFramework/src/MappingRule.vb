''' <summary>
''' Describes one named extraction step: a function that reads a DataTable and returns a single
''' string, plus an Order that sets when it runs relative to other rules.
''' </summary>
Public Class MappingRule
    Private m_Identifier As String
    Private m_Order As Integer

    Private m_Rule As Func(Of Data.DataTable, String)

    Public Sub New(ByVal identifier As String, ByVal order As Integer, ByVal rule As Func(Of Data.DataTable, String))
        Me.Identifier = identifier
        Me.Order = order
        Me.Rule = rule
    End Sub

    Public Property Identifier As String
        Get
            Return m_Identifier
        End Get
        Set(ByVal value As String)
            m_Identifier = value
        End Set
    End Property

    Public Property Order As Integer
        Get
            Return m_Order
        End Get
        Set(ByVal value As Integer)
            m_Order = value
        End Set
    End Property

    ''' <summary>
    ''' The function gets the entire table, not one row, so it picks which rows and columns to read
    ''' itself. Any exception it throws is recorded and rethrown by DataTableParser.
    ''' </summary>
    Public Property Rule As Func(Of Data.DataTable, String)
        Get
            Return m_Rule
        End Get
        Set(ByVal value As Func(Of Data.DataTable, String))
            m_Rule = value
        End Set
    End Property

End Class

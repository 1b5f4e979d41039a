''' <summary>
''' Holds the MappingRule entries for one table id. Each rule pairs an identifier and an order
''' number with a function that reads a string from a DataTable. The bulk helpers add one rule per
''' column, and the indexer finds a rule by its identifier.
''' </summary>
Public Class TableMap
    Private m_TableId As Integer

    Private m_mappingRules As New List(Of MappingRule)

    Public Sub New(ByVal id As Integer)
        Me.TableId = id

    End Sub

    Public Property TableId As Integer
        Get
            Return m_TableId
        End Get
        Set(ByVal value As Integer)
            m_TableId = value
        End Set
    End Property

    ''' <summary>
    ''' This is the live list, so callers can add or remove rules directly.
    ''' </summary>
    Public ReadOnly Property MappingRules As List(Of MappingRule)
        Get
            Return m_mappingRules
        End Get
    End Property

    Public Sub AddMappingRule(ByVal identifier As String, ByVal order As Integer, ByVal rule As Func(Of Data.DataTable, String))
        m_mappingRules.Add(New MappingRule(identifier, order, rule))
    End Sub

    Public Sub AddMappingRulesForMultipleColumnsInASingleRow(ByVal identifierMappingFunction As Func(Of Integer, String), ByVal startingIdentifier As Integer, ByVal startingOrder As Integer, ByVal row As Integer, ByVal startingColumn As Integer, ByVal columnCount As Integer)
        Dim order = startingOrder
        ' Order is incremented before use. With startingOrder 10 and columnCount 3, the rules get
        ' orders 11, 12 and 13 for identifiers startingIdentifier+0 to +2.
        For Each columnOffset As Integer In Enumerable.Range(0, columnCount)
            order += 1

            Dim identifier = identifierMappingFunction(startingIdentifier + columnOffset)
            ' The lambda runs only when the rule is applied, so a bad row or column index throws
            ' then, not here.
            m_mappingRules.Add(New MappingRule(identifier, order, Function(table) table.Rows(row).ItemArray(startingColumn + columnOffset).ToString))
        Next
    End Sub

    Public Sub AddMappingRulesForCalculatedRow(ByVal identifierMappingFunction As Func(Of Integer, String), ByVal startingIdentifier As Integer, ByVal startingOrder As Integer, ByVal startingColumn As Integer, ByVal columnCount As Integer, ByVal calculation As Func(Of Data.DataTable, Integer, String))
        Dim order = startingOrder
        For Each columnOffset As Integer In Enumerable.Range(0, columnCount)
            order += 1

            Dim identifier = identifierMappingFunction(startingIdentifier + columnOffset)
            ' The calculation gets the table and the absolute column index.
            m_mappingRules.Add(New MappingRule(identifier, order, Function(table) calculation(table, startingColumn + columnOffset)))
        Next
    End Sub

    Default Public ReadOnly Property Item(ByVal identifier As String) As MappingRule
        Get
            ' With duplicate identifiers the first one added wins, and no match gives Nothing.
            Return (From rule In m_mappingRules Where rule.Identifier = identifier).FirstOrDefault
        End Get
    End Property

End Class

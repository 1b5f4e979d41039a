''' <summary>
''' Holds a criterion's name, value and priority, with CriteriaVisible starting False unless set.
''' </summary>
Public Class PeerGroupControlItem
    Public Property CriteriaName As String
    Public Property CriteriaValue As String
    Public Property CriteriaPriority As Int32

    Public Property CriteriaVisible As Boolean = False
End Class

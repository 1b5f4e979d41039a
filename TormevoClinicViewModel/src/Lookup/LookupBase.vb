' Base for the lookup wrappers: it holds one Tormevo.Model lookup record and exposes its common
' fields, with defaults when none is set. It compares items by ID and offers shared helpers to
' filter and sort active items and to resolve a selection from a nullable ID.
Imports Tormevo.Model

Namespace Lookup

    Public Class LookupBase
        Implements IActiveItem

        ''' <summary>
        ''' Subclasses assign this in their constructors and cast it back to their own model type.
        ''' </summary>
        Protected m_LookupBase As Tormevo.Model.Lookup.LookupBase

        Public Sub New()

        End Sub

        Public Sub New(ByVal LookupItem As Model.Lookup.LookupBase)
            Me.m_LookupBase = LookupItem
        End Sub

        ''' <summary>
        ''' With no model, ID, DisplayOrder, Name and IsActive give 0, -1, empty string and False.
        ''' Name is also empty when the model's name is Nothing.
        ''' </summary>
        Public ReadOnly Property ID() As Integer
            Get
                If (m_LookupBase IsNot Nothing) Then
                    Return m_LookupBase.ID
                End If
                Return 0
            End Get
        End Property

        Public ReadOnly Property DisplayOrder() As Integer
            Get
                If (m_LookupBase IsNot Nothing) Then
                    Return m_LookupBase.DisplayOrder
                End If
                Return -1
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                If (m_LookupBase Is Nothing) Then
                    Return ""
                End If
                If (m_LookupBase.Name IsNot Nothing) Then
                    Return m_LookupBase.Name
                End If
                Return ""
            End Get
        End Property

        Public ReadOnly Property IsActive() As Boolean Implements IActiveItem.IsActive
            Get
                If (m_LookupBase Is Nothing) Then
                    Return False
                End If
                Return m_LookupBase.IsActive
            End Get
        End Property

        Public ReadOnly Property LookupBaseModel() As Model.Lookup.LookupBase
            Get
                Return m_LookupBase
            End Get
        End Property

        ''' <summary>
        ''' Compares only ID, so wrappers of different lookup types with equal IDs are equal, as are
        ''' two wrappers with no model, since both have ID 0.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing OrElse Not TypeOf (obj) Is LookupBase Then
                Return False
            End If

            Return (CType(obj, LookupBase).ID = Me.ID)
        End Function

        ''' <summary>
        ''' Uses the ID so that items Equals treats as equal also hash alike.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return Me.ID.GetHashCode()
        End Function

        ''' <summary>
        ''' Nothing or empty gives a new empty list. Otherwise inactive items are dropped and the
        ''' rest are ordered by DisplayOrder, with ties keeping input order.
        ''' </summary>
        Public Shared Function EnsureActiveLookups(Of T As LookupBase)(items As IEnumerable(Of T)) As List(Of T)
            If items Is Nothing OrElse items.Count = 0 Then
                Return New List(Of T)()
            End If

            Return items.Where(Function(i) i.IsActive).OrderBy(Function(i) i.DisplayOrder).Select(Function(i) i).ToList()
        End Function

        ''' <summary>
        ''' Nothing becomes a null ID; any other item gives its ID, which is 0 for a wrapper with no
        ''' model.
        ''' </summary>
        Public Shared Function EnsureLookupID(Of T As LookupBase)(ByVal currentItem As T) As Integer?
            Dim ID As Integer? = Nothing

            If currentItem Is Nothing Then
                Return ID
            End If

            ID = currentItem.ID

            Return ID
        End Function

        ''' <summary>
        ''' A null, zero or negative ID gives Nothing. A currentItem with the matching ID is kept,
        ''' and otherwise items is searched. Example: ID 5 with a currentItem of ID 3 returns the
        ''' item with ID 5 in items, or Nothing if there is none.
        ''' </summary>
        Public Shared Function EnsureLookup(Of T As LookupBase)(ByVal currentItem As T, ByVal ID As Integer?, ByVal items As IEnumerable(Of T)) As T
            If ID.GetValueOrDefault() < 1 Then
                Return Nothing
            End If

            If ID > 0 Then
                If currentItem Is Nothing OrElse (currentItem.ID <> ID) Then
                    currentItem = items.FirstOrDefault(Function(i) i.ID = ID)
                End If
            End If

            Return currentItem
        End Function


    End Class

End Namespace

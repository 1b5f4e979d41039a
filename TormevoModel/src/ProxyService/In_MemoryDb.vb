Imports Tormevo.Model

Namespace Tormevo.ProxyService

    ''' <summary>The status of a card issue reason: reasons still used for issuing cards are ACTIVE.</summary>
    Public Enum CardStatus
        INACTIVE = 0
        ACTIVE = 1
    End Enum

    ''' <summary>
    ''' A reason a card is issued for (first issue, replacement and so on), as the card holder search
    ''' reports it (ReasonText) and whether it is still used.
    ''' </summary>
    Public Class IssuedReason
        Inherits ModelBase

        Public Property ReasonText As String
        Public Property Status As CardStatus

    End Class

    ''' <summary>
    ''' Lookup lists the client keeps in memory once read from the data services: each list is read
    ''' the first time it is asked for while empty, and kept for the session.
    ''' </summary>
    Public Module In_MemoryDb

        ''' <summary>The card issue reasons (filled by EnsureActiveLookups).</summary>
        Public ReadOnly Property IssuedReasons As New List(Of IssuedReason)

        ''' <summary>The list, read from the data services first when it is still empty.</summary>
        Public Function EnsureActiveLookups(Of T)(Lookups As List(Of T)) As List(Of T)
            SyncLock Lookups
                If Lookups.Count = 0 Then Lookups.AddRange(Load(Of T)())
            End SyncLock
            Return Lookups
        End Function

        Private Function Load(Of T)() As IEnumerable(Of T)
            If GetType(T) Is GetType(IssuedReason) Then
                Return If(DataServicesFactory.GetCommonDataservice().GetIssuedReasons(), New List(Of IssuedReason)).Cast(Of T)()
            End If
            Throw New ArgumentException("No lookup of type " & GetType(T).Name & " is kept in memory.")
        End Function

    End Module

End Namespace

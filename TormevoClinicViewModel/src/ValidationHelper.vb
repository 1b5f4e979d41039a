Imports Tormevo.Framework

Public Class ValidationHelper

#Region " Private "

    ''' <summary>
    ''' Private constructor to prevent creation.
    ''' </summary>
    Private Sub New()

    End Sub

#End Region ' Private

    ''' <summary>
    ''' Get the item to be validated
    ''' </summary>
    ''' <param name="item">Item that will have validation</param>
    Public Shared Function GetFirstItemInBindgingGroup(ByVal item As Object) As Object

        ' Nothing, or anything that is not a BindingGroup, returns Nothing instead of
        ' throwing.
        If item Is Nothing OrElse Not TypeOf item Is Windows.Data.BindingGroup Then
            Return Nothing
        End If

        Dim grp As Windows.Data.BindingGroup = DirectCast(item, Windows.Data.BindingGroup)

        If grp.Items.Count() = 0 Then
            Return Nothing
        End If

        Dim objects As IList = grp.Items
        ' The first IWrappedEditable in the group wins, and its wrapped Item is returned
        ' rather than the wrapper. If the group has no wrapper, the first item is returned as
        ' it is.
        For Each obj As Object In objects
            item = obj
            If TypeOf item Is IWrappedEditable Then
                Return CType(item, IWrappedEditable).Item
            End If
        Next

        Return grp.Items.Item(0)

    End Function


    ''' <summary>
    ''' Gets the first item in the binding group used for validation.
    ''' </summary>
    ''' <param name="item">item that has validation</param>
    Public Shared Function GetFirstWrappedItemInBindingGroup(ByVal item As Object) As Object
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Holds a reference to the wrapped object inside the wrapper.
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim wrapper = TryCast(GetFirstItemInBindgingGroup(item), IWrappedEditable)
        ' GetFirstItemInBindgingGroup already unwraps. So this is non-Nothing only when the
        ' first wrapper's Item is itself an IWrappedEditable, and the group lookup runs twice.
        If wrapper Is Nothing Then
            Return Nothing
        End If
        Return CType(GetFirstItemInBindgingGroup(item), IWrappedEditable).Item
    End Function

End Class

Namespace Tormevo.Model

    ''' <summary>
    ''' Judges two entities equal when they are the same kind of record with the same ID, so
    ''' Distinct keeps one copy of a record loaded more than once.
    ''' </summary>
    Public Class EntityEqualityComparer
        Implements IEqualityComparer(Of ModelBase)

        Public Overloads Function Equals(x As ModelBase, y As ModelBase) As Boolean Implements IEqualityComparer(Of ModelBase).Equals
            If x Is Nothing OrElse y Is Nothing Then Return x Is y
            Return x.GetType() Is y.GetType() AndAlso x.ID = y.ID
        End Function

        Public Overloads Function GetHashCode(obj As ModelBase) As Integer Implements IEqualityComparer(Of ModelBase).GetHashCode
            Return If(obj Is Nothing, 0, obj.ID.GetHashCode())
        End Function
    End Class

End Namespace

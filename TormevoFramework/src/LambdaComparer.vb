''' <summary>
''' A equality comparer using lambdas
''' </summary>
''' <typeparam name="T">The type to compare</typeparam>
Public Class LambdaComparer(Of T)
    Implements IEqualityComparer(Of T)
    Private ReadOnly comparer As Func(Of T, T, Boolean)
    Private ReadOnly hash As Func(Of T, Integer)

    ''' <summary>
    ''' Creates a new <see cref="LambdaComparer{T}"/>
    ''' </summary>
    ''' <param name="comparer">The comparer to use to check for equality</param>
    ''' <param name="hash">The hash function to use to return the 'same' hash code for objects that are equal</param>
    Public Sub New(comparer As Func(Of T, T, Boolean), hash As Func(Of T, Integer))
        ' Both delegates are required; a missing one fails here rather than on first use.
        If comparer Is Nothing Then Throw New ArgumentNullException("comparer")
        If hash Is Nothing Then Throw New ArgumentNullException("hash")

        Me.comparer = comparer
        Me.hash = hash
    End Sub

    ''' <summary>
    ''' Creates a new <see cref="LambdaComparer{T}"/> using the default hash code function
    ''' </summary>
    ''' <param name="comparer">The comparer to use to check for equality</param>
    Public Sub New(comparer As Func(Of T, T, Boolean))
        ' Every item hashes to 0, so equality alone decides and hashed lookups compare against
        ' every stored item.
        Me.New(comparer, Function(item) 0)
    End Sub

    ''' <summary>  
    ''' Use the lambda comparer to check if the two objects are equal  
    ''' </summary>  
    ''' <param name="x">The first object.</param>  
    ''' <param name="y">The second object.</param>  
    ''' <returns>  
    ''' True if the two objects are equal, false if not  
    ''' </returns>  
    Public Overloads Function Equals(x As T, y As T) As Boolean Implements IEqualityComparer(Of T).Equals
        Return Me.comparer(x, y)
    End Function

    ''' <summary>  
    ''' Uses the lambda function to get a hash code for the object  
    ''' </summary>  
    ''' <param name="obj">The object<see cref="T"/></param>  
    ''' <returns>  
    ''' <see cref="Integer"/> The hash code.
    ''' </returns>  
    Public Overloads Function GetHashCode(obj As T) As Integer Implements IEqualityComparer(Of T).GetHashCode
        ' Items the comparer calls equal must get the same hash, or hashed collections treat them
        ' as different.
        Return Me.hash(obj)
    End Function
End Class

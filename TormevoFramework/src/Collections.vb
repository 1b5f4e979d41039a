''' <summary>
''' Shared helpers only. The private constructor prevents instances.
''' </summary>
Public NotInheritable Class Collections
    Private Sub New()

    End Sub
    ''' <summary>
    ''' Combines two IEnumerables
    ''' </summary>
    ''' <param name="Source">The Source collection.</param>
    ''' <param name="Destination">The Destination Collection where copies will be placed.</param>
    ''' <remarks>This takes an IEnumerable Source and copies to a destination Arraylist.</remarks>
    Public Shared Sub Combine(ByVal Source As System.Collections.IEnumerable, ByVal Destination As System.Collections.IList)
        Dim enumer As System.Collections.IEnumerator

        ' A Nothing Source is ignored, but a Nothing Destination is an error.
        If Destination Is Nothing Then
            Throw New ArgumentNullException("Destination", "Destination cannot be Nothing.")
        End If
        If Not IsNothing(Source) Then
            Try
                enumer = Source.GetEnumerator
                Dim o As Object
                ' Items are appended in enumeration order. Destination is not cleared, so
                ' duplicates are kept.
                While enumer.MoveNext
                    o = enumer.Current
                    Destination.Add(o)
                End While
            Finally
                ' If GetEnumerator threw, enumer is Nothing, the test is False, and nothing is
                ' disposed.
                If TypeOf enumer Is IDisposable Then
                    DirectCast(enumer, IDisposable).Dispose()
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Combines two IEnumerables
    ''' </summary>
    ''' <param name="Sources">The Array of Source collections.</param>
    ''' <param name="Destination">The Destination Collection where copies will be placed.</param>
    ''' <remarks>This takes an IEnumerable Source and copies to a destination Arraylist.</remarks>
    Public Shared Sub Combine(ByVal Sources() As System.Collections.IEnumerable, ByVal Destination As System.Collections.IList)
        If Destination Is Nothing Then
            Throw New ArgumentNullException("Destination", "Destination cannot be Nothing.")
        End If

        If Not IsNothing(Sources) Then
            ' Nothing elements in Sources are skipped by the single-source overload.
            For Each Source As System.Collections.IEnumerable In Sources
                Combine(Source, Destination)
            Next
        End If
    End Sub

End Class

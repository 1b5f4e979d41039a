Namespace Tormevo.Model
    ''' <summary>
    ''' Pearson correlation of two series of the same length (actual and projected figures, month by month).
    ''' </summary>
    Public Class CorrelationCalculation

        Private ReadOnly m_Series1 As IList(Of Decimal)
        Private ReadOnly m_Series2 As IList(Of Decimal)

        Public Sub New(Series1 As IList(Of Decimal), Series2 As IList(Of Decimal))
            m_Series1 = Series1
            m_Series2 = Series2
        End Sub

        ''' <summary>The correlation coefficient, from -1 to 1; 0 when either series is constant or has fewer than two pairs.</summary>
        Public Function Calculate() As Decimal
            Dim n As Integer = Math.Min(m_Series1.Count, m_Series2.Count)
            If n < 2 Then Return 0D
            Dim x = m_Series1.Take(n).Select(Function(v) CDbl(v)).ToList()
            Dim y = m_Series2.Take(n).Select(Function(v) CDbl(v)).ToList()
            Dim meanX = x.Average()
            Dim meanY = y.Average()
            Dim covariance As Double = 0, varianceX As Double = 0, varianceY As Double = 0
            For i As Integer = 0 To n - 1
                covariance += (x(i) - meanX) * (y(i) - meanY)
                varianceX += (x(i) - meanX) ^ 2
                varianceY += (y(i) - meanY) ^ 2
            Next
            If varianceX = 0 OrElse varianceY = 0 Then Return 0D
            Return CDec(covariance / Math.Sqrt(varianceX * varianceY))
        End Function

    End Class
End Namespace

Option Strict On
Option Explicit On

''' <summary>
''' Common Statistical Functions
''' </summary>
''' <remarks>This class includes implementations of distributions and calculations that are not available when using the .NET framework 2.0</remarks>
Public NotInheritable Class Statistics
  ''' <summary>
  ''' Returns the value found on the Standard Normal Distribution table corresponding to the Argument
  ''' </summary>
  ''' <param name="StandardNormalValue">Input argument to statistical function</param>
  ''' <returns>Probability Distribution function of the Standard Normal Distribution (cumulative distribution)</returns>
  Public Overloads Shared Function Phi(ByVal StandardNormalValue As Decimal) As Double?
    Return Phi(CType(StandardNormalValue, Double?))
  End Function

  ''' <summary>
  ''' Returns the value found on the Standard Normal Distribution table corresponding to the Argument
  ''' </summary>
  ''' <param name="StandardNormalValue">Input argument to statistical function</param>
  ''' <returns>Probability Distribution function of the Standard Normal Distribution (cumulative distribution)</returns>
  Public Overloads Shared Function Phi(ByVal StandardNormalValue As Decimal?) As Double?
    If StandardNormalValue.HasValue Then
      Return Phi(If(StandardNormalValue Is Nothing, DirectCast(Nothing, Double?), Convert.ToDouble(StandardNormalValue.GetValueOrDefault)))
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' Returns the value found on the Standard Normal Distribution table corresponding to the Argument
  ''' </summary>
  ''' <param name="StandardNormalValue">Input argument to statistical function</param>
  ''' <returns>Probability Distribution function of the Standard Normal Distribution (cumulative distribution)</returns>
  Public Overloads Shared Function Phi(ByVal StandardNormalValue As Double) As Double?
    Return Phi(CType(StandardNormalValue, Double?))
  End Function

  ''' <summary>
  ''' Returns the value found on the Standard Normal Distribution table corresponding to the Argument
  ''' </summary>
  ''' <param name="StandardNormalValue">Input argument to statistical function</param>
  ''' <returns>Probability Distribution function of the Standard Normal Distribution (cumulative distribution)</returns>
  Public Overloads Shared Function Phi(ByVal StandardNormalValue As Double?) As Double?
    If StandardNormalValue.HasValue Then
      ' Phi(x) = 0.5(1 + erf(x/Sqrt(2)))
      ' erf(x) = numerically approximated error function
      Dim X As Double = StandardNormalValue.Value

      ' Define internal constants for algorithm
      Dim a1 As Double = 0.254829592
      Dim a2 As Double = -0.284496736
      Dim a3 As Double = 1.421413741
      Dim a4 As Double = -1.453152027
      Dim a5 As Double = 1.061405429
      Dim p As Double = 0.3275911

      ' Save the sign of x
      Dim sign As Integer = 1
      If X < 0 Then sign = -1

      X = Math.Abs(X) / Math.Sqrt(2.0)

      ' A&S formula 7.1.26
      Dim t As Double = 1.0 / (1.0 + p * X)
      Dim y As Double = 1.0 - ((((a5 * t + a4) * t + a3) * t + a2) * t + a1) * t * Math.Exp(-X * X)

      Return 0.5 * (1.0 + (sign * y))
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' Returns the value found on the Standard Normal Distribution table corresponding to the Argument
  ''' </summary>
  ''' <param name="StandardNormalValue">Input argument to statistical function</param>
  ''' <returns>Probability Distribution function of the Standard Normal Distribution (cumulative distribution)</returns>
  Public Overloads Shared Function Phi(ByVal StandardNormalValue As Integer) As Double?
    Return Phi(CType(StandardNormalValue, Double?))
  End Function

  ''' <summary>
  ''' Returns the value found on the Standard Normal Distribution table corresponding to the Argument
  ''' </summary>
  ''' <param name="StandardNormalValue">Input argument to statistical function</param>
  ''' <returns>Probability Distribution function of the Standard Normal Distribution (cumulative distribution)</returns>
  Public Overloads Shared Function Phi(ByVal StandardNormalValue As Integer?) As Double?
    If StandardNormalValue.HasValue Then
      Return Phi(If(StandardNormalValue Is Nothing, DirectCast(Nothing, Double?), Convert.ToDouble(StandardNormalValue.GetValueOrDefault)))
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' Returns the value found on the Standard Normal Distribution table corresponding to the Argument
  ''' </summary>
  ''' <param name="StandardNormalValue">Input argument to statistical function</param>
  ''' <returns>Probability Distribution function of the Standard Normal Distribution (cumulative distribution)</returns>
  Public Overloads Shared Function Phi(ByVal StandardNormalValue As Int64) As Double?
    Return Phi(CType(StandardNormalValue, Double?))
  End Function

  ''' <summary>
  ''' Returns the value found on the Standard Normal Distribution table corresponding to the Argument
  ''' </summary>
  ''' <param name="StandardNormalValue">Input argument to statistical function</param>
  ''' <returns>Probability Distribution function of the Standard Normal Distribution (cumulative distribution)</returns>
  Public Overloads Shared Function Phi(ByVal StandardNormalValue As Int64?) As Double?
    If StandardNormalValue.HasValue Then
      Return Phi(If(StandardNormalValue Is Nothing, DirectCast(Nothing, Double?), Convert.ToDouble(StandardNormalValue.GetValueOrDefault)))
    Else
      Return Nothing
    End If
  End Function


  ''' <summary>
  ''' Returns the value found on the Right-Tailed Standard Normal Distribution table corresponding to the Argument
  ''' </summary>
  ''' <param name="StandardNormalValue">Input argument to statistical function</param>
  ''' <returns>Probability Distribution function of the Standard Normal Distribution (cumulative distribution)</returns>
  Public Overloads Shared Function QPhi(ByVal StandardNormalValue As Decimal) As Double?
    Return QPhi(CType(StandardNormalValue, Double?))
  End Function

  ''' <summary>
  ''' Returns the value found on the Right-Tailed Standard Normal Distribution table corresponding to the Argument
  ''' </summary>
  ''' <param name="StandardNormalValue">Input argument to statistical function</param>
  ''' <returns>Probability Distribution function of the Standard Normal Distribution (cumulative distribution)</returns>
  Public Overloads Shared Function QPhi(ByVal StandardNormalValue As Decimal?) As Double?
    If StandardNormalValue.HasValue Then
      Return QPhi(If(StandardNormalValue Is Nothing, DirectCast(Nothing, Double?), Convert.ToDouble(StandardNormalValue.GetValueOrDefault)))
    Else
      Return Nothing
    End If
  End Function


  ''' <summary>
  ''' Returns the value found on the Right-Tailed Standard Normal Distribution table corresponding to the Argument
  ''' </summary>
  ''' <param name="StandardNormalValue">Input argument to statistical function</param>
  ''' <returns>Probability Distribution function of the Standard Normal Distribution (cumulative distribution)</returns>
  Public Overloads Shared Function QPhi(ByVal StandardNormalValue As Double) As Double?
    Return QPhi(CType(StandardNormalValue, Double?))
  End Function

  ''' <summary>
  ''' Returns the value found on the Right-Tailed Standard Normal Distribution table corresponding to the Argument
  ''' </summary>
  ''' <param name="StandardNormalValue">Input argument to statistical function</param>
  ''' <returns>Probability Distribution function of the Standard Normal Distribution (cumulative distribution)</returns>
  Public Overloads Shared Function QPhi(ByVal StandardNormalValue As Double?) As Double?
    If StandardNormalValue.HasValue Then
      Dim PhiValue As Double? = Phi(StandardNormalValue)
      Return If(PhiValue Is Nothing, DirectCast(Nothing, Double?), 1.0 - PhiValue.GetValueOrDefault)
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' Returns the value found on the Right-Tailed Standard Normal Distribution table corresponding to the Argument
  ''' </summary>
  ''' <param name="StandardNormalValue">Input argument to statistical function</param>
  ''' <returns>Probability Distribution function of the Standard Normal Distribution (cumulative distribution)</returns>
  Public Overloads Shared Function QPhi(ByVal StandardNormalValue As Integer) As Double?
    Return QPhi(CType(StandardNormalValue, Double?))
  End Function

  ''' <summary>
  ''' Returns the value found on the Right-Tailed Standard Normal Distribution table corresponding to the Argument
  ''' </summary>
  ''' <param name="StandardNormalValue">Input argument to statistical function</param>
  ''' <returns>Probability Distribution function of the Standard Normal Distribution (cumulative distribution)</returns>
  Public Overloads Shared Function QPhi(ByVal StandardNormalValue As Integer?) As Double?
    If StandardNormalValue.HasValue Then
      Return QPhi(If(StandardNormalValue Is Nothing, DirectCast(Nothing, Double?), Convert.ToDouble(StandardNormalValue.GetValueOrDefault)))
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' Returns the value found on the Right-Tailed Standard Normal Distribution table corresponding to the Argument
  ''' </summary>
  ''' <param name="StandardNormalValue">Input argument to statistical function</param>
  ''' <returns>Probability Distribution function of the Standard Normal Distribution (cumulative distribution)</returns>
  Public Overloads Shared Function QPhi(ByVal StandardNormalValue As Int64) As Double?
    Return QPhi(CType(StandardNormalValue, Double?))
  End Function

  ''' <summary>
  ''' Returns the value found on the Right-Tailed Standard Normal Distribution table corresponding to the Argument
  ''' </summary>
  ''' <param name="StandardNormalValue">Input argument to statistical function</param>
  ''' <returns>Probability Distribution function of the Standard Normal Distribution (cumulative distribution)</returns>
  Public Overloads Shared Function QPhi(ByVal StandardNormalValue As Int64?) As Double?
    If StandardNormalValue.HasValue Then
      Return QPhi(If(StandardNormalValue Is Nothing, DirectCast(Nothing, Double?), Convert.ToDouble(StandardNormalValue.GetValueOrDefault)))
    Else
      Return Nothing
    End If
  End Function

End Class

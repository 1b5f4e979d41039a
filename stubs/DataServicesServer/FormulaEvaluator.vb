''' <summary>
''' Works out an algorithm's saved formula (its AlgorithmStack items in stack order, infix): operands,
''' placeholders (each taking the value given), the operators and the functions the calculation
''' manager offers (their IDs as its Operators and Functions enums number them).
''' </summary>
Friend Class FormulaEvaluator

    Private ReadOnly m_Items As List(Of AlgorithmStack)
    Private ReadOnly m_PlaceholderValue As Decimal
    Private m_Position As Integer

    Friend Sub New(Items As List(Of AlgorithmStack), PlaceholderValue As Decimal)
        m_Items = Items
        m_PlaceholderValue = PlaceholderValue
    End Sub

    ''' <summary>The formula's value; a division by zero throws DivideByZeroException.</summary>
    Friend Function Evaluate() As Decimal
        m_Position = 0
        Dim value = Expression()
        If m_Position < m_Items.Count Then Throw New FaultException("The formula has an item it can't place at position " & m_Position & ".")
        Return value
    End Function

    Private Function OperatorAt() As Integer
        If m_Position < m_Items.Count AndAlso m_Items(m_Position).ctAlgorithmOperatorID.HasValue Then Return m_Items(m_Position).ctAlgorithmOperatorID.Value
        Return 0
    End Function

    Private Sub Expect(OperatorID As Integer)
        If OperatorAt() <> OperatorID Then Throw New FaultException("The formula lacks an operator " & OperatorID & " at position " & m_Position & ".")
        m_Position += 1
    End Sub

    ' Plus (1) and Minus (2).
    Private Function Expression() As Decimal
        Dim value = Term()
        While OperatorAt() = 1 OrElse OperatorAt() = 2
            Dim op = OperatorAt()
            m_Position += 1
            value = If(op = 1, value + Term(), value - Term())
        End While
        Return value
    End Function

    ' Multiply (3), Divide (4) and Modulo (5).
    Private Function Term() As Decimal
        Dim value = Factor()
        While OperatorAt() >= 3 AndAlso OperatorAt() <= 5
            Dim op = OperatorAt()
            m_Position += 1
            Dim right = Factor()
            Select Case op
                Case 3 : value *= right
                Case 4 : value /= right
                Case Else : value = value Mod right
            End Select
        End While
        Return value
    End Function

    ' A value followed by Percentage (9) signs: each one takes a hundredth.
    Private Function Factor() As Decimal
        Dim value = Primary()
        While OperatorAt() = 9
            m_Position += 1
            value /= 100D
        End While
        Return value
    End Function

    Private Function Primary() As Decimal
        If m_Position >= m_Items.Count Then Throw New FaultException("The formula ends where a value is expected.")
        Dim item = m_Items(m_Position)
        If item.ctAlgorithmPlaceholderID.HasValue Then
            m_Position += 1
            Return m_PlaceholderValue
        End If
        If item.ctAlgorithmFunctionID.HasValue Then
            m_Position += 1
            Expect(6)
            Dim args As New List(Of Decimal) From {Expression()}
            While OperatorAt() = 8
                m_Position += 1
                args.Add(Expression())
            End While
            Expect(7)
            Select Case item.ctAlgorithmFunctionID.Value
                Case 1 : Return Math.Round(args(0), If(args.Count > 1, CInt(args(1)), 0))
                Case 2 : Return Math.Ceiling(args(0))
                Case 3 : Return Math.Floor(args(0))
                Case 4 : Return args.Max()
                Case 5 : Return args.Min()
                Case 6 : Return args.First()
                Case Else : Throw New FaultException("The formula has an unknown function " & item.ctAlgorithmFunctionID.Value & ".")
            End Select
        End If
        Select Case OperatorAt()
            Case 6
                m_Position += 1
                Dim value = Expression()
                Expect(7)
                Return value
            Case 2
                m_Position += 1
                Return -Primary()
        End Select
        If item.Operand IsNot Nothing AndAlso Not item.ctAlgorithmOperatorID.HasValue Then
            m_Position += 1
            Return Convert.ToDecimal(item.Operand, Globalization.CultureInfo.InvariantCulture)
        End If
        Throw New FaultException("The formula has an operator where a value is expected, at position " & m_Position & ".")
    End Function

End Class

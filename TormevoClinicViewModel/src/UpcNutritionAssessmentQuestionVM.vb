' Holds one nutrition assessment question with its numeric answer, validates that answer, and
' judges it against the question's acceptable-value operator and threshold. Editing the answer
' marks the page dirty, revalidates it and switches off the acceptability display. Evaluate
' switches the display back on, and IsAnswerAcceptable recomputes and caches its result each time
' it is read. AnswerAcceptableHasValue reads that cache, so it reflects the most recent read of
' IsAnswerAcceptable. A separate WPF validation rule checks the bound question through its binding
' group and rejects a missing answer.
Imports Tormevo.Clinic.ViewModel.Resources

Public Class UpcNutritionAssessmentQuestionVM

    Inherits ViewModelBase

    '****************************************************************************************************
    ' Members
    '****************************************************************************************************
    Private m_IsHighlighted As Boolean = False
    Private m_UpcNutritionAssessmentQuestionModel As Model.UpcNutritionAssessmentQuestion   ' Nutritional Assessment Question Model
    Private m_Answer As Nullable(Of Decimal)                            ' Answer to the question
    Private m_IsAnswerAcceptable As Boolean?                            ' Whether or not the answer is acceptable
    ''' <summary>
    ''' Gate for AnswerAcceptableHasValue: false from construction and after every answer edit, and
    ''' true only after Evaluate.
    ''' </summary>
    Private m_EvaluateWhetherItsAcceptable As Boolean

    '****************************************************************************************************
    ' Properties
    '****************************************************************************************************
    Public ReadOnly Property UpcNutritionAssessmentQuestionModel As Model.UpcNutritionAssessmentQuestion
        Get
            Return m_UpcNutritionAssessmentQuestionModel
        End Get
    End Property

    Public ReadOnly Property ID() As Integer
        Get
            Return m_UpcNutritionAssessmentQuestionModel.ID
        End Get
    End Property

    Public Property IsHighlighted() As Boolean
        Get
            Return m_IsHighlighted
        End Get
        Set(ByVal value As Boolean)
            m_IsHighlighted = value
            Me.RaisePropertyChanged("IsHighlighted")
        End Set
    End Property

    Public ReadOnly Property QuestionText As String
        Get
            Return m_UpcNutritionAssessmentQuestionModel.QuestionText
        End Get
    End Property

    Public Property Answer As Nullable(Of Decimal)
        Get
            Return m_Answer
        End Get
        Set(value As Nullable(Of Decimal))
            m_Answer = value
            ' No longer evaluate whether its acceptable once answer has changed, this allows the red borders to disappear while its changed
            m_EvaluateWhetherItsAcceptable = False
            ' The cache holds the result of the last IsAnswerAcceptable read. The acceptability
            ' display could only have been showing when that cache had a value, so only then is a
            ' refresh raised.
            If m_IsAnswerAcceptable.HasValue Then
                RaisePropertyChanged("AnswerAcceptableHasValue")
            End If
            Me.PageIsDirty = True
            Validate("Answer")
            Me.RaisePropertyChanged("Answer")
        End Set
    End Property
    ''' <summary>
    ''' Only the "Answer" name has rules. The highlight is reset first and is set again by any error
    ''' found.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)

        ' Clear all validation errors
        Me.ClearValidationErrors(propertyName)
        Me.IsHighlighted = False
        If String.Equals(propertyName, "Answer") Then
            ' A value over the model's maximum gives the out-of-range error; otherwise a missing
            ' value gives the required error, so at most one message is added.
            If m_Answer.HasValue AndAlso m_Answer > Model.UpcNutritionAssessmentAnswer.AnswerValueMaxValue Then
                ' The answer is too big
                Me.AddValidationError("Answer", StringTable.Upc.ValidationErrorMessages.NutritionAssessmentAnswerValueInvalid, MessageType.Erratum)
                Me.IsHighlighted = True
            Else
                ' Answer value is required
                If Not m_Answer.HasValue Then
                    Dim dataField As String = Me.QuestionText
                    ' The prompt prefix is stripped to name the field, so a question text of
                    ' "Enter the Protein" formats the message with "Protein".
                    Me.AddValidationError("Answer", String.Format(StringTable.Upc.ValidationErrorMessages.NutritionAssessmentAnswerValueRequired, dataField.Replace("Enter the ", "")), MessageType.Erratum)
                    Me.IsHighlighted = True
                End If
            End If
        End If

    End Sub
    Public ReadOnly Property AnswerAcceptableHasValue As Boolean
        Get
            ' True only when a cached result exists and Evaluate has run since the last answer
            ' edit.
            Return m_IsAnswerAcceptable.HasValue And m_EvaluateWhetherItsAcceptable
        End Get
    End Property
    Public ReadOnly Property IsAnswerAcceptable As Boolean?
        Get
            If m_Answer.HasValue Then
                ' Example: with operator "<=" and an acceptable value of 10, an answer of 8 gives
                ' True and 12 gives False. The result is stored so AnswerAcceptableHasValue can
                ' see it.
                m_IsAnswerAcceptable = OperatorCompare(m_UpcNutritionAssessmentQuestionModel.AcceptableValueOperator, m_Answer.Value, m_UpcNutritionAssessmentQuestionModel.AcceptableValue)
            Else
                ' A missing answer clears the cache, which turns AnswerAcceptableHasValue false.
                m_IsAnswerAcceptable = Nothing
            End If
            Return m_IsAnswerAcceptable
        End Get
    End Property

    '****************************************************************************************************
    ' Constructors
    '****************************************************************************************************
    Public Sub New(ByVal upcNutritionAssessmentQuestionObj As Model.UpcNutritionAssessmentQuestion)

        ' Verify parameters
        If (upcNutritionAssessmentQuestionObj Is Nothing) Then
            ' Every read-only property reads the model, so a null model is refused here rather
            ' than failing later.
            Throw New ArgumentNullException("upcNutritionAssessmentQuestionObj")
        Else
            m_EvaluateWhetherItsAcceptable = False
            m_UpcNutritionAssessmentQuestionModel = upcNutritionAssessmentQuestionObj
        End If
    End Sub

    Public Overrides Sub CheckPreSaveValidation()

        If (Not HasBeenValidated("Answer")) Then
            ' Assigning the field back through the property validates an answer that was never
            ' edited, but it also marks the page dirty and switches off the acceptability display,
            ' as the setter always does.
            Me.Answer = m_Answer
        End If

    End Sub
    Public Sub Evaluate()
        m_EvaluateWhetherItsAcceptable = True
        ' Raising IsAnswerAcceptable makes bindings read it again, which refreshes the cache that
        ' AnswerAcceptableHasValue depends on.
        Me.RaisePropertyChanged("IsAnswerAcceptable", "AnswerAcceptableHasValue")
    End Sub

    Private Function OperatorCompare(ByVal operatorObj As Model.Lookup.Operator, ByVal leftOperand As Decimal, ByVal rightOperand As Decimal) As Boolean
        ' Spaces around the stored symbol are ignored. Any symbol other than the five listed
        ' yields False, meaning the answer counts as not acceptable.
        Select Case operatorObj.Symbol.Trim()
            Case "<"
                Return leftOperand < rightOperand
            Case "<="
                Return leftOperand <= rightOperand
            Case ">"
                Return leftOperand > rightOperand
            Case ">="
                Return leftOperand >= rightOperand
            Case "="
                Return leftOperand = rightOperand
            Case Else
                Return False
        End Select
    End Function
End Class

Public Class UPCNutritionAssessmentQuestionValidationRule
    Inherits System.Windows.Controls.ValidationRule

    Public Overrides Function Validate(ByVal Value As Object, ByVal CultureInfo As System.Globalization.CultureInfo) As System.Windows.Controls.ValidationResult

        ' Store error message here
        Dim ErrorMessage As String = Nothing

        ' Get the Vm for the nutrition assessment question match the answer to this question
        Dim UpcNutritionAssessmentQuestion As UpcNutritionAssessmentQuestionVM = Nothing

        ' Value must be a BindingGroup with at least one item, or the cast or the index throws. If
        ' the first item is some other type, the rule passes.
        If TypeOf (CType(Value, System.Windows.Data.BindingGroup).Items(0)) Is UpcNutritionAssessmentQuestionVM Then
            ' Good VM type interface
            UpcNutritionAssessmentQuestion = CType(CType(Value, System.Windows.Data.BindingGroup).Items(0), UpcNutritionAssessmentQuestionVM)

            ' Clear all errors
            UpcNutritionAssessmentQuestion.ClearValidationErrors("UpcNutritionAssessmentQuestions")

            ' Value is required
            If UpcNutritionAssessmentQuestion.Answer Is Nothing Then
                ' Uses the same message and the same prefix stripping as the view model's own
                ' required check.
                ErrorMessage = String.Format(StringTable.Upc.ValidationErrorMessages.NutritionAssessmentAnswerValueRequired, UpcNutritionAssessmentQuestion.QuestionText.Replace("Enter the ", ""))
            End If
        End If

        ' Check for error 
        If ErrorMessage IsNot Nothing Then
            Return New System.Windows.Controls.ValidationResult(False, ErrorMessage)
        End If

        ' Reached only while ErrorMessage is still Nothing, so the result is valid.
        Return New System.Windows.Controls.ValidationResult(True, ErrorMessage)

    End Function

End Class

''' <summary>
''' Date-of-birth and date checks that return a StringTable message, or Nothing when the date is
''' acceptable, and a missing birth date gets the Required message. A woman's birth date is
''' converted to an age in months and checked against the WomanAgeRange element. Only the three
''' Impossible results produce the range message, formatted with the element's minimum and maximum,
''' so warnings pass. A child's birth date fails when it is after today or more than 1825 days
''' before today, so 1825 days passes and 1826 fails. ValidateDate accepts dates from its fixed
''' lower bound through today, comparing date parts only, and on failure writes both bounds to
''' errorText and returns False.
''' </summary>
Public Module Validations

    Public Function WomanDateOfBirth(DateOfBirth As Date?) As String

        If Not DateOfBirth.HasValue Then
            Return StringTable.Participant.ValidationErrorMessages.DateOfBirth.Required
        End If

        'Woman's WIC AgeRange
        Dim result = New Model.WICElementValidationResultAgeHelper(
                 Model.WICElementRangeValidation.Validate(
                     Model.WICElement.WomanAgeRange,
                     New Model.Age(CDate(DateOfBirth)).AgeInMonths))

        'note: result = Warning if the participant is <10 or >50. It is not >55, Impossible to be >55
        If (result.Result = Model.WICElementValidationResult.ImpossibleBelowOrEqualMaxValue _
        OrElse result.Result = Model.WICElementValidationResult.ImpossibleGreaterThanOrEqualMaxValue) _
        OrElse result.Result = Model.WICElementValidationResult.ImpossibleBelowMinValue Then
            Return String.Format(StringTable.Participant.ValidationErrorMessages.DateOfBirth.WomanInvalidDOB_impossible, result.MinValue, result.MaxValue)
        Else
            Return Nothing
        End If

    End Function

    Public Function ChildDataOfBirth(DateOfBirth As Date?) As String
        Dim result As String = String.Empty
        If Not DateOfBirth.HasValue Then
            result = StringTable.Participant.ValidationErrorMessages.DateOfBirth.Required
        ElseIf DateDiff(DateInterval.Day, Model.TormevoDate.Today.Date, DateOfBirth.Value.Date) > 0 Then
            result = StringTable.Participant.ValidationErrorMessages.DateOfBirth.NotValidWithTodayDate
        ElseIf DateDiff(DateInterval.Day, DateOfBirth.Value.Date, Model.TormevoDate.Today.Date) > 1825 Then
            result = StringTable.Participant.ValidationErrorMessages.DateOfBirth.ChildInvalidDOB
        Else : result = Nothing
        End If

        Return result
    End Function

    Public Function ValidateDate(ByVal value As Date, ByRef errorText As String) As Boolean

        Dim MinDate = New Date(1900, 1, 1)
        Dim MaxDate = New Date(Model.TormevoDate.Year, Model.TormevoDate.Month, Model.TormevoDate.Day)
        If value.Date < MinDate OrElse value.Date > MaxDate Then
            errorText = String.Format(StringTable.ValidationErrorMessages.SqlDate.SqlDateMinMax, MinDate.ToString("MM/dd/yyyy"), MaxDate.ToString("MM/dd/yyyy"))
            Return False
        End If

        Return True

    End Function

End Module

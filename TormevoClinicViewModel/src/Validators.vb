' Defines WPF validation rules. The two income rules take an IncomeDetailVM from a BindingGroup
' and clear its earlier "IncomeDetail" errors. They then join the message of every failed check
' into one string, store that string on the view model and return it in the ValidationResult. The
' screening rule runs the same checks but skips the income proof check and accepts a zero amount.
' The other rules each check one bound value (ZIP code, date, required text, SSN) and return a
' fixed message when it fails.
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports System.Windows.Controls

Public Class IncomeDetailsValidationRule
    Inherits ValidationRule
    Public Overrides Function Validate(value As Object, cultureInfo As CultureInfo) As ValidationResult
        Dim _error As String = Nothing
        Dim IncomeDetailVMobj As IncomeDetailVM = Nothing
        ' The value must be a BindingGroup with at least one item: CType throws for any other
        ' object and Items(0) reads the first item. Only that first item is validated.
        Dim blgrp = CType(value, System.Windows.Data.BindingGroup)
        Dim objIncomeVM = blgrp.Items(0)

        ' If the first item is not an IncomeDetailVM, no check runs, _error stays Nothing and the
        ' rule reports success.
        If TypeOf objIncomeVM Is IncomeDetailVM Then
            IncomeDetailVMobj = CType(objIncomeVM, IncomeDetailVM)
            IncomeDetailVMobj.ClearValidationErrors("IncomeDetail")
            If IncomeDetailVMobj.IncomeSource.IncomeSourceModel Is Nothing Then
                _error &= StringTable.IncomeContact.ValidationErrorMessages.IncomeDetail.IncomeSourceRequired & vbCrLf
            End If

            'Income Proof should be blank and not required if shows as "Pending Income proof" on the screen
            If Tormevo.Model.SystemConfiguration.Current.PendingIncomeProof OrElse ((IncomeDetailVMobj.IncomeProof.IncomeProofModel IsNot Nothing) AndAlso (Not (IncomeDetailVMobj.IncomeProof.IncomeProofModel.IsNoProof.HasValue AndAlso IncomeDetailVMobj.IncomeProof.IncomeProofModel.IsNoProof.Value))) Then
                If (Tormevo.Model.SystemConfiguration.Current.PendingIncomeProof) Then
                    If Tormevo.Model.Configuration.Current.IncomeProofs.Any(Function(_IP) (_IP.IsNoProof.HasValue AndAlso _IP.IsNoProof.Value)) AndAlso IncomeDetailVMobj.IncomeProof.IncomeProofModel Is Nothing Then
                        _error &= StringTable.IncomeContact.ValidationErrorMessages.IncomeDetail.IncomeProofRequired & vbCrLf
                    End If
                End If
            Else
                _error &= StringTable.IncomeContact.ValidationErrorMessages.IncomeDetail.IncomeProofRequired & vbCrLf
            End If

            ' A missing frequency wrapper or model gives one error. The else branch applies only
            ' to the frequency whose ID is 1, which needs HoursPerWeek of at least 1. For example,
            ' HoursPerWeek 0 or no value adds the hours error.
            If IncomeDetailVMobj.IncomeFrequency Is Nothing OrElse IncomeDetailVMobj.IncomeFrequency.IncomeFrequencyModel Is Nothing Then
                _error &= StringTable.IncomeContact.ValidationErrorMessages.IncomeDetail.IncomeFrequencyRequired & vbCrLf
            ElseIf IncomeDetailVMobj.IncomeFrequency.ID = 1 AndAlso Not (IncomeDetailVMobj.HoursPerWeek.HasValue AndAlso IncomeDetailVMobj.HoursPerWeek.Value >= 1) Then
                _error &= StringTable.IncomeContact.ValidationErrorMessages.IncomeDetail.HoursPerWeekRequired & vbCrLf
            End If
            ' Here the amount must be strictly positive, so 0 fails. The screening rule below
            ' allows 0.
            If IncomeDetailVMobj.Amount <= 0 Then
                _error &= StringTable.IncomeContact.ValidationErrorMessages.IncomeDetail.IncomeDetailAmountError
            End If
            If IncomeDetailVMobj.Duration <= 0 Then
                _error &= StringTable.IncomeContact.ValidationErrorMessages.IncomeDetail.IncomeDetailDurationError
            ElseIf IncomeDetailVMobj.IncomeFrequency IsNot Nothing AndAlso IncomeDetailVMobj.IncomeFrequency.IncomeFrequencyModel IsNot Nothing Then
                ' Duration may not exceed the selected frequency's CalculationFactor. For example,
                ' a factor of 52 with a duration of 60 adds the invalid-duration message formatted
                ' with 52. This check runs only when duration is positive and a frequency model
                ' exists.
                If IncomeDetailVMobj.Duration > IncomeDetailVMobj.IncomeFrequency.IncomeFrequencyModel.CalculationFactor Then
                    _error &= String.Format(StringTable.IncomeContact.ValidationErrorMessages.IncomeDetail.IncomeDetailDurationInvalid, IncomeDetailVMobj.IncomeFrequency.IncomeFrequencyModel.CalculationFactor)
                End If
            End If
        End If

        ' Any failed check leaves _error non-empty. The combined text is stored on the view model
        ' so other code can show it, and it is also returned as the failure message.
        If _error IsNot Nothing Then
            IncomeDetailVMobj.AddValidationError("IncomeDetail", _error, MessageType.Erratum)
            Return New ValidationResult(False, _error)
        End If

        Return New ValidationResult(True, _error)
    End Function
End Class

Public Class IncomeScreeningDetailsValidationRule
    Inherits ValidationRule
    ''' <summary>
    ''' Runs the same flow as IncomeDetailsValidationRule without the income proof check, and with a
    ''' negative amount as the only amount error.
    ''' </summary>
    Public Overrides Function Validate(value As Object, cultureInfo As CultureInfo) As ValidationResult
        Dim _error As String = Nothing
        Dim IncomeDetailVMobj As IncomeDetailVM = Nothing
        Dim blgrp = CType(value, System.Windows.Data.BindingGroup)
        Dim objIncomeVM = blgrp.Items(0)

        If TypeOf objIncomeVM Is IncomeDetailVM Then

            IncomeDetailVMobj = CType(objIncomeVM, IncomeDetailVM)
            IncomeDetailVMobj.ClearValidationErrors("IncomeDetail")

            If IncomeDetailVMobj.IncomeSource.IncomeSourceModel Is Nothing Then
                _error &= StringTable.IncomeContact.ValidationErrorMessages.IncomeDetail.IncomeSourceRequired & vbCrLf
            End If

            If IncomeDetailVMobj.IncomeFrequency Is Nothing OrElse IncomeDetailVMobj.IncomeFrequency.IncomeFrequencyModel Is Nothing Then
                _error &= StringTable.IncomeContact.ValidationErrorMessages.IncomeDetail.IncomeFrequencyRequired & vbCrLf
            ElseIf IncomeDetailVMobj.IncomeFrequency.ID = 1 AndAlso Not (IncomeDetailVMobj.HoursPerWeek.HasValue AndAlso IncomeDetailVMobj.HoursPerWeek.Value >= 1) Then
                _error &= StringTable.IncomeContact.ValidationErrorMessages.IncomeDetail.HoursPerWeekRequired & vbCrLf
            End If
            ' An amount of 0 passes here, unlike the detail rule.
            If IncomeDetailVMobj.Amount < 0 Then
                _error &= StringTable.IncomeContact.ValidationErrorMessages.IncomeDetail.IncomeDetailAmountError
            End If
            If IncomeDetailVMobj.Duration <= 0 Then
                _error &= StringTable.IncomeContact.ValidationErrorMessages.IncomeDetail.IncomeDetailDurationError
            ElseIf IncomeDetailVMobj.IncomeFrequency IsNot Nothing AndAlso IncomeDetailVMobj.IncomeFrequency.IncomeFrequencyModel IsNot Nothing Then
                If IncomeDetailVMobj.Duration > IncomeDetailVMobj.IncomeFrequency.IncomeFrequencyModel.CalculationFactor Then
                    _error &= String.Format(StringTable.IncomeContact.ValidationErrorMessages.IncomeDetail.IncomeDetailDurationInvalid, IncomeDetailVMobj.IncomeFrequency.IncomeFrequencyModel.CalculationFactor)
                End If
            End If
        End If

        If _error IsNot Nothing Then
            IncomeDetailVMobj.AddValidationError("IncomeDetail", _error, MessageType.Erratum)
            Return New ValidationResult(False, _error)
        End If

        Return New ValidationResult(True, _error)
    End Function
End Class

Public Class ZipCodeValidator
    Inherits ValidationRule
    Public Overrides Function Validate(value As Object, cultureInfo As CultureInfo) As ValidationResult
        ' Empty input passes, and hyphens are removed before any digit check. For example,
        ' "12345-6789" becomes "123456789" (9 digits, valid), and "1234" fails the length check.
        Dim _value As String = CStr(value)

        'Zipcode is optional in case of shelters
        If String.IsNullOrEmpty(_value) Then
            Return New ValidationResult(True, Nothing)
        End If

        'Strip out '-' characters 
        _value = Replace(_value, "-", "").Trim()

        ' \D matches any non-digit left after hyphens and outer spaces are removed, so "12 345" or
        ' "1234A" fails as non-numeric.
        If Regex.IsMatch(_value, "\D") Then
            Return New ValidationResult(False, "ZipCode must be numeric")
        ElseIf _value.Length <> 0 AndAlso _value.Length <> 5 AndAlso _value.Length <> 9 Then
            Return New ValidationResult(False, "ZipCode must contain 5 or 9 digits")
        End If
        Return New ValidationResult(True, Nothing)
    End Function
End Class


Public Class DateValidator
    Inherits ValidationRule
    Public Overrides Function Validate(value As Object, cultureInfo As CultureInfo) As ValidationResult
        ' Three checks run in order, and each returns the same message. The text must be present,
        ' must match one or two digits for each of the first two parts and two to four digits for
        ' the year (separated by slashes), and must parse as a date later than 1/1/1753.
        Dim _value As String = CStr(value)
        Dim parsedDate As Date

        If String.IsNullOrEmpty(_value) Then
            Return New ValidationResult(False, "Please select a Valid Date")
        ElseIf Not Regex.IsMatch(_value, "^\d{1,2}\/\d{1,2}\/\d{2,4}$") Then
            Return New ValidationResult(False, "Please select a Valid Date")
        ElseIf Not Date.TryParse(_value, parsedDate) OrElse Not parsedDate > Date.Parse("1/1/1753") Then
            Return New ValidationResult(False, "Please select a Valid Date")
        End If

        Return New ValidationResult(True, Nothing)
    End Function
End Class


Public Class RequiredFieldValidator
    Inherits ValidationRule
    Public Overrides Function Validate(value As Object, cultureInfo As CultureInfo) As ValidationResult
        ' Only a null or zero-length string fails. Spaces alone pass.
        If String.IsNullOrEmpty(CStr(value)) Then
            Return New ValidationResult(False, "It's a Required Field")
        End If
        Return New ValidationResult(True, Nothing)
    End Function
End Class

Public Class SSNValidator
    Inherits ValidationRule
    Public Overrides Function Validate(value As Object, cultureInfo As CultureInfo) As ValidationResult
        ' A Nothing value becomes an empty string, so a blank SSN is treated as not given and
        ' passes.
        Dim _value As String = If(CStr(value), String.Empty)
        Dim ssn As String
        ' All hyphens are removed, so "123-45-6789" becomes "123456789" and passes. "12345678" (8
        ' digits) or any letter fails the nine-digit pattern.
        ssn = If(_value.Contains("-"), Regex.Replace(_value, "-", String.Empty), _value)
        If ssn.Length = 0 Then
            Return New ValidationResult(True, Nothing)
        ElseIf Not Regex.IsMatch(ssn, "^\d{9}$") Then
            Return New ValidationResult(False, "SSN is Invalid")
        End If
        Return New ValidationResult(True, Nothing)
    End Function
End Class

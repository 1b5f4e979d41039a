Imports System.Globalization
Imports System.Windows.Controls

Imports Tormevo.Framework

#Region " Family Telephone Validation "

''' <summary>
''' A <seealso cref="ValidationRule">validation rule</seealso> that manages
''' validating a <see cref="FamilyTelephoneVM"></see> entity.
''' </summary>
Public Class FamilyTelephoneValidationRule
    Inherits ValidationRule

#Region " Private Member Variables "

#End Region '  Private Member Variables


#Region " Base Class Overrides "

    ''' <summary>
    ''' Validates a given object. 
    ''' </summary>
    ''' <param name="value"></param>
    Public Overrides Function Validate(ByVal value As Object,
                                       ByVal cultureInfo As CultureInfo) As ValidationResult

        Dim ErrorMessage As String = Nothing
        Dim FamilyTele As FamilyTelephoneVM = Nothing

        '  Wrap the object in whatever implementation we desire...
        '  This also assures that we have the right object.
        If TypeOf ValidationHelper.GetFirstItemInBindgingGroup(value) Is FamilyTelephoneVM Then

            '  Wrap the object in whatever implementation we desire...
            '  This also assures that we have the right object.
            FamilyTele = DirectCast(ValidationHelper.GetFirstItemInBindgingGroup(value), FamilyTelephoneVM)

            '  For a complex model, there could be one or more errors contained within
            '  the current object model (FamilyTele). These errors are bound to a textblock.
            FamilyTele.ClearValidationErrors("Phone")

            '  The number is REQUIRED.
            If String.IsNullOrEmpty(FamilyTele.Number) Then
                ErrorMessage &= StringTable.ValidationErrorMessages.PhoneNumber.Required

            Else

                ' The checks run in order and only the first failure is recorded, so
                ' ErrorMessage holds at most one message despite the &=.
                If Not Formatting.US.ValidatePhoneNumberFormat(PhoneNumber:=FamilyTele.Number) Then
                    ErrorMessage &= StringTable.ValidationErrorMessages.PhoneNumber.InvalidFormat

                ElseIf Not Formatting.US.ValidateAreaCodeFormat(PhoneNumber:=FamilyTele.Number) Then
                    ErrorMessage &= StringTable.ValidationErrorMessages.PhoneNumber.InvalidAreaCode

                ElseIf FamilyTele.IsAutoDial AndAlso FamilyTele.IsDoNotCall Then
                    ErrorMessage &= StringTable.ValidationErrorMessages.PhoneNumber.AutodialerAndDonotcall
                End If

            End If

        End If

        ' ErrorMessage is set only inside the type check, so FamilyTele is never Nothing here.
        If ErrorMessage IsNot Nothing Then
            FamilyTele.AddValidationError("Phone", ErrorMessage, MessageType.Erratum)
            Return New ValidationResult(isValid:=False, errorContent:=ErrorMessage)
        End If

        ' On success errorContent is Nothing, since ErrorMessage was never assigned.
        Return New ValidationResult(isValid:=True, errorContent:=ErrorMessage)

    End Function

#End Region '  Base Class Overrides

End Class

#End Region ' Family Telephone Validation

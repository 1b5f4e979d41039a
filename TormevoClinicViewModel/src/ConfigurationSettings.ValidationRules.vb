' Validates one configuration property by name: it clears that property's old errors, applies the
' rule for that name, records any failure, then raises a change notification for the same name.
' Names without a rule end with no errors. Cross-field rules refresh errors only on the property
' named.
Imports Tormevo.Framework.Model
Imports Tormevo.Framework.ViewModel
Imports Tormevo.Framework.ViewModel.Interfaces

Partial Public Class ConfigurationSettings
    Inherits ViewModelBase

    Private Sub Validate(param As String)

        ' Clearing first lets a passing value drop errors left by an earlier failing check.
        ClearValidationErrors(param)

        If param = NameOf(SecurityPermissionsGracePeriodMinutes) Then
            ' Allowed range is 1 to 60, e.g. 45 passes while Nothing, 0 or 61 fail.
            If SecurityPermissionsGracePeriodMinutes Is Nothing OrElse SecurityPermissionsGracePeriodMinutes = 0 OrElse SecurityPermissionsGracePeriodMinutes > 60 Then
                AddValidationError(param, StringTable.Security.SystemConfiguration.SecurityPermissionsGracePeriodMinutes, MessageType.Erratum)
            End If
        ElseIf param = NameOf(PlaceCAPOrderInAdvanceDays) Then
            If PlaceCAPOrderInAdvanceDays Is Nothing OrElse PlaceCAPOrderInAdvanceDays = 0 Then
                AddValidationError(param, StringTable.ConfigurationSettings.ErrorMessages.PlaceCAPOrderInAdvanceDays, MessageType.Erratum)
            End If
        ElseIf param = NameOf(MaximumNumberOfLinesAllowedPerCheck) Then
            ' A zero on either side skips the check, e.g. 0 lines with 8 food items passes, but 5
            ' lines with 8 food items fails.
            If MaximumNumberOfLinesAllowedPerCheck <> 0 And MaximumNumberofFoodItemsAllowedPerCheck <> 0 Then
                If MaximumNumberOfLinesAllowedPerCheck < MaximumNumberofFoodItemsAllowedPerCheck Then
                    AddValidationError(param, StringTable.ConfigurationSettings.ErrorMessages.PerCheckCrossValidation, MessageType.Erratum)
                End If
            End If
        ElseIf param = NameOf(VendorPortalApplicationSubmittedMessage) Then
            If Not VendorPortalPriceSurveyDisabled AndAlso String.IsNullOrWhiteSpace(VendorPortalApplicationSubmittedMessage) Then
                AddValidationError(param, VendorPortalApplicationSubmittedMessageRequired, MessageType.Erratum)
            End If
        ElseIf param = NameOf(VendorPortalAppUploadVendorForms) Then
            ' Instructions without the upload option enabled are flagged on the option itself.
            If Not VendorPortalAppUploadVendorForms _
                AndAlso Not String.IsNullOrWhiteSpace(VendorPortalAppInstructionUploadVendorForms) Then
                AddValidationError(param, VendorPortalApplicationUploadVendorFormsRequired, MessageType.Erratum)
            End If
        ElseIf param = NameOf(VendorPortalAppInstructionUploadVendorForms) Then
            If VendorPortalAppUploadVendorForms _
                AndAlso String.IsNullOrWhiteSpace(VendorPortalAppInstructionUploadVendorForms) Then
                AddValidationError(param, VendorPortalApplicationUploadInstructionsRequired, MessageType.Erratum)
            End If
        End If

        ' Raised after the errors change, so listeners see the updated result.
        RaisePropertyChanged(param)

    End Sub

End Class

' Validates an EBT address text field against its configured maximum length and records a
' validation error on the given view model when the value is too long.
Imports Tormevo.Model

Public Module EBTValidation

    Public Sub ValidateEBTStringLength(ByVal viewModel As ViewModelBase, ByVal StringProperty As EBTStringPropertyEnum, ByVal PropertyName As String, ByVal PropertyLabel As String, ByVal PropertyValue As String)
        ' Null, empty or whitespace-only values are never checked, so they add no error.
        If Not String.IsNullOrWhiteSpace(PropertyValue) Then
            Dim maxLength = 0

            Select Case StringProperty
                Case EBTStringPropertyEnum.StreetAddress1
                    maxLength = SystemConfiguration.Current.EBTSystemStreetAddress1MaxLength
                Case EBTStringPropertyEnum.StreetAddress2
                    maxLength = SystemConfiguration.Current.EBTSystemStreetAddress2MaxLength
                Case EBTStringPropertyEnum.City
                    maxLength = SystemConfiguration.Current.EBTSystemCityMaxLength
            End Select

            ' A property with no matching case keeps maxLength 0, and a configured limit of 0 or
            ' below also takes neither branch, so no error is added.
            If PropertyValue.Length > maxLength Then
                ' A limit of exactly 1 uses a separate message that is formatted with the label
                ' only.
                If maxLength = 1 Then
                    Dim msg1 = String.Format(StringTable.EBT.InformationMessages.InvalidStringLength1, PropertyLabel)
                    viewModel.AddValidationError(PropertyName, msg1, MessageType.Erratum)
                    Exit Sub
                ElseIf maxLength > 1 Then
                    Dim msg = String.Format(StringTable.EBT.InformationMessages.InvalidStringLength, PropertyLabel, maxLength)
                    viewModel.AddValidationError(PropertyName, msg, MessageType.Erratum)
                    Exit Sub
                End If
            End If

        End If
    End Sub
    
End Module

' Validates a WPF BindingGroup whose first item is a clinic, local agency or state holiday view
' model, and requires a date, a name and a level. The same steps run for each of the three types.
' They clear the item's earlier "Holiday" errors and build one message that joins the text for
' each missing field with a line break. If that message is not empty, they record it on the item
' as an Erratum and return a failing result. Items of any other type pass unchecked.
Imports System.Globalization
Imports System.Windows.Controls

Public Class ClinicHolidayValidationRule
    Inherits ValidationRule

    ''' <summary>
    ''' Expects value to be a BindingGroup with at least one item: any other value makes the cast
    ''' fail, and an empty group makes Items(0) throw. Only the first item in the group is checked.
    ''' </summary>
    Public Overrides Function Validate(ByVal value As Object, ByVal cultureInfo As CultureInfo) As ValidationResult
        Dim strErrorMsg As String = String.Empty
        Dim bindingGrp As System.Windows.Data.BindingGroup
        bindingGrp = CType(value, System.Windows.Data.BindingGroup)
        'Can check if the errors here or even look at the errors for each sub property
        Dim item As Object = bindingGrp.Items(0)

        ' Clearing comes first so that a holiday that is now valid loses its old error, since
        ' nothing is added back when every field is filled.
        If (TypeOf (item) Is ClinicHolidayVM) Then
            Dim hol As ClinicHolidayVM = CType(item, ClinicHolidayVM)
            'Remove the previous error messags.
            hol.ClearValidationErrors("Holiday")

            If hol.HolidayDate Is Nothing Then

                strErrorMsg += "Holiday date cannot be empty"
            End If
            If String.IsNullOrEmpty(hol.Name) Then

                ' This check keeps the line break off the front: with only name and level missing,
                ' the message is "Holiday name cannot be empty" followed by CrLf and "Holiday
                ' level cannot be empty".
                If String.IsNullOrEmpty(strErrorMsg) Then
                    strErrorMsg += "Holiday name cannot be empty"
                Else
                    strErrorMsg += vbCrLf + "Holiday name cannot be empty"
                End If
            End If
            If String.IsNullOrEmpty(hol.Level) Then

                If String.IsNullOrEmpty(strErrorMsg) Then
                    strErrorMsg += "Holiday level cannot be empty"
                Else
                    strErrorMsg += vbCrLf + "Holiday level cannot be empty"
                End If
            End If

            If (Not String.IsNullOrEmpty(strErrorMsg)) Then
                hol?.AddValidationError("Holiday", strErrorMsg, MessageType.Erratum)
                ' The same text goes both to the item's own error list, for displays bound to the
                ' view model, and to the ValidationResult that WPF reports for the binding group.
                Return New ValidationResult(False, strErrorMsg.TrimEnd())
            End If
        End If

        ' Each block returns on failure, so a later block always starts with an empty message; the
        ' blocks differ only in the type they cast to.
        If (TypeOf (item) Is LocalAgencyHolidayVM) Then
            Dim hol As LocalAgencyHolidayVM = CType(item, LocalAgencyHolidayVM)
            'Remove the previous error messags.
            hol.ClearValidationErrors("Holiday")

            If hol.HolidayDate Is Nothing Then

                strErrorMsg += "Holiday date cannot be empty"
            End If
            If String.IsNullOrEmpty(hol.Name) Then

                If String.IsNullOrEmpty(strErrorMsg) Then
                    strErrorMsg += "Holiday name cannot be empty"
                Else
                    strErrorMsg += vbCrLf + "Holiday name cannot be empty"
                End If
            End If
            If String.IsNullOrEmpty(hol.Level) Then

                If String.IsNullOrEmpty(strErrorMsg) Then
                    strErrorMsg += "Holiday level cannot be empty"
                Else
                    strErrorMsg += vbCrLf + "Holiday level cannot be empty"
                End If
            End If

            If (Not String.IsNullOrEmpty(strErrorMsg)) Then
                hol?.AddValidationError("Holiday", strErrorMsg, MessageType.Erratum)
                Return New ValidationResult(False, strErrorMsg.TrimEnd())
            End If
        End If

        If (TypeOf (item) Is StateHolidayVM) Then
            Dim hol As StateHolidayVM = CType(item, StateHolidayVM)
            'Remove the previous error messags.
            hol.ClearValidationErrors("Holiday")

            If hol.HolidayDate Is Nothing Then

                strErrorMsg += "Holiday date cannot be empty"
            End If
            If String.IsNullOrEmpty(hol.Name) Then

                If String.IsNullOrEmpty(strErrorMsg) Then
                    strErrorMsg += "Holiday name cannot be empty"
                Else
                    strErrorMsg += vbCrLf + "Holiday name cannot be empty"
                End If
            End If
            If String.IsNullOrEmpty(hol.Level) Then

                If String.IsNullOrEmpty(strErrorMsg) Then
                    strErrorMsg += "Holiday level cannot be empty"
                Else
                    strErrorMsg += vbCrLf + "Holiday level cannot be empty"
                End If
            End If

            If (Not String.IsNullOrEmpty(strErrorMsg)) Then
                hol?.AddValidationError("Holiday", strErrorMsg, MessageType.Erratum)
                Return New ValidationResult(False, strErrorMsg.TrimEnd())
            End If
        End If
        ' Reached when the item passed every check or matched none of the three types, so the
        ' message here is always empty.
        Return New ValidationResult(True, strErrorMsg)
    End Function

End Class

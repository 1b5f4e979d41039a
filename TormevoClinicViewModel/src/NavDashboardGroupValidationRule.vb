' Binding-group rule that checks a DashboardUnit for a title, display order and icon, recording
' each failure on the unit and joining the messages into the result.
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Globalization

Public Class NavDashboardGroupValidationRule

 Inherits ValidationRule

 Public Overrides Function Validate(ByVal value As Object, ByVal cultureInfo As System.Globalization.CultureInfo) As System.Windows.Controls.ValidationResult
   Dim errorMessage As String = Nothing
   Dim dashboardItemVM As DashboardUnit = Nothing
   ' Throws if value is not a BindingGroup, and group.Items(0) needs at least one item.
   Dim group As BindingGroup = CType(value, BindingGroup)

   ' Any other first item passes, since errorMessage stays Nothing.
   If TypeOf group.Items(0) Is DashboardUnit Then
     dashboardItemVM = CType(group.Items(0), DashboardUnit)
     dashboardItemVM.ClearAllValidationErrors()

     If String.IsNullOrEmpty(dashboardItemVM.Description) Then
       dashboardItemVM.AddValidationError("Description", StringTable.Dashboard.ValidationErrorMessages.TitleRequired, MessageType.Erratum)
       ' Messages are appended with no separator; &= on Nothing starts from an empty string.
       errorMessage &= StringTable.Dashboard.ValidationErrorMessages.TitleRequired
     End If
     If dashboardItemVM.DisplayOrder Is Nothing Then
       dashboardItemVM.AddValidationError("DisplayOrder", StringTable.Dashboard.ValidationErrorMessages.DisplayOrderRequired, MessageType.Erratum)
       errorMessage &= StringTable.Dashboard.ValidationErrorMessages.DisplayOrderRequired
     End If
     If dashboardItemVM.SelectedIcon Is Nothing Then
       dashboardItemVM.AddValidationError("SelectedIcon", StringTable.Dashboard.ValidationErrorMessages.IconRequired, MessageType.Erratum)
       errorMessage &= StringTable.Dashboard.ValidationErrorMessages.IconRequired
     End If
   End If


   ' Valid only when no check appended a message.
   If errorMessage IsNot Nothing Then
     Return New ValidationResult(False, errorMessage)
   Else
     Return New ValidationResult(True, errorMessage)
   End If

 End Function
End Class

' Maps a ProcessFlowVM and a BatchGroups converter parameter to a Visibility. It returns Hidden,
' which keeps the element's layout space, only when IsRestartableProcessVisible reports the group
' as not visible. Any other input, such as a value that is not a ProcessFlowVM or a missing
' parameter, gives Visible.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Public Class RestartableProcessToVisibilityConverter
    Implements IValueConverter
    Public Function Convert(view As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        If TypeOf view Is ProcessFlowVM And TypeOf parameter Is Tormevo.Model.Lookup.BatchGroups Then
            Dim pview As ProcessFlowVM = CType(view, ProcessFlowVM)
            If Not pview.IsRestartableProcessVisible(CType(parameter, Tormevo.Model.Lookup.BatchGroups)) Then
                Return Visibility.Hidden
            End If
        End If
        Return Visibility.Visible
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack

        ' Only one-way conversion is supported: converting back yields Nothing.
        Return Nothing
    End Function

End Class

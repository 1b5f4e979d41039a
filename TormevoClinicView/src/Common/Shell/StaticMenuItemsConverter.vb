Imports VM = Tormevo.Clinic.ViewModel

''' <summary>
''' The entries of the shell's page menu from Menu.StaticMenuItems (page ID: may the user open it, which
''' NavigationManager.UpdateStaticMenuItemsAccessibility sends at sign-in): the top pages of the "Clinic"
''' module (NavPage.NavModule) that the user may open, in display order. The "Participant Services" and
''' "Vendor Management" pages have menus of their own (Menu.ParticipantServicesMenuItems, VendorServicesMenuItems).
''' </summary>
Public Class StaticMenuItemsConverter
    Implements IValueConverter

    Private Const StaticModuleName As String = "Clinic"

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim Allowed = TryCast(value, Dictionary(Of Integer, Boolean))
        If Allowed Is Nothing Then Return Nothing
        Return VM.NavigationManager.NavPageIDDictionary.Values.
            Where(Function(_P) Allowed.ContainsKey(_P.ID) AndAlso Allowed(_P.ID) AndAlso Not _P.ParentID.HasValue AndAlso
                      _P.NavModule IsNot Nothing AndAlso _P.NavModule.Name = StaticModuleName).
            OrderBy(Function(_P) _P.DisplayOrder).
            Select(Function(_P) New VM.NavMenuItem With {.NavPage = _P}).ToList()
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' The menu only reads the rights.
        Return Binding.DoNothing
    End Function

End Class

''' <summary>
''' One holiday of the state, local agency or clinic calendar.
''' </summary>
Public Class StateHolidayVM
    Inherits ViewModelBase
End Class

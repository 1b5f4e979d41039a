''' <summary>
''' Marks a view model (ViewModelBase implements it), so views and services can tell one from
''' other data contexts.
''' </summary>
Public Interface IViewModel
End Interface

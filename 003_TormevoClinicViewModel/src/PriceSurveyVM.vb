''' <summary>
''' Loads, copies, saves and submits a vendor price survey and its UPCs.
''' </summary>
Public Class PriceSurveyVM
    Inherits ViewModelBase
End Class

''' <summary>
''' One past weight measurement of a woman, with the weight gain it shows against the expected gain.
''' </summary>
Public Class WomanAnthropometricContactHistoryItemVM
    Inherits ViewModelBase
End Class

''' <summary>
''' Whether the lab (anthropometric, bloodwork, lead) documents of a participant were scanned today.
''' </summary>
Public Class LabVM
    Inherits ViewModelBase
End Class

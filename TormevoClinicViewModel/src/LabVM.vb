''' <summary>
''' Whether the lab (anthropometric, bloodwork, lead) documents of a participant were scanned today.
''' </summary>
Public Class LabVM
    Inherits ViewModelBase
    Public Property WasAnthropometricContactDocumentScannedToday As Boolean
    Public Property WasBloodworkContactDocumentScannedToday As Boolean
    Public Property WasLeadContactDocumentScannedToday As Boolean
End Class

' Tormevo.Framework.Xml keeps the last validation error in a shared field and the FTP helpers set
' the process-wide certificate callback, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A test of code that needs WPF's PresentationFramework. Mono has none, so there it is skipped.
''' </summary>
Public NotInheritable Class WpfFactAttribute
    Inherits FactAttribute

    Public Sub New()
        If Type.GetType("System.Windows.Data.CollectionViewSource, PresentationFramework, Version=4.0.0.0, Culture=neutral, PublicKeyToken=31bf3856ad364e35") Is Nothing Then
            Skip = "PresentationFramework (WPF) is not available on this runtime."
        End If
    End Sub
End Class

''' <summary>
''' Map of one table of the FNS-798 report: which data fills which cell. The rules themselves are
''' kept by Tormevo.Framework.TableMap; this name lets the screens build it without importing Tormevo.Framework.
''' </summary>
Public Class TableMap
    Inherits Tormevo.Framework.TableMap

    Public Sub New(ByVal id As Integer)
        MyBase.New(id)
    End Sub
End Class

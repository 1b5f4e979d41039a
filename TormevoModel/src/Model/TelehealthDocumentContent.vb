Namespace Tormevo.Model
    ''' <summary>
    ''' The content of a telehealth communication document, kept apart from the document row.
    ''' </summary>
    Public Class TelehealthDocumentContent
        Inherits ModelBase

        Public Property DocumentContent As Byte()
    End Class
End Namespace

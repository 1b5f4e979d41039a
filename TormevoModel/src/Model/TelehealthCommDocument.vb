Namespace Tormevo.Model
    ''' <summary>
    ''' Telehealth Comm Document record, as the view models read it.
    ''' </summary>
    Public Class TelehealthCommDocument
        Inherits ModelBase

        Public Property TelehealthDocumentContentID As Integer
        Public Property DocumentName As String
        Public Property IsImportant As Boolean
        Public Property CreatedByName As String
        Public Property ClinicID As Integer
        Public Property IsNew As Boolean
        Public Property FirstOpenedDate As Date?
        Public Property ImportantImage As String
        Public Property LastUpdateByName As String
        Public Property SentToName As String
        Public Property DocumentContent As String
        Public Property Comments As List(Of Comment)
        Public Property FamilyID As Integer
        Public Property DeletedDate As Date?
        Public Property IsDeleted As Boolean
        Public Property FirstOpenedByTormevoUserID As Integer
        Public Property FromClient As String
    End Class
End Namespace

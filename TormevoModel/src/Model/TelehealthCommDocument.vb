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
        Public Property DocumentContent As Byte()
        Public Property Comments As String
        Public Property FamilyID As Integer
        Public Property DeletedDate As Date?
        Public Property IsDeleted As Boolean
        Public Property FirstOpenedByTormevoUserID As Integer
        Public Property FromClient As Boolean
        Public Property Description As String
        Public Property DeletedByTormevoUserID As Integer?

        ''' <summary>Saves the document; True when it was kept.</summary>
        Public Function Save() As Boolean
            ID = DataServicesFactory.GetFamilyDataservice().SaveTelehealthCommDocument(Me)
            Return ID > 0
        End Function

        ''' <summary>Writes the record's fields back as they are (opened, important, deleted).</summary>
        Public Sub Update()
            Save()
        End Sub
    End Class
End Namespace

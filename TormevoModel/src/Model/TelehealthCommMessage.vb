Namespace Tormevo.Model
    ''' <summary>
    ''' Telehealth Comm Message record, as the view models read it.
    ''' </summary>
    Public Class TelehealthCommMessage
        Inherits ModelBase

        Public Property FirstOpenedDate As Date?
        Public Property FirstOpenedByTormevoUserID As Integer
        Public Property Message As String
        Public Property ClinicID As Integer
        Public Property FamilyID As Integer
        ''' <summary>True when the family sent the message through the portal; False when the clinic did.</summary>
        Public Property FromClient As Boolean
        Public Property IsDeleted As Boolean
        Public Property DeletedDate As Date?
        Public Property DeletedByTormevoUserID As Integer?
        ''' <summary>Display only: not opened yet, and who sent it to whom.</summary>
        Public Property IsNew As Boolean
        Public Property FromName As String
        Public Property SentToName As String

        ''' <summary>Saves the message; True when it was kept.</summary>
        Public Function Save() As Boolean
            ID = DataServicesFactory.GetFamilyDataservice().SaveTelehealthCommMessage(Me)
            Return ID > 0
        End Function

        ''' <summary>Writes the record's fields back as they are (opened, deleted).</summary>
        Public Sub Update()
            Save()
        End Sub
    End Class
End Namespace

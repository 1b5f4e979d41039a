Namespace Tormevo.Model
    ''' <summary>
    ''' Staff Education record, as the view models read it.
    ''' </summary>
    Public Class StaffEducation
        Inherits ModelBase

        Public Property StaffEducationStatusID As Integer
        Public Property CommentThreadID As Integer?
        Public Property StartDate As Date
        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property Description As String
        Public Property CompletionDate As Date?
        Public Property AppUserID As Integer
        Public Property Hours As Integer?

        ''' <summary>
        ''' Stores the record and returns it as stored. The caller closes the information-request
        ''' task itself once InformationRequestComplete is set; the store only keeps the record.
        ''' </summary>
        Public Function Save(InformationRequestComplete As Boolean) As StaffEducation
            Return DataServicesFactory.GetSecurityDataservice().SaveStaffEducation(Me)
        End Function

        ''' <summary>Removes the stored record; False when it was not stored.</summary>
        Public Function Delete() As Boolean
            Return DataServicesFactory.GetSecurityDataservice().DeleteStaffEducation(ID)
        End Function

        Public Shared Function GetStaffEducationByAppUserID(AppUserID As Integer) As List(Of StaffEducation)
            Return DataServicesFactory.GetSecurityDataservice().GetStaffEducationsByAppUserID(AppUserID)
        End Function
    End Class
End Namespace

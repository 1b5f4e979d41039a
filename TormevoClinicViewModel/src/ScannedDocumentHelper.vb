' Builds a reduced description of a telehealth document so it can be handled as a scanned
' document. The full constructor must set VMDataType and IsChild before anything else, because
' GetDocumentTypeFromDataType reads both to replace a generic "other" type name. The resulting
' Title is "TH " followed by the type name. FileType is fixed to Other, and ScannedBy is the
' logged-in user.
Imports Tormevo.Framework
Imports Tormevo.Model


''' <summary>
''' This class is a helper class when scanning documents and only contains main properties needed
''' </summary>
Public Class ScannedDocumentHelper
    Property Title As String
    Property FilePath As String
    Property FileType As TormevoFileType
    Property ScannedBy As String
    Property VMDataType As TelehealthDataType
    Property IsChild As Boolean

    Sub New()
    End Sub

    Sub New(Document As TelehealthDocumentResult, DataType As TelehealthDataType, Individual As Individual)
        Me.VMDataType = DataType
        ' A missing individual counts as an adult, which later selects IntakeAdult over
        ' IntakeChild.
        Me.IsChild = (Individual IsNot Nothing AndAlso Individual.IsChild)

        'check for other type -> update type
        Dim docTypeName As String = Document.TelehealthDocumentTypeName
        ' The comparison ignores case, so "Other" and "OTHER" also match. The type name must not
        ' be Nothing here. Example: "Other" with DataType Individual and a child gives the
        ' IntakeChild string.
        If Document.TelehealthDocumentTypeName.ToLower = "other" Then
            Dim newDocName As String = GetDocumentTypeFromDataType()
            ' An empty mapped name keeps "other" as the type name in the title.
            If Not newDocName.IsEmpty Then
                docTypeName = newDocName
            End If
        End If

        Me.Title = "TH " & docTypeName

        Me.FilePath = Document.FilePath
        Me.FileType = TormevoFileType.Other
        Me.ScannedBy = AppUser.LoggedInUser.UserName
    End Sub


    ''' <summary>
    ''' Appointment, and any data type without a case, stay Unknown.
    ''' </summary>
    Private Function GetDocumentTypeFromDataType() As String
        Dim docType As ScannedDocumentType = ScannedDocumentType.Unknown

        Select Case VMDataType
            Case TelehealthDataType.Intake
                docType = ScannedDocumentType.Intake
            Case TelehealthDataType.Individual
                If IsChild Then
                    docType = ScannedDocumentType.IntakeChild
                Else
                    docType = ScannedDocumentType.IntakeAdult
                End If
            Case TelehealthDataType.Appointment
                docType = ScannedDocumentType.Unknown
            Case TelehealthDataType.Diagnosis
                docType = ScannedDocumentType.ICDCodes
            Case TelehealthDataType.Treatment
                docType = ScannedDocumentType.TxPlan
            Case TelehealthDataType.TxGoal
                docType = ScannedDocumentType.Intervention
        End Select

        Return docType.StringValue
    End Function

End Class

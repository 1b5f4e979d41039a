Namespace Tormevo.Model

    ''' <summary>
    ''' Case file record, as the view models read it.
    ''' </summary>
    Public Class CaseFile
        Inherits ModelBase

        Public Property AppUserID As Integer?
        Public Property AppUser As AppUser
        Public Property CaseFileNumber As Integer
        Public Property CaseInvestigations As List(Of CaseInvestigation)
        Public Property DateClosed As Date?
        Public Property DateOpened As Date
        Public Property WICID As Integer
        Public Property CaseSanctions As List(Of CaseSanction)
        Public Property CaseFileFinalAssessmentID As Integer?
        Public Property Comments As String

        ''' <summary>Opens a new case file today for that WIC ID, by the signed-in user; returns it numbered.</summary>
        Public Shared Function CreateCaseFile(WICID As Integer) As CaseFile
            Return DataServicesFactory.GetVendorDataservice().SaveCaseFile(New CaseFile With {.WICID = WICID, .DateOpened = Date.Today, .AppUserID = AppUser.LoggedInUserID})
        End Function

        ''' <summary>Closes the case file today with its final assessment and closing comments; returns it as stored.</summary>
        Public Function Close(FinalAssessmentID As Integer, ClosingComments As String) As CaseFile
            DateClosed = Date.Today
            CaseFileFinalAssessmentID = FinalAssessmentID
            Comments = ClosingComments
            Return DataServicesFactory.GetVendorDataservice().SaveCaseFile(Me)
        End Function

        Public Shared Function GetCaseFile(ID As Integer) As CaseFile
            Return DataServicesFactory.GetVendorDataservice().GetCaseFile(ID)
        End Function

        ''' <summary>
        ''' The case files of that number, opening day, status ("Active" or "Closed"), WIC ID and staff
        ''' member; an empty number, status or WIC ID and a staff ID of 0 filter nothing.
        ''' </summary>
        Public Shared Function GetCaseFiles(CaseFileNumber As String, OpenedOn As Date?, Status As String, WICID As String, AppUserID As Integer?) As List(Of CaseFile)
            Dim number, wic As Integer
            Dim isClosed As Boolean? = If(String.IsNullOrEmpty(Status), Nothing, New Boolean?(String.Equals(Status, "Closed", StringComparison.OrdinalIgnoreCase)))
            Return DataServicesFactory.GetVendorDataservice().GetCaseFiles(If(Integer.TryParse(CaseFileNumber, number), number, New Integer?()), OpenedOn, isClosed,
                If(Integer.TryParse(WICID, wic), wic, New Integer?()), If(AppUserID.GetValueOrDefault() = 0, Nothing, AppUserID))
        End Function

    End Class

End Namespace

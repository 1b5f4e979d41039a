Namespace Tormevo.Model
    ''' <summary>
    ''' Price Survey record, as the view models read it.
    ''' </summary>
    Public Class PriceSurvey
        Inherits ModelBase

        Public Property PriceSurveyUpcs As List(Of PriceSurveyUpc)
        Public Property PriceSurveyStatusID As Integer
        Public Property VendorID As Integer
        Public Property SurveyDate As Date
        Public Property EffectiveDate As Date
        Public Property ExpirationDate As Date
        Public Property PriceSurveyStatus As Lookup.PriceSurveyStatus
        Public Property UploadFilename As String
        Public Property IsVendorSubmitted As Boolean
        Public Property PeerGroupID As Integer?
        Public Property ScannedDocuments As List(Of PriceSurveyToScannedDocument)

        ''' <summary>The submission rules a price survey can break (see PriceSurveyValidationException).</summary>
        Public Enum PriceSurveySubmissionRule
            TooManyFuturePriceSurveys
            DuplicateEffectiveDate
            MissingMinimumInventory
            ''' <summary>An uploaded price survey file that can't be read (see ConvertUploadedFileToPriceSurvey).</summary>
            InvalidUploadFile
        End Enum

        ''' <summary>The IDs of the configured price survey statuses that deny the survey (their name says "Denied").</summary>
        Public Shared Function GetDeniedStatuses() As List(Of Integer)
            Return If(Configuration.Current.PriceSurveyStatuses, New List(Of Lookup.PriceSurveyStatus)) _
                .Where(Function(s) s.Name IsNot Nothing AndAlso s.Name.IndexOf("Denied", StringComparison.OrdinalIgnoreCase) >= 0) _
                .Select(Function(s) s.ID).ToList()
        End Function

        ''' <summary>The status a submit gives a survey (the price survey screen sets it); lower IDs are not submitted yet.</summary>
        Public Const SubmittedStatusID As Integer = 2

        ''' <summary>Set by a soft delete: the survey stays stored but no list shows it.</summary>
        Public Property IsDeleted As Boolean

        Public Shared Function GetPriceSurvey(ID As Integer) As PriceSurvey
            Return DataServicesFactory.GetVendorDataservice().GetPriceSurvey(ID)
        End Function

        Private Shared Function GetVendorSurveys(VendorID As Integer) As IEnumerable(Of PriceSurvey)
            Return DataServicesFactory.GetVendorDataservice().GetPriceSurveysByVendor(VendorID).Where(Function(s) Not s.IsDeleted)
        End Function

        ''' <summary>The vendor's submitted surveys, newest effective date first.</summary>
        Public Shared Function GetSubmittedPriceSurveysByVendor(VendorID As Integer) As List(Of PriceSurvey)
            Return GetVendorSurveys(VendorID).Where(Function(s) s.PriceSurveyStatusID >= SubmittedStatusID) _
                .OrderByDescending(Function(s) s.EffectiveDate).ToList()
        End Function

        ''' <summary>
        ''' The survey in force for the vendor on that date (today when none is given): the submitted,
        ''' not denied one with the latest effective date on or before it; Nothing when there is none.
        ''' </summary>
        Public Shared Function GetCurrentPriceSurvey(VendorID As Integer, AsOf As Date?) As PriceSurvey
            Dim Day As Date = AsOf.GetValueOrDefault(Date.Today).Date
            Dim Denied = GetDeniedStatuses()
            Return GetSubmittedPriceSurveysByVendor(VendorID) _
                .FirstOrDefault(Function(s) s.EffectiveDate.Date <= Day AndAlso Not Denied.Contains(s.PriceSurveyStatusID))
        End Function

        ''' <summary>The vendor's survey that is saved but not submitted yet; Nothing when there is none.</summary>
        Public Shared Function GetUnsubmittedPriceSurvey(VendorID As Integer) As PriceSurvey
            Return GetVendorSurveys(VendorID).FirstOrDefault(Function(s) s.PriceSurveyStatusID < SubmittedStatusID)
        End Function

        Public Shared Sub DeletePriceSurvey(ID As Integer)
            DataServicesFactory.GetVendorDataservice().DeletePriceSurvey(ID)
        End Sub

        ''' <summary>Marks the survey deleted and keeps it stored.</summary>
        Public Shared Sub SoftDeletePriceSurvey(ID As Integer)
            Dim Survey As PriceSurvey = GetPriceSurvey(ID)
            If Survey Is Nothing Then Return
            Survey.IsDeleted = True
            DataServicesFactory.GetVendorDataservice().SavePriceSurvey(Survey)
        End Sub

        ''' <summary>Stores the survey; a new one gets its ID here.</summary>
        Public Shared Function SavePriceSurvey(Survey As PriceSurvey) As PriceSurvey
            Survey.ID = DataServicesFactory.GetVendorDataservice().SavePriceSurvey(Survey)
            Return Survey
        End Function
        ''' <summary>The food basket the survey priced.</summary>
        Public Property FoodBasketID As Integer?


        ''' <summary>
        ''' How the price survey search shows a survey's standing (PriceSurveySearch.PriceSurveyStatusDisplayValue;
        ''' All searches every survey).
        ''' </summary>
        Public Enum PriceSurveyStatusesDisplay
            <Tormevo.Framework.Attributes.StringEnumValue("All")> All = 0
            <Tormevo.Framework.Attributes.StringEnumValue("Active")> Active = 1
            <Tormevo.Framework.Attributes.StringEnumValue("Pending")> Pending = 2
            <Tormevo.Framework.Attributes.StringEnumValue("Not Submitted")> NotSubmitted = 3
            <Tormevo.Framework.Attributes.StringEnumValue("Denied")> Denied = 4
            <Tormevo.Framework.Attributes.StringEnumValue("Inactive")> Inactive = 5
        End Enum

        ''' <summary>
        ''' The price surveys (not deleted) the search finds: of that vendor, WIC ID, local agencies,
        ''' authorization status, peer group and store type, effective and surveyed within the dates
        ''' given (MinValue for no bound), surveyed at least that many days ago, and of that standing.
        ''' </summary>
        Public Shared Function SearchPriceSurveys(Search As PriceSurveySearch) As List(Of PriceSurveySearchResult)
            Return DataServicesFactory.GetVendorDataservice().SearchPriceSurveys(Search)
        End Function

        ''' <summary>
        ''' The other vendors of that peer group a survey of the vendor can be cascaded to, each
        ''' eligible unless it already has a survey (not deleted) taking effect on that date.
        ''' </summary>
        Public Shared Function GetCascadeVendors(PeerGroupID As Integer, VendorID As Integer, EffectiveDate As Date?) As List(Of VendorSearchResult)
            Return DataServicesFactory.GetVendorDataservice().GetPriceSurveyCascadeVendors(PeerGroupID, VendorID, EffectiveDate)
        End Function

        ''' <summary>What reading the uploaded file found (lines read and lines skipped), shown before the survey opens.</summary>
        Public Property PostUploadMessage As String

        ''' <summary>
        ''' A new survey for the vendor, dated today, from an uploaded price survey file: text lines
        ''' "UPC code,price" (a first line that has no price, such as a heading, and blank lines are
        ''' skipped). A line of a UPC that is not kept is skipped and counted; a line whose price is
        ''' not a number (or is negative) makes the file invalid (PriceSurveyValidationException).
        ''' </summary>
        Public Shared Function ConvertUploadedFileToPriceSurvey(File As IO.Stream, VendorID As Integer) As PriceSurvey
            Dim _Lines As New List(Of Tuple(Of Integer, String, Decimal))
            Using _Reader As New IO.StreamReader(File)
                Dim _Number As Integer = 0
                While Not _Reader.EndOfStream
                    Dim _Line = _Reader.ReadLine()
                    _Number += 1
                    If String.IsNullOrWhiteSpace(_Line) Then Continue While
                    Dim _Fields = _Line.Split(","c)
                    Dim _Price As Decimal
                    Dim _IsPrice = _Fields.Length >= 2 AndAlso Decimal.TryParse(_Fields(1).Trim().TrimStart("$"c), Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, _Price) AndAlso _Price >= 0D
                    If Not _IsPrice Then
                        If _Number = 1 Then Continue While
                        Throw New ValidationExceptions.PriceSurveyValidationException(PriceSurveySubmissionRule.InvalidUploadFile, "Line " & _Number & " has no valid price: " & _Line)
                    End If
                    _Lines.Add(Tuple.Create(_Number, _Fields(0).Trim(), _Price))
                End While
            End Using
            Dim _Upcs = DataServicesFactory.GetVendorDataservice().GetUPCsByCodes(_Lines.Select(Function(_L) _L.Item2).Distinct().ToList())
            Dim _Survey As New PriceSurvey With {.VendorID = VendorID, .SurveyDate = Date.Today, .IsVendorSubmitted = True, .PriceSurveyUpcs = New List(Of PriceSurveyUpc)}
            Dim _Skipped As Integer = 0
            For Each _Line In _Lines
                Dim _Upc = _Upcs.FirstOrDefault(Function(_U) _U.Code = _Line.Item2)
                If _Upc Is Nothing Then
                    _Skipped += 1
                Else
                    _Survey.PriceSurveyUpcs.Add(New PriceSurveyUpc With {.UpcCode = _Upc.Code, .FoodSubcategoryID = _Upc.FoodSubcategoryID, .SurveyPrice = _Line.Item3})
                End If
            Next
            _Survey.PostUploadMessage = String.Format("{0} UPC prices read; {1} lines of UPCs not kept were skipped.", _Survey.PriceSurveyUpcs.Count, _Skipped)
            Return _Survey
        End Function
    End Class
End Namespace

''' <summary>
''' Loads, copies, saves and submits a vendor price survey and its UPCs.
''' </summary>
Public Class PriceSurveyVM
    Inherits ViewModelBase

    Private ReadOnly m_PriceSurvey As Model.PriceSurvey
    Private m_Items As List(Of PriceSurveyItemVM)

    Public Sub New(PriceSurvey As Model.PriceSurvey)
        m_PriceSurvey = PriceSurvey
        m_Items = If(PriceSurvey.PriceSurveyUpcs, New List(Of Model.PriceSurveyUpc)).ConvertAll(Function(u) New PriceSurveyItemVM(u))
    End Sub

    Public ReadOnly Property PriceSurvey As Model.PriceSurvey
        Get
            Return m_PriceSurvey
        End Get
    End Property

    Public ReadOnly Property ID As Integer
        Get
            Return m_PriceSurvey.ID
        End Get
    End Property

    Public ReadOnly Property VendorID As Integer?
        Get
            Return m_PriceSurvey.VendorID
        End Get
    End Property

    Public ReadOnly Property PeerGroupID As Integer?
        Get
            Return m_PriceSurvey.PeerGroupID
        End Get
    End Property

    Public Property EffectiveDate As Date?
        Get
            Return If(m_PriceSurvey.EffectiveDate = Date.MinValue, CType(Nothing, Date?), m_PriceSurvey.EffectiveDate)
        End Get
        Set(value As Date?)
            m_PriceSurvey.EffectiveDate = value.GetValueOrDefault()
            RaisePropertyChanged("EffectiveDate")
        End Set
    End Property

    Public Property SurveyDate As Date?
        Get
            Return If(m_PriceSurvey.SurveyDate = Date.MinValue, CType(Nothing, Date?), m_PriceSurvey.SurveyDate)
        End Get
        Set(value As Date?)
            m_PriceSurvey.SurveyDate = value.GetValueOrDefault()
            RaisePropertyChanged("SurveyDate")
        End Set
    End Property

    Public ReadOnly Property CreatedDate As Date
        Get
            Return m_PriceSurvey.CreatedDate
        End Get
    End Property

    Public ReadOnly Property CreatedBy As String
        Get
            Return m_PriceSurvey.CreatedBy
        End Get
    End Property

    Public ReadOnly Property LastModifiedDate As Date
        Get
            Return m_PriceSurvey.LastModifiedDate
        End Get
    End Property

    Public ReadOnly Property LastModifiedBy As String
        Get
            Return m_PriceSurvey.LastModifiedBy
        End Get
    End Property

    Public Property ctPriceSurveyStatusID As Integer?
        Get
            Return m_PriceSurvey.PriceSurveyStatusID
        End Get
        Set(value As Integer?)
            m_PriceSurvey.PriceSurveyStatusID = value.GetValueOrDefault()
            RaisePropertyChanged("ctPriceSurveyStatusID", "IsActive")
        End Set
    End Property

    ''' <summary>A survey is active once it has a status that is not one of the denied ones.</summary>
    Public ReadOnly Property IsActive As Boolean
        Get
            Return m_PriceSurvey.PriceSurveyStatusID > 0 AndAlso Not Model.PriceSurvey.GetDeniedStatuses().Contains(m_PriceSurvey.PriceSurveyStatusID)
        End Get
    End Property

    ''' <summary>The vendors a submit copies this survey to; Nothing or empty for no cascade.</summary>
    Public Property VendorIDsToCascade As List(Of Integer)

    ''' <summary>Set before a save or print so the survey is stored and read with its lookup values.</summary>
    Public Property IncludeLookupData As Boolean

    ''' <summary>UPCs can be added by hand unless the survey came from an uploaded file.</summary>
    Public ReadOnly Property CanManuallyAddUPC As Boolean
        Get
            Return String.IsNullOrEmpty(m_PriceSurvey.UploadFilename)
        End Get
    End Property

    Public ReadOnly Property Items As List(Of PriceSurveyItemVM)
        Get
            Return m_Items
        End Get
    End Property

    Public Property ScannedDocuments As List(Of Model.PriceSurveyToScannedDocument)
        Get
            If m_PriceSurvey.ScannedDocuments Is Nothing Then m_PriceSurvey.ScannedDocuments = New List(Of Model.PriceSurveyToScannedDocument)
            Return m_PriceSurvey.ScannedDocuments
        End Get
        Set(value As List(Of Model.PriceSurveyToScannedDocument))
            m_PriceSurvey.ScannedDocuments = value
            RaisePropertyChanged("ScannedDocuments")
        End Set
    End Property

    ''' <summary>
    ''' Adds the UPCs the survey does not list yet (matched by UPC code); returns how many were added.
    ''' </summary>
    Public Function AddUPCs(Upcs As List(Of Model.PriceSurveyUpc)) As Integer
        If m_PriceSurvey.PriceSurveyUpcs Is Nothing Then m_PriceSurvey.PriceSurveyUpcs = New List(Of Model.PriceSurveyUpc)
        Dim Added As Integer = 0
        For Each Upc In If(Upcs, New List(Of Model.PriceSurveyUpc))
            If m_Items.Any(Function(i) i.UpcCode = Upc.UpcCode) Then Continue For
            Upc.PriceSurveyID = m_PriceSurvey.ID
            m_PriceSurvey.PriceSurveyUpcs.Add(Upc)
            m_Items.Add(New PriceSurveyItemVM(Upc))
            Added += 1
        Next
        If Added > 0 Then RaisePropertyChanged("Items")
        Return Added
    End Function

    Public Sub ClearValidationError(PropertyName As String)
        ClearValidationErrors(PropertyName)
    End Sub

    ''' <summary>Validates the named properties, or every property when none is named.</summary>
    Public Function Validate(ParamArray PropertyNames As String()) As Boolean
        If PropertyNames Is Nothing OrElse PropertyNames.Length = 0 Then
            PropertyNames = {"EffectiveDate", "SurveyDate"}.Concat(m_Items.Select(Function(i) i.UpcCode)).ToArray()
        End If
        Return ValidateProperties(False, PropertyNames)
    End Function

    ''' <summary>Lets the views bound to the effective date show its new validation state.</summary>
    Public Sub RaiseEffectiveDateValidationsChanged()
        RaisePropertyChanged("EffectiveDate")
    End Sub

    ''' <summary>The survey of that ID for editing.</summary>
    Public Shared Function GetPriceSurvey(PriceSurveyID As Integer, VendorID As Integer) As PriceSurveyVM
        Dim Survey As Model.PriceSurvey = Model.PriceSurvey.GetPriceSurvey(PriceSurveyID)
        Return If(Survey Is Nothing, Nothing, New PriceSurveyVM(Survey))
    End Function

    ''' <summary>A new, unsaved survey for the vendor, dated today.</summary>
    Public Shared Function GetNewPriceSurvey(VendorID As Integer, IsVendorSubmitted As Boolean) As PriceSurveyVM
        Return New PriceSurveyVM(New Model.PriceSurvey With {.VendorID = VendorID, .SurveyDate = Date.Today,
                                                             .IsVendorSubmitted = IsVendorSubmitted,
                                                             .PriceSurveyUpcs = New List(Of Model.PriceSurveyUpc)})
    End Function

    ''' <summary>The survey in force for the vendor today; a new one when there is none.</summary>
    Public Shared Function GetCurrentPriceSurvey(VendorID As Integer) As PriceSurveyVM
        Dim Survey As Model.PriceSurvey = Model.PriceSurvey.GetCurrentPriceSurvey(VendorID, Nothing)
        Return If(Survey Is Nothing, GetNewPriceSurvey(VendorID, False), New PriceSurveyVM(Survey))
    End Function

    ''' <summary>A new, unsaved survey for the vendor holding copies of that survey's UPC lines.</summary>
    Public Shared Function CopyPriceSurvey(PriceSurveyID As Integer, VendorID As Integer) As PriceSurveyVM
        Dim Copy As PriceSurveyVM = GetNewPriceSurvey(VendorID, False)
        Dim Source As Model.PriceSurvey = Model.PriceSurvey.GetPriceSurvey(PriceSurveyID)
        If Source IsNot Nothing Then
            Copy.PriceSurvey.PeerGroupID = Source.PeerGroupID
            Copy.AddUPCs(If(Source.PriceSurveyUpcs, New List(Of Model.PriceSurveyUpc)).ConvertAll(
                         Function(u) New Model.PriceSurveyUpc With {.UpcCode = u.UpcCode, .FoodSubcategoryID = u.FoodSubcategoryID, .SurveyPrice = u.SurveyPrice}))
        End If
        Return Copy
    End Function

    ''' <summary>
    ''' Stores the survey and, when IsCascade, a copy of it for each vendor in VendorIDsToCascade.
    ''' </summary>
    Public Shared Function SavePriceSurvey(Survey As PriceSurveyVM, IsCascade As Boolean, IsVendorSubmitted As Boolean) As PriceSurveyVM
        If IsVendorSubmitted Then Survey.PriceSurvey.IsVendorSubmitted = True
        Model.PriceSurvey.SavePriceSurvey(Survey.PriceSurvey)
        If IsCascade AndAlso Survey.VendorIDsToCascade IsNot Nothing Then
            For Each CascadeVendorID In Survey.VendorIDsToCascade.Where(Function(v) v <> Survey.VendorID.GetValueOrDefault())
                Dim Copy As PriceSurveyVM = CopyPriceSurvey(Survey.ID, CascadeVendorID)
                Copy.PriceSurvey.EffectiveDate = Survey.PriceSurvey.EffectiveDate
                Copy.PriceSurvey.PriceSurveyStatusID = Survey.PriceSurvey.PriceSurveyStatusID
                Model.PriceSurvey.SavePriceSurvey(Copy.PriceSurvey)
            Next
        End If
        Return New PriceSurveyVM(Survey.PriceSurvey) With {.IncludeLookupData = Survey.IncludeLookupData}
    End Function

    ''' <summary>
    ''' Submits the survey (its status already set by the screen): refused with
    ''' DuplicateEffectiveDate when another submitted survey of the vendor, not denied, takes
    ''' effect on the same day; otherwise stored, cascading to VendorIDsToCascade.
    ''' </summary>
    Public Shared Sub SubmitPriceSurvey(Survey As PriceSurveyVM)
        Dim Denied = Model.PriceSurvey.GetDeniedStatuses()
        Dim Day As Date = Survey.PriceSurvey.EffectiveDate.Date
        If Model.PriceSurvey.GetSubmittedPriceSurveysByVendor(Survey.VendorID.GetValueOrDefault()).Any(
            Function(s) s.ID <> Survey.ID AndAlso s.EffectiveDate.Date = Day AndAlso Not Denied.Contains(s.PriceSurveyStatusID)) Then
            Throw New Model.ValidationExceptions.PriceSurveyValidationException(Model.PriceSurvey.PriceSurveySubmissionRule.DuplicateEffectiveDate,
                                                                               StringTable.PriceSurvey.ValidationErrorMessages.SubmissionValidationDuplicateEffectiveDates)
        End If
        SavePriceSurvey(Survey, Survey.VendorIDsToCascade IsNot Nothing AndAlso Survey.VendorIDsToCascade.Count > 0, False)
    End Sub
    ''' <summary>
    ''' That survey (an uploaded or copied one, not yet stored) ready for editing: marked
    ''' vendor-submitted when IsVendorSubmitted, and with an empty list of vendors to cascade to
    ''' when IsCascade (Nothing otherwise).
    ''' </summary>
    Public Shared Function PreparePriceSurvey(Survey As Model.PriceSurvey, IsCascade As Boolean, IsVendorSubmitted As Boolean) As PriceSurveyVM
        If IsVendorSubmitted Then Survey.IsVendorSubmitted = True
        If Survey.PriceSurveyUpcs Is Nothing Then Survey.PriceSurveyUpcs = New List(Of Model.PriceSurveyUpc)
        Dim Prepared As New PriceSurveyVM(Survey)
        Prepared.VendorIDsToCascade = If(IsCascade, New List(Of Integer), Nothing)
        Return Prepared
    End Function

    ''' <summary>
    ''' Price survey lines for the UPCs of that food subcategory that the peer group's minimum
    ''' inventory for price surveys lists (none when the peer group has none). The survey's
    ''' creation date does not pick another inventory: the current one is the one surveyed.
    ''' </summary>
    Public Shared Function GetUPCs(PeerGroupID As Integer, CreatedDate As Date, FoodSubcategoryID As Integer) As List(Of Model.PriceSurveyUpc)
        Dim Inventory As Model.VendorMinimumInventory = Model.VendorMinimumInventory.GetCurrentVendorMinimumInventoryForPriceSurvey(PeerGroupID)
        If Inventory Is Nothing OrElse Inventory.VendorMinimumInventoryDetails Is Nothing Then Return New List(Of Model.PriceSurveyUpc)
        Return (From Detail In Inventory.VendorMinimumInventoryDetails
                Where Detail.FoodSubCategoryID = FoodSubcategoryID AndAlso Detail.UPCID.HasValue
                Let Upc = Model.UPC.GetUpc(Detail.UPCID.Value)
                Where Upc IsNot Nothing
                Select New Model.PriceSurveyUpc With {.UpcCode = Upc.Code, .FoodSubcategoryID = FoodSubcategoryID}).ToList()
    End Function

End Class

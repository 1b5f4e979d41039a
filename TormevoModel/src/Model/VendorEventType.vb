Namespace Tormevo.Model
    ''' <summary>
    ''' The kinds of event in a vendor's history; each one's StringValue is the name the vendor folder lists and filters by.
    ''' </summary>
    Public Enum VendorEventType
        ''' <summary>
        ''' Numbering starts at 1, so a VendorEventType left at its default of 0 matches no member
        ''' and has no StringValue text. Enum.GetValues returns members in numeric order, which here
        ''' is also their written order, so VendorEvent.VendorEventTypesAsStrings follows this list
        ''' as written.
        ''' </summary>
        <Framework.Attributes.StringEnumValue("Application")> Application = 1
        <Framework.Attributes.StringEnumValue("Authorization")> Authorization = 2
        ''' <summary>
        ''' The text, with its slash and spaces, differs from the member name. Code that matches
        ''' event types against the listed names must go through StringValue, not ToString.
        ''' </summary>
        <Framework.Attributes.StringEnumValue("Banking/Payment Info")> BankingPaymentInfo = 3
        ''' <summary>
        ''' Communication, Communication Log and Communication Tracking are three separate types. A
        ''' name filter must match the whole text, since "Communication" is a prefix of the other
        ''' two.
        ''' </summary>
        <Framework.Attributes.StringEnumValue("Communication")> Communication = 4
        <Framework.Attributes.StringEnumValue("Communication Log")> CommunicationLog = 5
        <Framework.Attributes.StringEnumValue("Communication Tracking")> CommunicationTracking = 6
        <Framework.Attributes.StringEnumValue("Compliance Buy")> ComplianceBuy = 7
        <Framework.Attributes.StringEnumValue("Disqualification")> Disqualification = 8
        <Framework.Attributes.StringEnumValue("Disqualified Status Change")> DisqualifiedStatusChange = 9
        <Framework.Attributes.StringEnumValue("Inventory Audit")> InventoryAudit = 10
        <Framework.Attributes.StringEnumValue("Inventory Survey")> InventorySurvey = 11
        <Framework.Attributes.StringEnumValue("Investigation")> Investigation = 12
        <Framework.Attributes.StringEnumValue("Monitoring")> Monitoring = 13
        <Framework.Attributes.StringEnumValue("Monitoring Visit")> MonitoringVisit = 14
        <Framework.Attributes.StringEnumValue("Note")> Note = 15
        <Framework.Attributes.StringEnumValue("Price Survey")> PriceSurvey = 16
        ''' <summary>
        ''' Price Survey (16) and Price Surveys (17) are separate members whose texts differ only by
        ''' the final "s". An event stored under one is not found by a filter on the other.
        ''' </summary>
        <Framework.Attributes.StringEnumValue("Price Surveys")> PriceSurveys = 17
        <Framework.Attributes.StringEnumValue("Purchase")> Purchase = 18
        <Framework.Attributes.StringEnumValue("Purchase Designated Product")> PurchaseDesignatedProduct = 19
        <Framework.Attributes.StringEnumValue("Risk")> Risk = 20
        <Framework.Attributes.StringEnumValue("Termination")> Termination = 21
        <Framework.Attributes.StringEnumValue("Update Payee")> UpdatePayee = 22
        <Framework.Attributes.StringEnumValue("Vendor Appeal")> VendorAppeal = 23
        <Framework.Attributes.StringEnumValue("Vendor Contract")> VendorContract = 24
        <Framework.Attributes.StringEnumValue("Vendor Risk Analysis")> VendorRiskAnalysis = 25
        <Framework.Attributes.StringEnumValue("Violation")> Violation = 26
    End Enum
End Namespace

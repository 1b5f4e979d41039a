''' <summary>
''' Makes the values a vendor communication template is filled with (its merge fields, such as
''' &lt;VENDOR_NAME&gt;), from the vendor and the records the communication is about.
''' </summary>
Public NotInheritable Class CommunicationDataDictionaryFactory

    Private Sub New()
    End Sub

    ''' <summary>The values of a communication of that template type to that vendor about the records given (Nothing for none).</summary>
    Public Shared Function GetDataDictionary(ByVal TemplateType As Model.CommunicationTemplateType, ByVal VendorID As Integer,
                                             ByVal VendorAuthorizationStepID As Integer?, ByVal VendorPriceSurveyID As Integer?, ByVal VendorMonitorVisitID As Integer?,
                                             ByVal PeerGroupID As Integer?, ByVal InvestigationID As Integer?, ByVal PriceAnalysisID As Integer?, ByVal VendorViolationCmpID As Integer?,
                                             ByVal VendorDisqualificationID As Integer?, ByVal VendorStaffEventID As Integer?, ByVal VendorAppealID As Integer?,
                                             ByVal Amount As Decimal) As CommunicationDataDictionary
        Dim _Values As New Dictionary(Of String, String)
        _Values("<DATE>") = Date.Today.ToShortDateString()
        Dim _Vendor = Model.Vendor.GetVendor(VendorID)
        If _Vendor IsNot Nothing Then
            _Values("<VENDOR_NAME>") = _Vendor.Name
            _Values("<WIC_ID>") = _Vendor.WicId
            Dim _Address = If(_Vendor.MailingAddress, _Vendor.CurrentPhysicalAddress)
            Dim _Block As String = _Vendor.Name
            If _Address IsNot Nothing Then
                _Block &= vbNewLine & _Address.StreetAddress1 & vbNewLine &
                    _Address.City & ", " & If(_Address.State Is Nothing, String.Empty, _Address.State.Name) & " " & _Address.ZipCode
            End If
            _Values("<ADDRESS_BLOCK>") = _Block
        End If
        If InvestigationID.HasValue Then
            Dim _Investigation = Model.Investigation.GetInvestigation(InvestigationID.Value)
            If _Investigation IsNot Nothing Then _Values("<CASE_NUMBER>") = _Investigation.CaseNumber
        End If
        If Amount <> 0D Then _Values("<AMOUNT>") = Amount.ToString("C")
        Return New CommunicationDataDictionary(TemplateType, _Values)
    End Function

End Class

''' <summary>The merge-field values of one vendor communication.</summary>
Public Class CommunicationDataDictionary

    Public Sub New(ByVal TemplateType As Model.CommunicationTemplateType, ByVal Values As Dictionary(Of String, String))
        Me.TemplateType = TemplateType
        Me.Values = Values
    End Sub

    Public ReadOnly Property TemplateType As Model.CommunicationTemplateType
    Public ReadOnly Property Values As Dictionary(Of String, String)

    ''' <summary>Writes the values into that dictionary (replacing a value of the same field).</summary>
    Public Sub PopulateValues(ByVal DataDictionary As Dictionary(Of String, String))
        For Each _Value In Values
            DataDictionary(_Value.Key) = _Value.Value
        Next
    End Sub

End Class

''' <summary>
''' Reads that fill vendor popups and build vendor printouts from the model.
''' </summary>
Public Module Queries

    ''' <summary>
    ''' Fills the authorization printout form with the vendor's authorizations: its current
    ''' authorization is the present one (the past one once it has expired) and its
    ''' reauthorization authorization, when it starts later, the future one. SelectionCount is how
    ''' many can be chosen.
    ''' </summary>
    Public Sub GetVendorAuthorizationPrintoutPopupDataByVendorID(ByVal VendorID As Integer?, ByVal Form As VendorAuthorizationPrintoutInterface)
        Form.PastAuthorizationVisible = False
        Form.PresentAuthorizationVisible = False
        Form.FutureAuthorizationVisible = False
        Form.SelectionCount = 0
        If Not VendorID.HasValue Then Return
        Dim _Vendor = Model.Vendor.GetVendor(VendorID.Value)
        If _Vendor Is Nothing Then Return

        Dim _Current = _Vendor.CurrentVendorAuthorization
        If _Current IsNot Nothing Then
            If _Current.ExpirationDate <> Date.MinValue AndAlso _Current.ExpirationDate < Date.Today Then
                Form.PastAuthorizationVisible = True
                Form.PastVendorAuthorizationID = _Current.ID
                Form.PastVendorAuthorizationStatusID = _Current.VendorAuthorizationStatusID
                Form.PastContractStartDate = _Current.EffectiveDate
                Form.PastContractEndDate = _Current.ExpirationDate
            Else
                Form.PresentAuthorizationVisible = True
                Form.PresentVendorAuthorizationID = _Current.ID
                Form.PresentVendorAuthorizationStatusID = _Current.VendorAuthorizationStatusID
                Form.PresentContractStartDate = _Current.EffectiveDate
                Form.PresentContractEndDate = _Current.ExpirationDate
            End If
            Form.SelectionCount += 1
        End If

        Dim _Next = _Vendor.ReauthorizationVendorAuthorization
        If _Next IsNot Nothing AndAlso (_Current Is Nothing OrElse _Next.ID <> _Current.ID) AndAlso _Next.EffectiveDate > Date.Today Then
            Form.FutureAuthorizationVisible = True
            Form.FutureVendorAuthorizationID = _Next.ID
            Form.FutureVendorAuthorizationStatusID = _Next.VendorAuthorizationStatusID
            Form.FutureContractStartDate = _Next.EffectiveDate
            Form.FutureContractEndDate = _Next.ExpirationDate
            Form.SelectionCount += 1
        End If
    End Sub

    ''' <summary>
    ''' The printout of the vendor authorization of that ID: its status, the contract period and
    ''' each step of its checklist with whether it is finished.
    ''' </summary>
    Public Function GetVendorAuthorizationPrintout(ByVal VendorAuthorizationID As Integer) As PdfSharp.Wrapper.FlowDocument
        Dim _Document As New PdfSharp.Wrapper.FlowDocument()
        Dim _Authorization = Model.VendorAuthorization.GetVendorAuthorization(VendorAuthorizationID)
        _Document.Paragraphs.Add("Vendor Authorization")
        If _Authorization Is Nothing Then Return _Document
        _Document.Paragraphs.Add("Status: " & If(_Authorization.VendorAuthorizationStatus Is Nothing, CStr(_Authorization.VendorAuthorizationStatusID), _Authorization.VendorAuthorizationStatus.Name))
        _Document.Paragraphs.Add(String.Format("Contract period: {0:d} to {1:d}", _Authorization.EffectiveDate, _Authorization.ExpirationDate))
        For Each _Step In If(Model.VendorAuthorization.GetVendorAuthorizationSteps(VendorAuthorizationID), New List(Of Model.VendorAuthorizationStep))
            Dim _StepVM = New VendorAuthorizationStep(_Step)
            _Document.Paragraphs.Add(String.Format("{0}: {1}", _StepVM.CheckStepName, If(_Step.IsFinished, "Finished", "Not finished")))
        Next
        Return _Document
    End Function

End Module

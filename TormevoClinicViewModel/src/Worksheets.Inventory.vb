Imports System.IO

''' <summary>
''' The minimum inventory definition worksheets of a peer group, printed from the minimum inventory
''' definitions screen: one PDF document each, with a line per food subcategory of the group's
''' current definition.
''' </summary>
Partial Public Module Worksheets

    ''' <summary>The price survey definition of the peer group (the subcategories on the price survey) as PDF bytes.</summary>
    Public Function PrintPriceSurveyDefinition(ByVal PeerGroup As Tormevo.Model.PeerGroup) As Byte()
        Return PrintDefinition("Price Survey Definition - " & PeerGroup.Name, PeerGroup.ID,
                               Function(d) d.AvailableonPriceSurvey OrElse d.SurveyCtMinimumInventoryDefinitionTypeID.HasValue,
                               Function(d) String.Format("{0}: {1}{2}", SubcategoryDescription(d.FoodSubCategoryID), DefinitionTypeName(d.SurveyCtMinimumInventoryDefinitionTypeID),
                                                         If(d.RequiredOnPriceSurvey, " (required)", String.Empty)))
    End Function

    ''' <summary>The inventory survey definition of the peer group (the minimum stock of each subcategory) as PDF bytes.</summary>
    Public Function PrintInventorySurveyDefinition(ByVal PeerGroup As Tormevo.Model.PeerGroup) As Byte()
        Return PrintDefinition("Inventory Survey Definition - " & PeerGroup.Name, PeerGroup.ID,
                               Function(d) d.InventoryCtMinimumInventoryDefinitionTypeID.HasValue,
                               Function(d) String.Format("{0}: {1} {2}{3}", SubcategoryDescription(d.FoodSubCategoryID), d.Quantity, DefinitionTypeName(d.InventoryCtMinimumInventoryDefinitionTypeID),
                                                         If(d.IsVariety AndAlso Not String.IsNullOrEmpty(d.VarietyComment), " - " & d.VarietyComment, String.Empty)))
    End Function

    Private Function PrintDefinition(ByVal Title As String, ByVal PeerGroupID As Integer, ByVal Included As Func(Of Tormevo.Model.VendorMinimumInventoryDetail, Boolean), ByVal Line As Func(Of Tormevo.Model.VendorMinimumInventoryDetail, String)) As Byte()
        Dim _Definition = Tormevo.Model.VendorMinimumInventory.GetCurrentVendorMinimumInventoryForPriceSurvey(PeerGroupID)
        Using _Document As New PdfSharp.Wrapper.FlowDocument()
            _Document.Paragraphs.Add(Title)
            If _Definition IsNot Nothing AndAlso _Definition.VendorMinimumInventoryDetails IsNot Nothing Then
                For Each _Detail In _Definition.VendorMinimumInventoryDetails.Where(Included)
                    _Document.Paragraphs.Add(Line(_Detail))
                Next
            End If
            Using _Stream As New MemoryStream()
                PdfSharp.Wrapper.MediumHelper.Save(_Document, PdfSharp.Wrapper.FlowDocumentMimeType.PDF, _Stream)
                Return _Stream.ToArray()
            End Using
        End Using
    End Function

    Private Function SubcategoryDescription(ByVal FoodSubcategoryID As Integer) As String
        Dim _Subcategory = Tormevo.Model.FoodSubcategory.GetFoodSubcategory(FoodSubcategoryID)
        Return If(_Subcategory Is Nothing, FoodSubcategoryID.ToString(), _Subcategory.Description)
    End Function

    Private Function DefinitionTypeName(ByVal TypeID As Integer?) As String
        If Not TypeID.HasValue Then Return String.Empty
        Dim _Type = Tormevo.Model.Configuration.Current.MinimumInventoryDefinitionTypes.FirstOrDefault(Function(t) t.ID = TypeID.Value)
        Return If(_Type Is Nothing, String.Empty, _Type.Name)
    End Function

End Module

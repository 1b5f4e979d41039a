' Supplies fixed text for vendor-side screens as Shared ReadOnly properties, grouped under food
' basket analysis, food instrument exception processing, purchase sizes, food subcategories and
' formula suppliers. Each getter returns a literal and keeps no state. Texts with {0} or {1} are
' format patterns the caller must fill. Some groups use nested ValidationErrorMessages and
' InformationalMessages classes, while FoodPurchaseSize and FoodSubCategory also put texts
' directly on the outer class. Every outer class is Partial, so it combines with same-named
' declarations in other StringTable files.
Partial Public Class StringTable
    Partial Class FoodBasketAnalysis

        ''' <summary>
        ''' The first five texts explain why a redemption-based analysis cannot run. The vendor's
        ''' own data may be missing, too short or too sparse, or the peer group may lack enough days
        ''' or redemptions. All five end with the same closing sentence.
        ''' </summary>
        Class ValidationErrorMessages

            Public Shared ReadOnly Property NoRedemptionDataExistsForVendor() As String
                Get
                    Return "No redemption data exists for this vendor. A food basket analysis based on redemption data cannot be completed at this time."
                End Get
            End Property

            Public Shared ReadOnly Property RedemptionDaysForVendorNotMet() As String
                Get
                    ' Example: String.Format(RedemptionDaysForVendorNotMet, 90) gives "The
                    ' required 90 days of redemption data is not available for this vendor."
                    ' followed by the closing sentence, keeping the two spaces between the
                    ' sentences.
                    Return "The required {0} days of redemption data is not available for this vendor.  A food basket analysis based on redemption data cannot be completed at this time."
                End Get
            End Property

            Public Shared ReadOnly Property MinimumRedemptionsNotAvailable() As String
                Get
                    ' {0} takes the count and {1} the item. For example, 5 and "milk" give "The
                    ' minimum count of 5 redemptions for milk ...", and swapping the arguments
                    ' swaps them in the sentence.
                    Return "The minimum count of {0} redemptions for {1} is not available for this vendor.  A food basket analysis based on redemption data cannot be completed at this time."
                End Get
            End Property

            Public Shared ReadOnly Property RequiredDaysOfRedemptionDataMissing() As String
                Get
                    Return "The required {0} days of redemption data is not available for any other vendor in the peer group.  A food basket analysis based on redemption data cannot be completed at this time."
                End Get
            End Property

            Public Shared ReadOnly Property VendorMinimumRedemptionCount() As String
                Get
                    Return "No other vendors in the peer group have the minimum count of redemptions for items in the food basket.  A food basket analysis based on redemption data cannot be completed at this time."
                End Get
            End Property

            Public Shared ReadOnly Property DataSourceChoiceRequired() As String
                Get
                    Return "Data Source is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property FoodBasketChoiceRequired() As String
                Get
                    Return "Food Basket is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property AssessmentChoiceRequired() As String
                Get
                    Return "Assessment is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Covers a basket choice that changed after the last analysis. AnalysisRequiredToSave
            ''' below covers saving with no analysis at all.
            ''' </summary>
            Public Shared ReadOnly Property FoodBasketChangedBeforeSave() As String
                Get
                    Return "Food Basket choice has changed without re-analyzing."
                End Get
            End Property

            ''' <summary>
            ''' The first text asks for an exception as a whole.
            ''' PriceAnalysisExceptionChoiceRequired then asks for its reason, which may be chosen
            ''' or typed.
            ''' </summary>
            Public Shared ReadOnly Property PriceAnalysisExceptionRequired() As String
                Get
                    Return "A Food Basket Analysis Exception is required for this assessment."
                End Get
            End Property

            Public Shared ReadOnly Property PriceAnalysisExceptionChoiceRequired() As String
                Get
                    Return "A reason must be chosen or entered."
                End Get
            End Property

            Public Shared ReadOnly Property AnalysisRequiredToSave() As String
                Get
                    Return "Analysis must be performed before saving (using the Analyze button)."
                End Get
            End Property

        End Class

        Class InformationalMessages

            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "Food Basket Analysis was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property DeterminePeerGroup() As String
                Get
                    ' Joins two literals with vbCrLf, so this text reaches the caller as two real
                    ' lines, unlike the \n texts elsewhere.
                    Return "No Peer Group!" & vbCrLf & "You must assign a peer group before performing this action."
                End Get
            End Property

            Public Shared ReadOnly Property SetupFoodBaskets() As String
                Get
                    Return "Please set up Food Baskets before working on Food Basket Analysis."
                End Get
            End Property

            Public Shared ReadOnly Property NoPeersFound() As String
                Get
                    Return "No peer prices were found for this vendor against which to compare."
                End Get
            End Property

            Public Shared ReadOnly Property NoVendorDataFound() As String
                Get
                    Return "No vendor data was found to compare with peers."
                End Get
            End Property

        End Class

    End Class

    Partial Class FoodInstrumentExceptionProcessing

        ''' <summary>
        ''' The texts split into "Please enter" for empty inputs and "No ... exists" for values that
        ''' match no record. Serial number and Vendor ID have both kinds; the Food Instrument Type
        ''' ID has only the empty kind.
        ''' </summary>
        Class ValidationErrorMessages

            Public Shared ReadOnly Property InvalidSerialNr() As String
                Get
                    Return "Please enter the Serial Number."
                End Get
            End Property

            Public Shared ReadOnly Property InValidVendorID() As String
                Get
                    Return "Please enter the Vendor ID."
                End Get
            End Property
            Public Shared ReadOnly Property InValidFITypeID() As String
                Get
                    Return "Please enter the Food Instrument Type ID."
                End Get
            End Property
            Public Shared ReadOnly Property InCorrectSerialNr() As String
                Get
                    Return "No Food Instrument exists with this Serial Number."
                End Get
            End Property
            Public Shared ReadOnly Property InCorrectVendorID() As String
                Get
                    Return "No Vendor exists with this Vendor ID."
                End Get
            End Property


        End Class

    End Class

    Partial Class FoodPurchaseSize

        Public Shared ReadOnly Property WeightConversionName() As String
            Get
                Return "Please enter Name."
            End Get
        End Property

        Public Shared ReadOnly Property ConversionFactor() As String
            Get
                Return "Please enter Conversion Factor."
            End Get
        End Property

        Public Shared ReadOnly Property ConversionFactorInDecimal() As String
            Get
                ' The pattern ##.#### is shown to the user exactly as written. It reads as two
                ' positions before the point and four after, and must be edited here if the
                ' expected format changes.
                Return "The Conversion Factor Decimal must match this format ##.####."
            End Get
        End Property

        Partial Class InformationalMessages

            Public Shared ReadOnly Property PurchaseSizeAdded() As String
                Get
                    Return "Purchase Size added successfully."
                End Get
            End Property

        End Class

    End Class

    Partial Class FoodSubCategory

        ''' <summary>
        ''' These texts sit directly on FoodSubCategory rather than in a nested class, so they are
        ''' read as StringTable.FoodSubCategory members.
        ''' </summary>
        Public Shared ReadOnly Property MinimumProratedQuantity() As String
            Get
                Return "Enter Minimum Prorated Quantity."
            End Get
        End Property

        Public Shared ReadOnly Property MilkSubstitutionRate() As String
            Get
                Return "Enter Milk Substitution Rate."
            End Get
        End Property

        Public Shared ReadOnly Property AlternateSubcategory() As String
            Get
                Return "Please select alternate Food Subcategory."
            End Get
        End Property

        Public Shared ReadOnly Property ChooseOptionalSubcategory() As String
            Get
                Return "Please select optional Food SubCategory."
            End Get
        End Property

        Public Shared ReadOnly Property SubcategoryDescriptionRequired() As String
            Get
                Return "Food Subcategory description is a required field."
            End Get
        End Property

        Public Shared ReadOnly Property SelectedItem() As String
            Get
                Return "Please select item from grid."
            End Get
        End Property

        Public Shared ReadOnly Property ReconstitutedFluidOuncesIsRequired() As String
            Get
                ' As worded, the requirement is limited to formula, so this text does not ask
                ' other subcategories for a fluid ounce value.
                Return "Reconstituted Fluid Ounces is a required field for formula."
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Provides Formula Supplier Strings
    ''' </summary>
    Partial Class FormulaSupplier
        Partial Class ValidationErrorMessages
            ''' <summary>
            ''' Here Name is a property that returns a message, not a supplier's name. NameExists
            ''' below covers the duplicate case.
            ''' </summary>
            Public Shared ReadOnly Property Name() As String
                Get
                    Return "Name is a required field."
                End Get
            End Property


            Public Shared ReadOnly Property NameExists() As String

                Get
                    Return "Formula supplier already exists."
                End Get
            End Property

        End Class
    End Class
End Class

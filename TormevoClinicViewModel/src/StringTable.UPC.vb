Partial Public Class StringTable
    Partial Public Class Upc

        Partial Public Class PromptCaptions

            ''' <summary>
            ''' Approve the UPC? Yes - No
            ''' </summary>
            Public Shared ReadOnly Property ApprovePromptCaption As String
                Get
                    ' Captions pair with the texts in PromptMessages: ApprovePromptCaption with
                    ' ApprovePrompt, DenyPromptCaption with DenyPrompt.
                    Return ("Approve?")
                End Get
            End Property

            ''' <summary>
            ''' Deny the UPC? Yes - No
            ''' </summary>
            Public Shared ReadOnly Property DenyPromptCaption As String
                Get
                    Return ("Deny?")
                End Get
            End Property

        End Class

        Partial Public Class PromptMessages

            ''' <summary>
            ''' Approve the UPC? Yes - No
            ''' </summary>
            Public Shared ReadOnly Property ApprovePrompt As String
                Get
                    ' Body of the yes/no approval prompt; DenyPrompt below is its counterpart.
                    Return ("Do you want to approve this UPC?")
                End Get
            End Property

            ''' <summary>
            ''' Deny the UPC? Yes - No
            ''' </summary>
            Public Shared ReadOnly Property DenyPrompt As String
                Get
                    Return ("Do you want to deny this UPC?")
                End Get
            End Property

        End Class

        Partial Public Class ValidationErrorMessages

            ''' <summary>
            ''' Search Criteria Missing.
            ''' </summary>
            Public Shared ReadOnly Property SearchCriteriaMissing As String
                Get
                    ' Shown when every search field is empty; one filled criterion is enough.
                    Return ("Please enter at least one search criterion.")
                End Get
            End Property

            ''' <summary>
            ''' Code Required.
            ''' </summary>
            Public Shared ReadOnly Property CodeRequired As String
                Get
                    ' Each required-field text below names one fixed field.
                    ' NutritionAssessmentAnswerValueRequired is the only one with a placeholder.
                    Return ("Code is a required field.")
                End Get
            End Property

            ''' <summary>
            ''' Description Required.
            ''' </summary>
            Public Shared ReadOnly Property DescriptionRequired As String
                Get
                    Return ("Description is a required field.")
                End Get
            End Property

            ''' <summary>
            ''' Short Description Required.
            ''' </summary>
            Public Shared ReadOnly Property ShortDescriptionRequired As String
                Get
                    Return ("Short Description is a required field.")
                End Get
            End Property

            ''' <summary>
            ''' Subcategory Required.
            ''' </summary>
            Public Shared ReadOnly Property SubcategoryRequired As String
                Get
                    Return ("Subcategory is a required field.")
                End Get
            End Property

            ''' <summary>
            ''' Benefit Quantity Invalid.
            ''' </summary>
            Public Shared ReadOnly Property BenefitQuantityInvalid As String
                Get
                    ' The text names the field "Food Item Quantity", though the member says
                    ' BenefitQuantity.
                    Return ("Food Item Quantity value is invalid.")
                End Get
            End Property

            ''' <summary>
            ''' PackageSize Invalid.
            ''' </summary>
            Public Shared ReadOnly Property PackageSizeInvalid As String
                Get
                    Return ("Package Size value is invalid.")
                End Get
            End Property

            ''' <summary>
            ''' PackageSize Must Be An Integer.
            ''' </summary>
            Public Shared ReadOnly Property PackageSizeMustBeAnInteger As String
                Get
                    ' Separate from PackageSizeInvalid, so a fractional size such as 1.5 gets its
                    ' own text.
                    Return ("Package Size must be a whole number.")
                End Get
            End Property

            ''' <summary>
            ''' Nutrition Assessment Answer Value Required.
            ''' </summary>
            Public Shared ReadOnly Property NutritionAssessmentAnswerValueRequired As String
                Get
                    ' {0} is the question or field label. With "X" it reads "X is a required
                    ' field."
                    Return ("{0} is a required field.")
                End Get
            End Property

            ''' <summary>
            ''' Nutrition Assessment Answer Value Invalid.
            ''' </summary>
            Public Shared ReadOnly Property NutritionAssessmentAnswerValueInvalid As String
                Get
                    ' Covers an answer value that was given but not accepted, unlike the required
                    ' text above.
                    Return ("Answer value is invalid.")
                End Get
            End Property

            ''' <summary>
            ''' Authorization Begin Date Required.
            ''' </summary>
            Public Shared ReadOnly Property AuthorizationBeginDateRequired As String
                Get
                    Return ("Approved Start is a required field.")
                End Get
            End Property

            ''' <summary>
            ''' Authorization Begin before today.
            ''' </summary>
            Public Shared ReadOnly Property AuthorizationBeginGreaterThanToday As String
                Get
                    ' Today's date passes; only earlier dates are rejected.
                    Return ("Approved Start must be greater or equal than today's date.")
                End Get
            End Property

            ''' <summary>
            ''' Auth end date NOT greater than Start date
            ''' </summary>
            Public Shared ReadOnly Property AuthorizationEndsDateGreaterThanBegins As String
                Get
                    ' The end must be strictly greater, so an end equal to the start is rejected.
                    Return ("Approved End must be greater than Approved Start.")
                End Get
            End Property

            ''' <summary>
            ''' End Approval As Of Date.
            ''' </summary>
            Public Shared ReadOnly Property EndApprovalAsOfDateRequired As String
                Get
                    ' Required date for ending the current approval; its past-date rule follows.
                    Return ("End current approval as of Date is a required field.")
                End Get
            End Property

            ''' <summary>
            ''' End Approval As Of Date.
            ''' </summary>
            Public Shared ReadOnly Property EndApprovalAsOfDateInThePast As String
                Get
                    ' Today passes; only earlier dates are rejected.
                    Return ("End current approval as of Date cannot be in the past.")
                End Get
            End Property

            ''' <summary>
            ''' System-generated UPC must be 7 characters
            ''' </summary>
            Public Shared ReadOnly Property SystemGeneratedUPCLength As String
                Get
                    ' Exactly 7 characters; 6 or 8 both fail.
                    Return ("System-generated UPCs can only be 7 characters.")
                End Get
            End Property

            ''' <summary>
            ''' System-generated UPC must have the same first 5 characters (category and subcategory)
            ''' </summary>
            Public Shared ReadOnly Property SystemGeneratedUPCLockedPositions As String
                Get
                    ' {0} is the original five-character prefix, which the summary calls category
                    ' and subcategory. Only the last 2 of the 7 positions may change.
                    Return ("The first 5 positions of a system-generated UPC cannot be changed from its original value of {0}.")
                End Get
            End Property

            ''' <summary>
            ''' UPC is set up for price survey collection in an active minimum inventory and price survey definition
            ''' </summary>
            Public Shared ReadOnly Property UPCIsAssignedToMinimumInventoryDefinition As String
                Get
                    ' Category and subcategory stay locked while the UPC sits in an active
                    ' definition. The text tells the user to remove it from that definition first.
                    Return "This UPC is marked as available for price surveys in a current Minimum Inventory and Price Survey definition. Therefore, the Category and Subcategory cannot be changed. To alter the Category and Subcategory values, remove this UPC from any active Minimum Inventory and Price Survey definition first"
                End Get
            End Property
        End Class

        Partial Public Class ErrorMessages

            ''' <summary>
            ''' Upc Save Error.
            ''' </summary>
            Public Shared ReadOnly Property UpcSaveError As String
                Get
                    ' The three save errors name only the part that failed (UPC information,
                    ' nutrition assessment answers, authorization), not the cause.
                    Return ("Error occurred attempting to save UPC Information.")
                End Get
            End Property

            ''' <summary>
            ''' UPC Nutrition Assessment Answer Save Error.
            ''' </summary>
            Public Shared ReadOnly Property UpcNutritionAssessmentAnswerSaveError As String
                Get
                    Return ("Error occurred attempting to save UPC Nutrition Assessment Answers.")
                End Get
            End Property

            ''' <summary>
            ''' UPC Authorization Save Error.
            ''' </summary>
            Public Shared ReadOnly Property UpcAuthorizationSaveError As String
                Get
                    Return ("Error occurred attempting to save UPC Authorization.")
                End Get
            End Property

            ''' <summary>
            ''' UPC already exists.
            ''' </summary>
            Public Shared ReadOnly Property UPCExist As String
                Get
                    ' For a duplicate code on save; the text does not name the code.
                    Return ("UPC code already exists in the database.")
                End Get
            End Property

        End Class

        Partial Public Class InformationMessages

            ''' <summary>
            ''' Upc Save Success.
            ''' </summary>
            Public Shared ReadOnly Property UpcSaveSuccess As String
                Get
                    Return ("UPC data was saved successfully.")
                End Get
            End Property

            ''' <summary>
            ''' UPC Download Success.
            ''' </summary>
            Public Shared ReadOnly Property FileDownloadSuccess As String
                Get
                    Return ("UPC data was downloaded successfully.")
                End Get
            End Property

            ''' <summary>
            ''' File download failed
            ''' </summary>
            Public Shared ReadOnly Property FileDownloadFailed As String
                Get
                    ' Pairs with FileDownloadSuccess; the text carries no detail of the failure.
                    Return "UPC data download failed."
                End Get
            End Property
            ''' <summary>
            ''' UPC Nutrition Assessment Answer Save Success.
            ''' </summary>
            Public Shared ReadOnly Property NutritionAssessmentAnswersSaveSuccess As String
                Get
                    ' "Answer(s)" covers one or several saved answers.
                    Return ("Nutrition Assessment Answer(s) was saved successfully.")
                End Get
            End Property

            ''' <summary>
            ''' Answer meets all criteria.
            ''' </summary>
            Public Shared ReadOnly Property AllPass As String
                Get
                    ' One outcome of the criteria check. SomeNotPass, the three NotPass texts and
                    ' InsufficientDataToEvaluate are the others.
                    Return ("Passes all criteria.")
                End Get
            End Property

            ''' <summary>
            ''' Answer(s) does not meet the criteria.
            ''' </summary>
            Public Shared ReadOnly Property SomeNotPass As String
                Get
                    ' {0} is a count of failing answers, e.g. 2 gives "2 of the answers do not
                    ' pass the criteria."
                    Return ("{0} of the answers do not pass the criteria.")
                End Get
            End Property

            ''' <summary>
            ''' Answer for availability does not meet the criteria.
            ''' </summary>
            Public Shared ReadOnly Property AvailabilityNotPass As String
                Get
                    Return ("Availability does not pass the criteria.")
                End Get
            End Property

            ''' <summary>
            ''' Answer for price competitiveness does not meet the criteria.
            ''' </summary>
            Public Shared ReadOnly Property PriceCompetitivenessNotPass As String
                Get
                    Return ("Price Competitiveness does not pass the criteria.")
                End Get
            End Property

            ''' <summary>
            ''' Answer for availability and price competitiveness does not meet the criteria.
            ''' </summary>
            Public Shared ReadOnly Property AvailabilityAndPriceCompetitivenessNotPass As String
                Get
                    ' Covers both criteria failing together; the two texts above each name only
                    ' one.
                    Return ("Availability and Price Competitiveness do not pass the criteria.")
                End Get
            End Property

            ''' <summary>
            ''' Insufficient data to evaluate criteria.
            ''' </summary>
            Public Shared ReadOnly Property InsufficientDataToEvaluate As String
                Get
                    ' Distinct from a failure: here there is not enough data to decide pass or
                    ' fail.
                    Return ("Insufficient data to evaluate.")
                End Get
            End Property

            ''' <summary>
            ''' UPC approval.
            ''' </summary>
            Public Shared ReadOnly Property UPCApproved As String
                Get
                    ' {0} is the UPC code; UPCDenied below takes the same argument.
                    Return ("UPC {0} was approved.")
                End Get
            End Property

            ''' <summary>
            ''' UPC denial.
            ''' </summary>
            Public Shared ReadOnly Property UPCDenied As String
                Get
                    Return ("UPC {0} was denied.")
                End Get
            End Property


        End Class

    End Class
End Class

' Holds the messages for the forecast component screens. Validation texts cover required
' percentages, amounts, names, durations, inflation rates and prior-month amounts. Information
' texts confirm saves and deletes, refuse deletes of components that are in use, and ask for
' delete confirmation. Each member is a Shared ReadOnly property returning a literal, read as
' StringTable.Finance.ForecastComponents plus the group name, with no state between calls. Two
' validation texts carry a {0} placeholder and must go through String.Format with one argument
' before display. Component kinds such as food cost seasonality, participation monthly trend, food
' cost inflation, rebate contract change and waitlist each have their own save, delete or in-use
' messages.
Partial Public Class StringTable
    Partial Public Class Finance
        ''' <summary>
        ''' Messages displayed on forecast component screens
        ''' </summary>
        Public Class ForecastComponents
            ''' <summary>
            ''' Validation messages
            ''' </summary>
            Public Class ValidationMessages

                ''' <summary>
                ''' Most of the ...cannotbeNull texts repeat "cannot be null".
                ''' ForecastComponentNamecannotbeNull and FoodPackageNamecannotbeNull instead say
                ''' "required" or "empty".
                ''' </summary>
                Public Shared ReadOnly Property PercentagescannotbeNull As String
                    Get
                        Return "Percentage cannot be null"
                    End Get
                End Property


                Public Shared ReadOnly Property AmountscannotbeNull As String
                    Get
                        Return "Amount cannot be null"
                    End Get
                End Property

                Public Shared ReadOnly Property ForecastComponentNamecannotbeNull As String
                    Get
                        Return "Forecast Component Name is required"
                    End Get
                End Property

                Public Shared ReadOnly Property ParticipantCountscannotbeNull As String
                    Get
                        Return "Participation count cannot be null."
                    End Get
                End Property

                Public Shared ReadOnly Property FoodCategoryCannotbeNull As String
                    Get
                        Return "Food category cannot be null"
                    End Get
                End Property

                ''' <summary>
                ''' DurationinMonths and InflationRate appear in the text as run-together names, so
                ''' the user sees them exactly as written here.
                ''' </summary>
                Public Shared ReadOnly Property DurationinMonthscannotbeNull As String
                    Get
                        Return "DurationinMonths cannot be null"
                    End Get
                End Property

                Public Shared ReadOnly Property InflationRatecannotbeNull As String
                    Get
                        Return "InflationRate cannot be null"
                    End Get
                End Property

                Public Shared ReadOnly Property DescriptioncannotbeNull As String
                    Get
                        Return "Description cannot be null"
                    End Get
                End Property

                Public Shared ReadOnly Property OverallInflationRatecannotbenull As String
                    Get
                        Return "Overall Inflation Rate cannot be null"
                    End Get
                End Property

                ''' <summary>
                ''' Despite the cannotbeNull ending of its name, the text says the package name
                ''' cannot be empty, so it reads correctly for blank input as well as missing input.
                ''' </summary>
                Public Shared ReadOnly Property FoodPackageNamecannotbeNull As String
                    Get
                        Return "Food Package Name cannot be Empty."
                    End Get
                End Property
                ''' <summary>
                ''' Only a strictly later end date meets the stated rule, so an end date equal to
                ''' the start date still gets this message.
                ''' </summary>
                Public Shared ReadOnly Property FoodPackageEnddateShouldbegreaterthanStartdate As String
                    Get
                        Return "Food Package End Date should be greater than start date."
                    End Get
                End Property
                ''' <summary>
                ''' The FoodConstInflation messages split by which inputs are present. This one is
                ''' for no inflation rate at all. ...DurationNoOverallInflation is for a duration
                ''' without a rate, and ...InflationNoDuration is for a rate without a duration.
                ''' </summary>
                Public Shared ReadOnly Property FoodConstInflationNoOverallInflation As String
                    Get
                        Return "No inflation rates have been specified."
                    End Get
                End Property
                Public Shared ReadOnly Property FoodConstInflationDurationNoOverallInflation As String
                    Get
                        Return "Duration was specified, but inflation rate is not provided."
                    End Get
                End Property
                Public Shared ReadOnly Property FoodConstInflationInflationNoDuration As String
                    Get
                        Return "Inflation rate was specified, but duration is not provided."
                    End Get
                End Property
                ''' <summary>
                ''' Name requirement for the food cost inflation component, kept separate from
                ''' ForecastComponentNamecannotbeNull even though both ask for a name.
                ''' </summary>
                Public Shared ReadOnly Property FoodConstInflationNoName As String
                    Get
                        Return "Name must be provided."
                    End Get
                End Property
                ''' <summary>
                ''' General form of the duration message; the Category variant below names the one
                ''' category at fault.
                ''' </summary>
                Public Shared ReadOnly Property FoodConstInflationNoDuration As String
                    Get
                        Return "Duration in months must be provided for food categories."
                    End Get
                End Property
                ''' <summary>
                ''' Composite format string with one placeholder: String.Format with "Dairy" gives
                ''' "Duration in months must be provided for category Dairy." String.Format with no
                ''' argument throws a FormatException, and showing the text unformatted leaves {0}
                ''' visible.
                ''' </summary>
                Public Shared ReadOnly Property FoodConstInflationNoDurationCategory As String
                    Get
                        Return "Duration in months must be provided for category {0}."
                    End Get
                End Property
                Public Shared ReadOnly Property FoodConstInflationNoInflation As String
                    Get
                        Return "Inflation rate must be provided for food categories."
                    End Get
                End Property
                ''' <summary>
                ''' Follows the same one-argument pattern as FoodConstInflationNoDurationCategory.
                ''' With "Dairy" it yields "Inflation rate must be provided for food category
                ''' Dairy.", which has the extra word "food" compared with that message.
                ''' </summary>
                Public Shared ReadOnly Property FoodConstInflationNoInflationCategory As String
                    Get
                        Return "Inflation rate must be provided for food category {0}."
                    End Get
                End Property
                ''' <summary>
                ''' FirstMonthAmount and SecondMonthAmount ask for the amounts from one and two
                ''' months back; the 1 and 2 are fixed in the text.
                ''' </summary>
                Public Shared ReadOnly Property FirstMonthAmount As String
                    Get
                        Return "1 month ago must be provided."
                    End Get
                End Property
                Public Shared ReadOnly Property SecondMonthAmount As String
                    Get
                        Return "2 month ago must be provided."
                    End Get
                End Property

            End Class

            ''' <summary>
            ''' Informaiton and error messages - primarily used as a confirmation on save.
            ''' </summary>
            Public Class InformationMessages
                ''' <summary>
                ''' Save and delete confirmations come in pairs for each component kind, for example
                ''' FoodcostSeasonalitySavedSucessfully with FoodcostSeasonalityDeletedSucessfully.
                ''' The Cannotbedeleted texts cover the case where a delete is refused because the
                ''' component is in use.
                ''' </summary>
                Public Shared ReadOnly Property FoodcostSeasonalitySavedSucessfully As String
                    Get
                        Return "Food Cost Seasonality Forecast Component was saved successfully."
                    End Get
                End Property
                Public Shared ReadOnly Property ParticipationMonthlyTrendSavedSucessfully As String
                    Get
                        Return "Participation Monthly Trend Forecast Component was saved successfully."
                    End Get
                End Property
                Public Shared ReadOnly Property FoodcostSeasonalityDeletedSucessfully As String
                    Get
                        Return "Food Cost Seasonality Forecast Component was deleted successfully."
                    End Get
                End Property
                Public Shared ReadOnly Property ParticipationMonthlyTrendDeletedSucessfully As String
                    Get
                        Return "Participation Monthly Trend Forecast Component was deleted successfully."
                    End Get
                End Property
                Public Shared ReadOnly Property FoodcostSeasonalityCannotbedeleted As String
                    Get
                        Return "Selected Food Cost Seasonality Forecast component is being used and cannot be deleted."
                    End Get
                End Property

                Public Shared ReadOnly Property ParticipationMonthlyTrendCannotbedeleted As String
                    Get
                        Return "Selected Participation Monthly Trend Forecast component is being used and cannot be deleted."
                    End Get
                End Property
                ''' <summary>
                ''' Phrased as a yes/no question for a prompt.
                ''' FoodcategoryForecastcomponentDeleteConfirmationmessage is the food category
                ''' variant of the same prompt.
                ''' </summary>
                Public Shared ReadOnly Property ForecastcomponentDeleteConfirmationmessage As String
                    Get
                        Return "The selected Forecast component will be deleted. Do you want to proceed?"
                    End Get
                End Property

                ''' <summary>
                ''' Although grouped with information messages, this text blocks a save when the
                ''' food category list has zero entries.
                ''' </summary>
                Public Shared ReadOnly Property FoodCategoryListcannotbeNull As String
                    Get
                        Return "Please add at least one food category to save the Food cost inflation forecast component."
                    End Get
                End Property
                ''' <summary>
                ''' FoodCategoryCostInflationComponentdeleted and
                ''' FoodCostInflationDeletedSucessfully both confirm a food cost inflation delete in
                ''' different words, so each caller shows only the property it reads.
                ''' </summary>
                Public Shared ReadOnly Property FoodCategoryCostInflationComponentdeleted As String
                    Get
                        Return "Food cost Inflation Forecast Component was deleted successfully."
                    End Get
                End Property
                Public Shared ReadOnly Property FoodcategoryForecastcomponentdeleted As String
                    Get
                        Return "Food category forecast component was deleted successfully."
                    End Get
                End Property
                Public Shared ReadOnly Property FoodcategoryForecastcomponentDeleteConfirmationmessage As String
                    Get
                        Return "The selected Food Category Forecast Component will be deleted. Do you want to proceed?"
                    End Get
                End Property
                Public Shared ReadOnly Property FoodCostInflationDeletedSucessfully As String
                    Get
                        Return "Selected Foodcost Inflation forecast component was deleted successfully."
                    End Get
                End Property
                ''' <summary>
                ''' In-use refusal for food cost inflation, the counterpart of
                ''' FoodCostInflationDeletedSucessfully.
                ''' </summary>
                Public Shared ReadOnly Property FoodCostInflationDeletionUnSucessfull As String
                    Get
                        Return "Selected Foodcost Inflation forecast component is being used and cannot be deleted."
                    End Get
                End Property
                ''' <summary>
                ''' Confirms that food category inflation data was saved. Its wording differs from
                ''' the "Forecast Component" naming used by the other save messages.
                ''' </summary>
                Public Shared ReadOnly Property FoodCostInflationSaved As String
                    Get
                        Return "Food category inflation data saved successfully."
                    End Get
                End Property
                Public Shared ReadOnly Property ForecastComponentExternalFactorDeletedSucessfully As String
                    Get
                        Return "Selected External Factor Forecast Component was deleted successfully."
                    End Get
                End Property
                ''' <summary>
                ''' The rebate contract change and waitlist refusals mention the model in their
                ''' in-use wording, unlike the seasonality and trend refusals.
                ''' </summary>
                Public Shared ReadOnly Property ForecastComponentRebateContractChangeDeletedSucessfylly As String
                    Get
                        Return "Selected Forecast Component RebateContractchange was deleted successfully."
                    End Get
                End Property
                Public Shared ReadOnly Property ForecastComponentRebateContractChangeDeletedUnSucessfylly As String
                    Get
                        Return "Selected Forecast Component RebateContactchange is being used in the model and cannot be deleted."
                    End Get
                End Property

                ''' <summary>
                ''' Participation growth has both a success text and a failure text for save, where
                ''' most other component kinds here have only a success text.
                ''' </summary>
                Public Shared ReadOnly Property ParticipationGrowthComponentSaveSuccess As String
                    Get
                        Return "Participation Growth Forecast Component was saved successfully."
                    End Get
                End Property
                Public Shared ReadOnly Property ParticipationGrowthComponentSaveFail As String
                    Get
                        Return "Participation Growth Forecast Component save failed."
                    End Get
                End Property
                Public Shared ReadOnly Property ForecastComponentWaitlistDeletedSucessfylly As String
                    Get
                        Return "Selected Forecast Component Waitlist deleted successfully."
                    End Get
                End Property
                Public Shared ReadOnly Property ForecastComponentWaitlistDeletedUnSucessfylly As String
                    Get
                        Return "Selected Forecast Component Waitlist is being used in the model and cannot be deleted."
                    End Get
                End Property

                Public Shared ReadOnly Property ForecastComponentFoodBasketSavedSucessfully As String
                    Get
                        Return "Forecast Component Food Basket saved successfully"
                    End Get
                End Property


            End Class

        End Class
    End Class
End Class

Imports Microsoft.Practices.Composite.Presentation.Events

''' <summary>
''' Payload is typed as Object, so subscribers must cast it themselves.
''' </summary>
Public Class FoodBenefitsIssueSelectionChangeEvent
    Inherits CompositePresentationEvent(Of Object)
End Class

Public Class AttendeesSelectionChangeEvent
    Inherits CompositePresentationEvent(Of Object)
End Class

''' <summary>
''' A farmers' market category's number of checks changed; the payload is that FarmersMarketCategoryVM.
''' </summary>
Public Class FarmersMarketSeasonEligibility
    Inherits CompositePresentationEvent(Of Object)
End Class

''' <summary>
''' A food package quantity changed, so the page holding the packages is dirty.
''' </summary>
Public Class FoodPackageDirtyFlagEvent
    Inherits CompositePresentationEvent(Of Object)
End Class

''' <summary>
''' Asks the farmers' market issuance screen to validate its entries.
''' </summary>
Public Class PrepareFarmersMarketFoodInstrumentsValidation
    Inherits CompositePresentationEvent(Of Object)
End Class

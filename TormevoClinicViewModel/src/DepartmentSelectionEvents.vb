Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.Model

#Region "PrescribeFoodValidation"
''' <summary>
''' Prism's event aggregator tells events apart by their type, so each empty class is its own
''' channel. This payload is an untyped Object.
''' </summary>
Public Class PrescribeFoodValidation
  Inherits CompositePresentationEvent(Of Object)
End Class

#End Region

#Region "FormulaUpdateEvent"

''' ----------------------------------------------------------------------------
''' <summary>Class FormulaUpdateEvent</summary>
''' <remarks>First value in the tuple represents selected formula, second value represents decimal ounces added up for formula to be removed</remarks>
''' ----------------------------------------------------------------------------
Public Class FormulaUpdateEvent
  Inherits CompositePresentationEvent(Of Tuple(Of FoodSubcategory, Decimal, FoodSubcategory, Integer, Boolean))
End Class
#End Region


#Region "FoodPrescription6to11MonthUpdateEvent"

''' ----------------------------------------------------------------------------
''' <summary>Class FoodPrescription6to11MonthUpdateEvent</summary>
''' <remarks>Event tracks when food is prescribed for hidden sub packages on the 6 to 11 month page</remarks>
''' ----------------------------------------------------------------------------
Public Class FoodPrescription6to11MonthUpdateEvent
  Inherits CompositePresentationEvent(Of Object)
End Class

#End Region

#Region "Default Food Prescription Created Event"
''' ----------------------------------------------------------------------------
''' <summary>
''' Class DefaultFoodPrescriptionCreated
''' </summary>
''' <remarks>Event is raised when default food prescription is calculated and pushed into food plan on the prescribe food pages</remarks>
''' ----------------------------------------------------------------------------
Public Class DefaultFoodPrescriptionCreatedEvent
  Inherits CompositePresentationEvent(Of Boolean)

End Class

#End Region

#Region "DeleteFormula Event"
''' <summary>
''' The payload is the formula subcategory that is to be deleted.
''' </summary>
Public Class DeleteFormulaEvent
  Inherits CompositePresentationEvent(Of FoodSubcategory)
End Class
#End Region

#Region " Imports "

Imports Tormevo.Clinic.Model
Imports Tormevo.Model
Imports Tormevo.ProxyService
Imports Tormevo.Framework.Interfaces

#End Region ' Imports

Partial Public Class PrescribeFood
	Inherits ViewModelBase
	Implements ISavable

#Region " Special Types "

	''' <summary>
	''' Infant is the default, since an unset enum field holds zero.
	''' </summary>
	Public Enum FoodAgeSelection As Integer
		Infant = 0
		Child = 1
	End Enum

#End Region ' Special Types

#Region " Prescription "

	Private m_Application As Model.Application
	Private m_FoodPrescription As Model.FoodPrescription

	''' <summary>Prescribes food for the applicant of the current application (ParticipantServicesNavigationManager.CurrentApplication).</summary>
	Public Sub New()
		Me.New(ParticipantServicesNavigationManager.Current.CurrentApplication)
	End Sub

	''' <summary>
	''' Prescribes food for the applicant of the application: the prescription in effect today is
	''' edited, or a new one dated today when the applicant has none.
	''' </summary>
	Public Sub New(ByVal Application As Model.Application)
		MyBase.New()
		m_Application = Application
		Dim individualID As Integer = If(Application Is Nothing, 0, If(Application.Individual IsNot Nothing, Application.Individual.ID, Application.IndividualID))
		m_FoodPrescription = If(individualID = 0, Nothing, Model.FoodPrescription.GetFoodPrescription(individualID, TormevoDate.Today))
		If m_FoodPrescription Is Nothing Then
			m_FoodPrescription = New Model.FoodPrescription With {.IndividualID = individualID,
															 .Individual = If(Application Is Nothing, Nothing, Application.Individual),
															 .PrescriptionDate = TormevoDate.Today}
		End If
		Dim infant As Model.Child = TryCast(If(Application Is Nothing, Nothing, Application.Individual), Model.Child)
		If infant IsNot Nothing Then
			Dim family As Model.Family = ParticipantServicesNavigationManager.Current.CurrentFamily
			m_InfantFormulaCalculator = New InfantFormulaCalculator(infant, Model.Certification.GetCertificationsByIndividual(infant.ID, CType(Application.WICCategoryID, Model.WicCategory), TormevoDate.Today).FirstOrDefault(),
																	If(family Is Nothing, 0, family.IssuanceDay.GetValueOrDefault()))
			CalculateInfantFormulas()
		End If
	End Sub

	Private m_InfantFormulaCalculator As InfantFormulaCalculator

	''' <summary>
	''' For an infant applicant: the months and cans of each formula prescribed (one calculation
	''' per formula); Nothing for any other applicant.
	''' </summary>
	Public ReadOnly Property InfantFormulaCalculator As InfantFormulaCalculator
		Get
			Return m_InfantFormulaCalculator
		End Get
	End Property

	''' <summary>Calculates the formulas of the prescription again, from their quantities as they stand.</summary>
	Private Sub CalculateInfantFormulas()
		If m_InfantFormulaCalculator Is Nothing Then Return
		m_InfantFormulaCalculator.ClearFormulas()
		For Each detail In m_FoodPrescription.FoodPrescriptionDetails.Where(Function(_D) _D.FoodSubcategory IsNot Nothing AndAlso _D.FoodSubcategory.IsFormula)
			m_InfantFormulaCalculator.Calculate(detail.FoodSubcategory, detail.Quantity, Nothing, 0)
		Next
	End Sub

	Public ReadOnly Property Application As Model.Application
		Get
			Return m_Application
		End Get
	End Property

	''' <summary>The prescription the screen edits.</summary>
	Public ReadOnly Property FoodPrescription As Model.FoodPrescription
		Get
			Return m_FoodPrescription
		End Get
	End Property

	''' <summary>
	''' A prescription names its applicant and food package, and no food is prescribed in a
	''' negative quantity.
	''' </summary>
	Public Function Validate() As Boolean Implements ISavable.Validate
		ClearAllValidationErrors()
		Dim isValid As Boolean = True
		If m_FoodPrescription Is Nothing OrElse m_FoodPrescription.IndividualID = 0 Then
			AddValidationError("FoodPrescription", "An applicant must be selected to prescribe food", MessageType.Erratum)
			Return False
		End If
		If m_FoodPrescription.FoodClassificationID = 0 Then
			AddValidationError("FoodClassificationID", "A food package must be selected", MessageType.Erratum)
			isValid = False
		End If
		If m_FoodPrescription.FoodPrescriptionDetails IsNot Nothing AndAlso m_FoodPrescription.FoodPrescriptionDetails.Any(Function(_Detail) _Detail.Quantity < 0) Then
			AddValidationError("FoodPrescriptionDetails", "A prescribed quantity can't be negative", MessageType.Erratum)
			isValid = False
		End If
		Return isValid
	End Function

	''' <summary>Saves the prescription when it is valid; True once it is saved.</summary>
	Public Function Save() As Boolean Implements ISavable.Save
		If Not Validate() Then Return False
		m_FoodPrescription.Save()
		If m_FoodPrescription.ID = 0 Then Return False
		CalculateInfantFormulas()
		PageIsDirty = False
		Return True
	End Function

#End Region ' Prescription

End Class

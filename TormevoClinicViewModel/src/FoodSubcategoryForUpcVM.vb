' Wraps a food subcategory model for display, exposing its ID, description and optional display
' order as read-only values read live from the wrapped object.
Imports Tormevo.Framework.BE
Imports Tormevo.Model

Public Class FoodSubcategoryForUpcVM
	Inherits ViewModelBase

#Region "Private Data Members"
	Private m_FoodSubcategoryModel As FoodSubcategory

#End Region 'Private Data Members


#Region "Properties"

	Public ReadOnly Property FoodSubcategoryModel() As FoodSubcategory
		Get
			Return m_FoodSubcategoryModel
		End Get
	End Property


	Public ReadOnly Property ID() As Integer
		Get
			Return m_FoodSubcategoryModel.ID
		End Get
	End Property

	Public ReadOnly Property Description() As String
		Get
			Return m_FoodSubcategoryModel.Description
		End Get
	End Property

	Public ReadOnly Property DisplayOrder As Nullable(Of Integer)
		Get
			Return m_FoodSubcategoryModel.DisplayOrder
		End Get
	End Property



#End Region 'Properties


#Region "Constructor(s)/Init"

	Public Sub New(foodSubcategoryObj As FoodSubcategory)
		' Rejecting Nothing here lets every getter dereference the model without its own null
		' check.
		If foodSubcategoryObj Is Nothing Then
			Throw New ArgumentNullException("foodSubcategoryObj")
		End If
		m_FoodSubcategoryModel = foodSubcategoryObj
	End Sub

#End Region 'Constructor(s)/Init


End Class

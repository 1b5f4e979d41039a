#Region " Imports "

Imports Tormevo.Clinic.Model
Imports Tormevo.Model
Imports Tormevo.ProxyService
Imports Tormevo.Framework.Interfaces

#End Region ' Imports

Partial Public Class PrescribeFood
	Inherits ViewModelBase
	' ISavable is not implemented: the save routine (Save/Validate) of this screen is not in the sources.

#Region " Special Types "

	''' <summary>
	''' Infant is the default, since an unset enum field holds zero.
	''' </summary>
	Public Enum FoodAgeSelection As Integer
		Infant = 0
		Child = 1
	End Enum

#End Region ' Special Types

End Class

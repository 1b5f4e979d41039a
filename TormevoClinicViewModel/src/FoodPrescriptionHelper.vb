Imports System.Runtime.CompilerServices
Imports Tormevo.Model

''' <summary>
''' What the lines of one food prescription share: whether the prescription is open for editing,
''' whether it offers CVV/IFV substitution, and its lines (FoodPrescriptionDetailHelper).
''' One helper per prescription, found by FindHelper.
''' </summary>
Public Class FoodPrescriptionHelper

    Private Shared ReadOnly s_Helpers As New ConditionalWeakTable(Of FoodPrescription, FoodPrescriptionHelper)

    ''' <summary>The helper of the prescription; made the first time it is asked for.</summary>
    Public Shared Function FindHelper(Prescription As FoodPrescription) As FoodPrescriptionHelper
        Return s_Helpers.GetValue(Prescription, Function(p) New FoodPrescriptionHelper())
    End Function

    Public Property HasEnabled As Boolean = True
    Public Property CvvIfvAvailable As Boolean = True
    Public ReadOnly Property FoodPrescriptionDetails As New List(Of FoodPrescriptionDetailHelper)

End Class

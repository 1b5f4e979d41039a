Namespace Tormevo.Model

    ''' <summary>
    ''' The age an individual has on a food prescription's date (completed months, as Age counts them).
    ''' </summary>
    Public Class FoodPrescriptionAge
        Inherits Age

        Public Sub New(DateOfBirth As Date, PrescriptionDate As Date)
            MyBase.New(DateOfBirth, PrescriptionDate)
        End Sub

    End Class

End Namespace

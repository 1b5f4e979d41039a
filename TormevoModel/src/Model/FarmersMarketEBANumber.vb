Namespace Tormevo.Model

    ''' <summary>
    ''' The farmers' market (FMNP) EBT account number of a family, or of a foster child when
    ''' IndividualID is not 0.
    ''' </summary>
    Public Class FarmersMarketEBANumber
        Inherits ModelBase

        Public Sub New()
        End Sub

        Public Sub New(FamilyID As Integer, IndividualID As Integer, FMNPAccountNumber As String)
            Me.FamilyID = FamilyID
            Me.IndividualID = IndividualID
            Me.FMNPAccountNumber = FMNPAccountNumber
        End Sub

        Public Property FamilyID As Integer
        Public Property IndividualID As Integer
        Public Property FMNPAccountNumber As String

    End Class

End Namespace

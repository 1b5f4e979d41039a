Namespace Tormevo.Model

    ''' <summary>
    ''' Farmers market food instrument record, as the view models read it.
    ''' </summary>
    Public Class FarmersMarketFoodInstrument
        Inherits ModelBase

        Public Property ClinicID As Integer
        Public Property ExpirationDate As Date?
        Public Property FICreationStatusID As Integer
        Public Property Family As Family
        Public Property FamilyID As Integer?
        Public Property FarmersMarketFoodInstrumentParticipations As String
        Public Property FirstUseDate As Date?
        Public Property IndividualID As Integer
        Public Property LastUseDate As Date?
        Public Property ObligationAmount As Decimal?
        Public Property SerialNumber As Object

        Public Property IssuedDate As Date?
        Public Property PrintDate As Date?
        ''' <summary>The name printed on the booklet (the family's first parent or guardian).</summary>
        Public Property PrintName As String
    End Class

End Namespace

Namespace Tormevo.Model
    ''' <summary>
    ''' Grant Award Document record, as the view models read it.
    ''' </summary>
    Public Class GrantAwardDocument
        Inherits ModelBase

        ''' <summary>
        ''' Held as text, so the amendment number is kept and compared exactly as entered, not as a
        ''' number.
        ''' </summary>
        Public Property AmendmentNumber As String
        Public Property EffectiveDate As Date
        Public Property ReceivedDate As Date
        ''' <summary>
        ''' Decimal keeps the award amount exact, free of the binary rounding a Double would add to
        ''' money.
        ''' </summary>
        Public Property GrantAwardAmount As Decimal
        Public Property GrantAwardAmountChange As String
        Public Property AdministrativeGrantPerPerson As String
        ''' <summary>
        ''' Nullable, so Nothing can mean no projection, apart from a projection of zero.
        ''' </summary>
        Public Property ProjectedAverageParticipation As Integer?
        Public Property NSABreastfeedingTarget As String
        Public Property AppropriationID As Integer
        Public Property AppropriationTitle As String
        Public Property IsEstimate As Boolean
    End Class
End Namespace

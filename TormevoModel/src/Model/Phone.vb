Namespace Tormevo.Model
    ''' <summary>
    ''' Phone record, as the view models read it.
    ''' </summary>
    Public Class Phone
        Inherits ModelBase

        Public Property Number As String
        Public Property IsPrimary As Boolean
        Public Property IsSMS As Boolean?
        Public Property Type As Lookup.PhoneType
        Public Property CellPhoneCarrier As Lookup.CellPhoneCarrier
        Public Property IsDoNotCall As Boolean
        Public Property IsAutoDial As Boolean
        Public Property Family As Family
        Public Property lkPhoneTypeID As Integer

        ''' <summary>The same value as lkPhoneTypeID, by the name some screens use.</summary>
        Public Property PhoneTypeID As Integer
            Get
                Return lkPhoneTypeID
            End Get
            Set(value As Integer)
                lkPhoneTypeID = value
            End Set
        End Property
    End Class
End Namespace

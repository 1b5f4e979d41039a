Namespace Tormevo.Model

    ''' <summary>
    ''' Address record, as the view models read it.
    ''' </summary>
    Public Class Address
        Inherits BaseMailingAddress

        Public Property City As String
        Public Property State As Lookup.State
        Public Property StreetAddress1 As String
        Public Property StreetAddress2 As String
        Public Property ZipCode As String
        Public Property County As County
        Public Property CountyID As Integer?
        Public Property Latitude As Decimal?
        Public Property Longitude As Decimal?

        ''' <summary>"Street 1, Street 2, City, ST Zip", leaving out the parts that are empty.</summary>
        Public Function GetFullAddress() As String
            Dim stateCode As String = If(State Is Nothing, Nothing, State.Abbreviation)
            Dim cityLine = String.Join(" ", {stateCode, ZipCode}.Where(Function(part) Not String.IsNullOrWhiteSpace(part)))
            Return String.Join(", ", {StreetAddress1, StreetAddress2, City, cityLine}.Where(Function(part) Not String.IsNullOrWhiteSpace(part)))
        End Function

        Public Function Clone() As Object
            Return MemberwiseClone()
        End Function

        ''' <summary>Copies every field of Source onto Target; nothing when either is Nothing.</summary>
        Public Shared Sub CopyObject(Source As Address, Target As Address)
            If Source Is Nothing OrElse Target Is Nothing Then Return
            For Each prop In GetType(Address).GetProperties().Where(Function(p) p.CanRead AndAlso p.CanWrite)
                prop.SetValue(Target, prop.GetValue(Source))
            Next
        End Sub


    End Class

End Namespace

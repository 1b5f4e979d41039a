Namespace Tormevo.Model
    ''' <summary>
    ''' Zip code record, as the view models read it.
    ''' </summary>
    Public Class ZipCode
        Inherits ModelBase

        Public Property Code As String
        Public Property City As String
        Public Property StateID As Integer
        Public Property State As Lookup.State
        Public Property CountyID As Integer?

        Public Shared Function GetAllZipcodes(StateIDs As List(Of Integer)) As List(Of ZipCode)
            Return DataServicesFactory.GetFamilyDataservice().GetZipCodesByStateIDs(StateIDs)
        End Function

        ''' <summary>The IDs of those of the codes that are known, by code.</summary>
        Public Shared Function GetIDsByZipCode(Codes As List(Of String)) As Dictionary(Of String, Integer)
            Dim ids As New Dictionary(Of String, Integer)
            For Each zip In DataServicesFactory.GetFamilyDataservice().GetZipCodesByCodes(Codes)
                If Not ids.ContainsKey(zip.Code) Then ids.Add(zip.Code, zip.ID)
            Next
            Return ids
        End Function
    End Class
End Namespace

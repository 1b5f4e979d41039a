Namespace Tormevo.Model
    ''' <summary>
    ''' Risk Contact record, as the view models read it.
    ''' </summary>
    Public Class RiskContact
        Inherits ModelBase

        Public Property RiskContactDetails As List(Of RiskContactDetail)
        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property ContactDate As Date
        Public Property ContactStaffAppUser As AppUser
        Public Property Individual As Individual
        Public Property CreatedByAppUser As AppUser
        Public Property LastModifiedByAppUser As AppUser
        ''' <summary>True once a certification used the contact; its risks can no longer be changed.</summary>
        Public Property IsLockedAfterCertification As Boolean

        Public Sub AddRiskContactDetail(Detail As RiskContactDetail)
            If RiskContactDetails Is Nothing Then RiskContactDetails = New List(Of RiskContactDetail)()
            RiskContactDetails.Add(Detail)
        End Sub

        Public Sub RemoveRiskContactDetail(Detail As RiskContactDetail)
            If RiskContactDetails IsNot Nothing Then RiskContactDetails.Remove(Detail)
        End Sub

        Public Sub SaveRiskContact()
            ID = DataServicesFactory.GetCertificationDataService().SaveRiskContact(Me)
        End Sub

        ''' <summary>
        ''' The individual's risk contacts, oldest first, each with the start and end date and the WIC
        ''' category ID of the certification it belongs to.
        ''' </summary>
        Public Shared Function GetRiskContactHistory(IndividualID As Integer) As List(Of Tuple(Of RiskContact, Date, Date, Integer))
            Return DataServicesFactory.GetCertificationDataService().GetRiskContactHistory(IndividualID)
        End Function
        ''' <summary>
        ''' The risk factor assigned by default to an individual of that birth date (the WIC
        ''' category ID is not used by the rule): code 902 past 11 months of age, code 901 from 4
        ''' to 11 months; Nothing otherwise or when the stored risk factors have no such code.
        ''' </summary>
        Public Shared Function GetDefaultRiskFactor(WicCategoryID As Integer, DateOfBirth As Date) As RiskFactor
            Dim months As Integer = New Age(DateOfBirth).FoodAgeInMonths
            Dim code As String = Nothing
            If months > 11 Then
                code = "902"
            ElseIf months > 3 Then
                code = "901"
            End If
            If code Is Nothing Then Return Nothing
            Return If(DataServicesFactory.GetCertificationDataService().GetRiskFactors(), New List(Of RiskFactor)) _
                .FirstOrDefault(Function(f) f.RiskCode IsNot Nothing AndAlso f.RiskCode.Code = code)
        End Function

        ''' <summary>
        ''' The risk factors that can be assigned by hand to an individual (the WIC category ID and the
        ''' birth date are not used by the rule): those whose risk code is active.
        ''' </summary>
        Public Shared Function GetAvailableRiskCode(WicCategoryID As Integer, IndividualID As Integer, DateOfBirth As Date) As List(Of RiskFactor)
            Return If(DataServicesFactory.GetCertificationDataService().GetRiskFactors(), New List(Of RiskFactor)) _
                .Where(Function(f) f.RiskCode IsNot Nothing AndAlso f.RiskCode.IsActive).ToList()
        End Function

        ''' <summary>The risk factor that makes a pregnant woman presumptively eligible; Nothing when none is kept.</summary>
        Public Shared Function GetPresumptiveRiskFactor() As RiskFactor
            Return If(DataServicesFactory.GetCertificationDataService().GetRiskFactors(), New List(Of RiskFactor)).FirstOrDefault(Function(f) f.IsPresumptive)
        End Function

    End Class
End Namespace

Namespace Tormevo.Model

    ''' <summary>
    ''' EBT update certification response: result passed between the view models and the data services.
    ''' </summary>
    Public Class EBTUpdateCertificationResponse

        Public Property IsAdjustBenefitPairsSuccessfullyCommunicated As Boolean
        Public Property IsEBAUpdateSuccessfullyCommunicated As Boolean
        Public Property IsSuccessfullyCommunicated As Boolean
        ''' <summary>The requests sent to the EBT host, in order.</summary>
        Public Property Requests As New List(Of EBTUpdateEBARequest)
        ''' <summary>The EBT host's answers, one per request, in the same order.</summary>
        Public Property Responses As New List(Of EBTResponseMessage)

        ''' <summary>The requests sent, as the response popup lists them.</summary>
        Public Function GetRequests() As List(Of Object)
            Return Requests.Cast(Of Object)().ToList()
        End Function

        ''' <summary>The EBT host's answers.</summary>
        Public Function GetResponses() As List(Of EBTResponseMessage)
            Return Responses.ToList()
        End Function

        ''' <summary>
        ''' Sends the family's EBT account update (its WIC ID as family identifier): certified while
        ''' another member than the individual is still certified, else not certified.
        ''' </summary>
        Public Shared Function UpdateFamilyEBA(Family As Family, Individual As Individual) As EBTUpdateCertificationResponse
            Dim members = If(Family.GetIndividuals(Family.ID), New List(Of Individual))
            Dim othersCertified = members.Any(Function(m) m.ID <> Individual.ID AndAlso m.IsCertified)
            Dim request As New EBTUpdateEBARequest With {.FamilyIdentifier = Family.WicId.ToString(),
                .HouseholdStatusID = If(othersCertified, Enums.HouseholdStatus.CERTIFIED, Enums.HouseholdStatus.NON_CERTIFIED)}
            Dim answer = DataServicesFactory.GetFoodDataService().CreateOrUpdateEBA(request)
            Dim sent = answer IsNot Nothing AndAlso answer.IsSuccess
            Dim result As New EBTUpdateCertificationResponse With {.IsEBAUpdateSuccessfullyCommunicated = sent, .IsAdjustBenefitPairsSuccessfullyCommunicated = True, .IsSuccessfullyCommunicated = sent}
            result.Requests.Add(request)
            result.Responses.Add(answer)
            Return result
        End Function

    End Class

End Namespace

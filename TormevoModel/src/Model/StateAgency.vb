Namespace Tormevo.Model
    ''' <summary>
    ''' State Agency record, as the view models read it.
    ''' </summary>
    Public Class StateAgency
        Inherits ModelBase

        Public Property StateAgencyName As String
        Public Property LocalAgencies As List(Of LocalAgency)
        ''' <summary>The state the agency serves (its lkState ID).</summary>
        Public Property StateID As Integer
        ''' <summary>The title and logo the shell shows for the agency; empty for the defaults.</summary>
        Public Property SystemTitle As String
        Public Property LogoPath As String
        Public ReadOnly Property DisplayName As String
            Get
                Return StateAgencyName
            End Get
        End Property

        Public Shared Function GetStateAgencyByID(ID As Integer) As StateAgency
            Return DataServicesFactory.GetCommonDataservice().GetStateAgencies().FirstOrDefault(Function(a) a.ID = ID)
        End Function

        ''' <summary>Every state agency, local agency and clinic (for their names and alternate IDs), in one call.</summary>
        Public Shared Function GetAllStateAgencyLocalAgencyClinicNamesAndAlternateIds() As Tuple(Of List(Of StateAgency), List(Of LocalAgency), List(Of Clinic))
            Dim svc = DataServicesFactory.GetCommonDataservice()
            Return Tuple.Create(svc.GetStateAgencies(), svc.GetLocalAgencies(), svc.GetAllClinics())
        End Function
    End Class
End Namespace

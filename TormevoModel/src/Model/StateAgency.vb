Namespace Tormevo.Model
    ''' <summary>
    ''' State Agency record, as the view models read it.
    ''' </summary>
    Public Class StateAgency
        Inherits ModelBase

        Public Property StateAgencyName As String
        Public Property LocalAgencies As List(Of LocalAgency)
        Public Property StateID As Integer
        Public Property DisplayName As String
        ''' <summary>The title the shell shows for this state's system, and the path of its logo.</summary>
        Public Property SystemTitle As String
        Public Property LogoPath As String

        Public Shared Function GetStateAgencyByID(ID As Integer) As StateAgency
            Return DataServicesFactory.GetCommonDataservice().GetStateAgencies().FirstOrDefault(Function(s) s.ID = ID)
        End Function

        ''' <summary>Every state agency, local agency and clinic (names and alternate IDs come with them).</summary>
        Public Shared Function GetAllStateAgencyLocalAgencyClinicNamesAndAlternateIds() As Tuple(Of List(Of StateAgency), List(Of LocalAgency), List(Of Clinic))
            Dim states As List(Of StateAgency) = DataServicesFactory.GetCommonDataservice().GetStateAgencies()
            Dim locals = states.SelectMany(Function(s) If(s.LocalAgencies, New List(Of LocalAgency))).ToList()
            Return Tuple.Create(states, locals, locals.SelectMany(Function(l) If(l.Clinics, New List(Of Clinic))).ToList())
        End Function
    End Class
End Namespace

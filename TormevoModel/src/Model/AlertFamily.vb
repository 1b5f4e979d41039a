Namespace Tormevo.Model

    ''' <summary>
    ''' Alert family record, as the view models read it.
    ''' </summary>
    Public Class AlertFamily
        Inherits ModelBase

        Public Property AlertTemplate As Lookup.AlertTemplate
        Public Property AlertTemplateID As Integer
        Public Property EndDate As Date?
        Public Property FamilyID As Integer
        Public Property IndividualID As Integer?
        Public Property IsActive As Boolean
        Public Property IsDismissed As Boolean
        Public Property StartDate As Date
        Public Property SystemAlert As Lookup.SystemAlert
        Public Property SystemAlertID As Integer
        Public Property Text As String
        Public Property Title As String


        ''' <summary>Every alert of the family, active or not.</summary>
        Public Shared Function GetAlertsforFamily(FamilyID As Integer) As List(Of AlertFamily)
            Return DataServicesFactory.GetFamilyDataservice().GetAlertsForFamily(FamilyID)
        End Function

        ''' <summary>The family's alerts still in force: active and not dismissed.</summary>
        Public Shared Function GetActiveAlertsforFamily(FamilyID As Integer) As List(Of AlertFamily)
            Return GetAlertsforFamily(FamilyID).Where(Function(a) a.IsActive AndAlso Not a.IsDismissed).ToList()
        End Function

        Public Sub Save()
            ID = DataServicesFactory.GetFamilyDataservice().SaveAlertFamily(Me)
        End Sub

        Public Sub Update()
            Save()
        End Sub

    End Class

End Namespace

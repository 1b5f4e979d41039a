Namespace Tormevo.Model
    ''' <summary>
    ''' Violation record, as the view models read it.
    ''' </summary>
    Public Class Violation
        Inherits ModelBase

        Public Property ShortDescription As String
        Public Property ViolationPenalties As List(Of ViolationPenalty)
        Public Property IsActive As Boolean
        Public Property Description As String
        Public Property ctViolationTypeID As Integer
        Public Property Category As String
        Public Property ReviewPeriod As Integer
        Public Property TipCode As String
        Public Property IdDisplay As String
        Public Property ViolationTypeName As String

        Public Shared Function GetViolation(ID As Integer) As Violation
            Return DataServicesFactory.GetVendorDataservice().GetViolation(ID)
        End Function

        ''' <summary>Every violation definition, the inactive ones too.</summary>
        Public Shared Function GetAllViolations() As List(Of Violation)
            Return DataServicesFactory.GetVendorDataservice().GetAllViolations()
        End Function

        ''' <summary>The active violation definitions.</summary>
        Public Shared Function GetViolations() As List(Of Violation)
            Return GetAllViolations().Where(Function(v) v.IsActive).ToList()
        End Function

        ''' <summary>The ID the next new violation will get.</summary>
        Public Shared Function GetNextViolationID() As Integer
            Return GetAllViolations().Select(Function(v) v.ID).DefaultIfEmpty(0).Max() + 1
        End Function

        ''' <summary>Whether a vendor violation was recorded against the definition.</summary>
        Public Shared Function GetIsViolationUsed(ID As Integer) As Boolean
            Return DataServicesFactory.GetVendorDataservice().GetIsViolationUsed(ID)
        End Function

        ''' <summary>Marks the definition inactive; it stays stored.</summary>
        Public Shared Sub SoftDeleteViolation(ID As Integer)
            Dim found = GetViolation(ID)
            If found Is Nothing Then Return
            found.IsActive = False
            found.Save()
        End Sub

        ''' <summary>Adds the definition, or updates it when it has an ID; returns its ID.</summary>
        Public Function Save() As Integer
            ID = DataServicesFactory.GetVendorDataservice().SaveViolation(Me)
            Return ID
        End Function
    End Class
End Namespace

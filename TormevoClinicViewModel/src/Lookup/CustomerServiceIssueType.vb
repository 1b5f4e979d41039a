' Wraps a CustomerServiceIssueType model. It exposes the model both through the typed
' CustomerServiceIssueTypeModel property and through a shortcut to the model's IssueTypeCategory.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class CustomerServiceIssueType
        Inherits LookupBase

#Region " Properties "
        Public ReadOnly Property CustomerServiceIssueTypeModel() As Tormevo.Model.Lookup.CustomerServiceIssueType
            Get
                Return m_LookupBase
            End Get
        End Property

        ''' <summary>
        ''' Reads the model's value on every call, so a wrapper built from Nothing throws a
        ''' NullReferenceException here.
        ''' </summary>
        Public ReadOnly Property IssueTypeCategory As Integer
            Get
                Return CustomerServiceIssueTypeModel.IssueTypeCategory
            End Get
        End Property
#End Region
        Public Sub New(ByVal CustomerServiceIssueTypeModel As Tormevo.Model.Lookup.CustomerServiceIssueType)
            m_LookupBase = CustomerServiceIssueTypeModel
        End Sub
    End Class
End Namespace

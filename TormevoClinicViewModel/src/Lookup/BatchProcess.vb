' Wraps a BatchProcess model and converts both ways between wrapper and model. Converting a model
' to a wrapper wraps that same instance, while converting a wrapper to a model builds a new model
' with only ID and Name.
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Utility.ExtensionMethods

Namespace Lookup
    Public Class BatchProcess
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property BatchProcessModel() As Tormevo.Model.Lookup.BatchProcess
            Get
                Return m_LookupBase
            End Get
        End Property

#End Region


#Region "Methods"
        Public Sub New(ByVal _BatchProcessModel As Tormevo.Model.Lookup.BatchProcess)
            m_LookupBase = _BatchProcessModel
        End Sub

        ''' <summary>
        ''' Builds a separate model instead of returning the wrapped one, so any other model fields
        ''' are dropped. For example, a wrapper over a model with ID 3 yields a new model with ID 3
        ''' and the same Name.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal ExistingBatchProcess As BatchProcess) As Tormevo.Model.Lookup.BatchProcess
            If ExistingBatchProcess Is Nothing OrElse ExistingBatchProcess.m_LookupBase Is Nothing Then Return Nothing
            Return New Tormevo.Model.Lookup.BatchProcess With {.ID = ExistingBatchProcess.ID, .Name = ExistingBatchProcess.Name}

        End Operator

        ''' <summary>
        ''' Nothing converts to Nothing. Otherwise the given model instance is wrapped, not copied.
        ''' </summary>
        Public Shared Narrowing Operator CType(ByVal ExistingBatchProcess As Tormevo.Model.Lookup.BatchProcess) As BatchProcess
            If ExistingBatchProcess Is Nothing Then Return Nothing
            Return New BatchProcess(ExistingBatchProcess)
        End Operator

#End Region

    End Class
End Namespace

' Wraps a SystemProcess model and converts both ways between wrapper and model. Going to the
' wrapper wraps the given instance, and going back builds a new model with only ID and Name.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Infrastructure.Base
Imports Tormevo.Utility.Interfaces
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.ExtensionMethods

Namespace Lookup

    Public Class SystemProcess
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property SystemProcessModel() As Tormevo.Model.Lookup.SystemProcess
            Get
                Return m_LookupBase
            End Get
        End Property

#End Region

#Region "Methods"
        Public Sub New(ByVal _SystemProcessModel As Tormevo.Model.Lookup.SystemProcess)
            m_LookupBase = _SystemProcessModel
        End Sub

        ''' <summary>
        ''' Returns Nothing when the wrapper or its stored model is Nothing. Otherwise it returns a
        ''' new model rather than the wrapped one. For example, a wrapper over a model with ID 2
        ''' gives a separate model with ID 2 and the same Name, and any other fields are left out.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal ExistingSystemProcess As SystemProcess) As Tormevo.Model.Lookup.SystemProcess
            If ExistingSystemProcess Is Nothing OrElse ExistingSystemProcess.m_LookupBase Is Nothing Then Return Nothing
            Return New Tormevo.Model.Lookup.SystemProcess With {.ID = ExistingSystemProcess.ID, .Name = ExistingSystemProcess.Name}

        End Operator

        ''' <summary>
        ''' Nothing converts to Nothing. Otherwise the given instance is wrapped, not copied.
        ''' </summary>
        Public Shared Narrowing Operator CType(ByVal ExistingSystemProcess As Tormevo.Model.Lookup.SystemProcess) As SystemProcess
            If ExistingSystemProcess Is Nothing Then Return Nothing
            Return New SystemProcess(ExistingSystemProcess)
        End Operator

#End Region

    End Class
End Namespace

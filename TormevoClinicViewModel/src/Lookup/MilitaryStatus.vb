' Wraps a military-status model: the given model, Nothing included, is kept in the inherited
' m_LookupBase field, and MilitaryStatusModel returns that same instance with its specific type.
Imports System.ComponentModel
Imports Tormevo.Utilities
Imports System.ComponentModel.DataAnnotations

Namespace Lookup
    Public Class MilitaryStatus
        Inherits LookupBase

#Region "Constructor"
        Public Shadows ReadOnly Property MilitaryStatusModel As Tormevo.Model.Lookup.MilitaryStatus
            Get
                Return m_LookupBase
            End Get
        End Property

        Public Sub New(ByVal MilitaryStatusModel As Tormevo.Model.Lookup.MilitaryStatus)
            m_LookupBase = MilitaryStatusModel
        End Sub
#End Region
    End Class
End Namespace

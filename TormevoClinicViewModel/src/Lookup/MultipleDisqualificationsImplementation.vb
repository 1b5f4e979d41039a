' Wraps a MultipleDisqualificationsImplementation model. The constructor stores it in the
' inherited m_LookupBase field without a check, and MultipleDisqualificationsImplementationModel
' returns whatever that field holds.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class MultipleDisqualificationsImplementation
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property MultipleDisqualificationsImplementationModel() As Tormevo.Model.Lookup.MultipleDisqualificationsImplementation
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal MultipleDisqualificationsImplementationModel As Tormevo.Model.Lookup.MultipleDisqualificationsImplementation)
            m_LookupBase = MultipleDisqualificationsImplementationModel
        End Sub
    End Class
End Namespace

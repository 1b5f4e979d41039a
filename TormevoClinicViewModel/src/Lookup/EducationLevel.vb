' Wraps Model.Lookup.EducationLevel as a LookupBase item whose ID, Name, DisplayOrder and IsActive
' read the stored model at each access.
Imports Tormevo.Model

Namespace Lookup

    Public Class EducationLevel
        Inherits LookupBase

        Public ReadOnly Property EducationLevelModel() As Model.Lookup.EducationLevel
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.EducationLevel)
            End Get
        End Property

        Public Sub New(ByVal EducationLevelModel As Model.Lookup.EducationLevel)
            MyBase.New()
            Me.m_LookupBase = EducationLevelModel
        End Sub

    End Class

End Namespace

' Carries one message string for a property, stored by the constructor and returned unchanged;
' AllowMultiple False permits at most one per property.
Namespace Attributes
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)>
    Public Class DescriptiveTypeExceptionMessageAttribute
        Inherits Attribute

        Private m_DescriptiveTypeExceptionMessage As String

        Public Sub New(ByVal DescriptiveTypeExceptionMessage As String)
            m_DescriptiveTypeExceptionMessage = DescriptiveTypeExceptionMessage
        End Sub

        Public ReadOnly Property DescriptiveTypeExceptionMessage() As String
            Get
                Return m_DescriptiveTypeExceptionMessage
            End Get
        End Property
    End Class
End Namespace

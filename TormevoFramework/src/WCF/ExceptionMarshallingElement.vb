Imports System.ServiceModel.Configuration

Namespace WCF
    ''' <summary>
    ''' Lets configuration files attach ExceptionMarshallingBehavior instead of code.
    ''' </summary>
    Public Class ExceptionMarshallingElement
        Inherits BehaviorExtensionElement

        Public Overrides ReadOnly Property BehaviorType() As System.Type

            Get
                Return GetType(ExceptionMarshallingBehavior)
            End Get
        End Property

        ''' <summary>
        ''' Each call returns a fresh behavior with default state, since the element defines no
        ''' configurable properties.
        ''' </summary>
        Protected Overrides Function CreateBehavior() As Object
            Return New ExceptionMarshallingBehavior
        End Function
    End Class
End Namespace

Imports System.ServiceModel
Imports System.ServiceModel.Configuration
Imports System.ServiceModel.Description
Imports System.ServiceModel.Dispatcher
Imports System.Collections.ObjectModel

Namespace WCF
    ''' <summary>
    ''' Hooks exception marshalling into WCF as a service, endpoint or contract behavior, and can
    ''' also be applied as an attribute. Each route ends in one of the two private helpers at the
    ''' bottom, which install the client message inspector or the dispatcher error handler.
    ''' </summary>
    Public Class ExceptionMarshallingBehavior
        Inherits Attribute
        Implements IServiceBehavior, _
            IEndpointBehavior, IContractBehavior

#Region " Contract Requirements - Add Version "

        ''' <summary>
        ''' Nothing is added to the binding, because this behavior works only through the runtime
        ''' hooks below.
        ''' </summary>
        Public Sub AddBindingParameters( _
            ByVal contractDescription As System.ServiceModel.Description.ContractDescription, _
            ByVal endpoint As System.ServiceModel.Description.ServiceEndpoint, _
            ByVal bindingParameters As System.ServiceModel.Channels.BindingParameterCollection) _
            Implements System.ServiceModel.Description.IContractBehavior.AddBindingParameters

        End Sub

        Public Sub ApplyClientBehavior( _
            ByVal contractDescription As System.ServiceModel.Description.ContractDescription, _
            ByVal endpoint As System.ServiceModel.Description.ServiceEndpoint, _
            ByVal clientRuntime As System.ServiceModel.Dispatcher.ClientRuntime) _
            Implements System.ServiceModel.Description.IContractBehavior.ApplyClientBehavior

            ' Uses the same duplicate check as the endpoint route, so applying both the contract
            ' and the endpoint behavior still installs only one inspector.
            ApplyClientBehavior(clientRuntime)
        End Sub

        Public Sub ApplyDispatchBehavior( _
            ByVal contractDescription As System.ServiceModel.Description.ContractDescription, _
            ByVal endpoint As System.ServiceModel.Description.ServiceEndpoint, _
            ByVal dispatchRuntime As System.ServiceModel.Dispatcher.DispatchRuntime) _
            Implements System.ServiceModel.Description.IContractBehavior.ApplyDispatchBehavior

            ' Works on the whole ChannelDispatcher rather than on this contract's DispatchRuntime,
            ' so the error handler covers every endpoint served by that channel.
            ApplyDispatchBehavior(dispatchRuntime.ChannelDispatcher)
        End Sub

        ''' <summary>
        ''' No validation is done, so any contract and endpoint combination is accepted.
        ''' </summary>
        Public Sub Validate( _
            ByVal contractDescription As System.ServiceModel.Description.ContractDescription, _
            ByVal endpoint As System.ServiceModel.Description.ServiceEndpoint) _
            Implements System.ServiceModel.Description.IContractBehavior.Validate

        End Sub

#End Region

#Region "Endpoint Behavior - optional for client"

        Public Sub AddBindingParameters( _
            ByVal endpoint As System.ServiceModel.Description.ServiceEndpoint, _
            ByVal bindingParameters As System.ServiceModel.Channels.BindingParameterCollection) _
            Implements System.ServiceModel.Description.IEndpointBehavior.AddBindingParameters

        End Sub

        Public Sub ApplyClientBehavior( _
            ByVal endpoint As System.ServiceModel.Description.ServiceEndpoint, _
            ByVal clientRuntime As System.ServiceModel.Dispatcher.ClientRuntime) _
            Implements System.ServiceModel.Description.IEndpointBehavior.ApplyClientBehavior

            ' Client-side use is optional: attaching this endpoint behavior to a proxy is what
            ' installs the inspector there.
            ApplyClientBehavior(clientRuntime)

        End Sub

        Public Sub ApplyDispatchBehavior( _
            ByVal endpoint As System.ServiceModel.Description.ServiceEndpoint, _
            ByVal endpointDispatcher As System.ServiceModel.Dispatcher.EndpointDispatcher) _
            Implements System.ServiceModel.Description.IEndpointBehavior.ApplyDispatchBehavior

            ' When the service behavior also runs, the duplicate check in the helper leaves only
            ' one handler on this dispatcher.
            ApplyDispatchBehavior(endpointDispatcher.ChannelDispatcher)
        End Sub

        Public Sub Validate( _
            ByVal endpoint As System.ServiceModel.Description.ServiceEndpoint) _
            Implements System.ServiceModel.Description.IEndpointBehavior.Validate

        End Sub

#End Region

#Region " Service Behavior - Necessary only for service"

        Public Sub AddBindingParameters( _
            ByVal serviceDescription As System.ServiceModel.Description.ServiceDescription, _
            ByVal serviceHostBase As System.ServiceModel.ServiceHostBase, _
            ByVal endpoints As System.Collections.ObjectModel.Collection(Of ServiceEndpoint), _
            ByVal bindingParameters As System.ServiceModel.Channels.BindingParameterCollection) _
            Implements System.ServiceModel.Description.IServiceBehavior.AddBindingParameters

        End Sub

        ''' <summary>
        ''' Service-level route that covers every channel dispatcher the host has built, so the
        ''' behavior can be added once to the host rather than to each endpoint.
        ''' </summary>
        Public Sub ApplyDispatchBehavior( _
            ByVal serviceDescription As System.ServiceModel.Description.ServiceDescription, _
            ByVal serviceHostBase As System.ServiceModel.ServiceHostBase) _
            Implements System.ServiceModel.Description.IServiceBehavior.ApplyDispatchBehavior

            ' Each listener's dispatcher goes through the same helper, so dispatchers that already
            ' have the handler are skipped.
            For Each cd As ChannelDispatcher In serviceHostBase.ChannelDispatchers
                ApplyDispatchBehavior(cd)
            Next

        End Sub

        Public Sub Validate( _
            ByVal serviceDescription As System.ServiceModel.Description.ServiceDescription, _
            ByVal serviceHostBase As System.ServiceModel.ServiceHostBase) _
            Implements System.ServiceModel.Description.IServiceBehavior.Validate

        End Sub

#End Region

        ''' <summary>
        ''' Adds an ExceptionMarshallingMessageInspector to the client runtime unless one of that
        ''' type is already present. The scan makes repeated calls from the contract and endpoint
        ''' routes idempotent.
        ''' </summary>
        Private Sub ApplyClientBehavior(ByVal runtime As System.ServiceModel.Dispatcher.ClientRuntime)
            For Each inspector In runtime.MessageInspectors
                If TypeOf inspector Is ExceptionMarshallingMessageInspector Then
                    ' An inspector of this type already exists, so a second one is not added.
                    Return
                End If
            Next
            runtime.MessageInspectors.Add(New ExceptionMarshallingMessageInspector)
        End Sub


        ''' <summary>
        ''' Same pattern on the service side: each channel dispatcher gets at most one
        ''' ExceptionMarshallingErrorHandler, whatever mix of service, endpoint and contract
        ''' behaviors triggered the call.
        ''' </summary>
        Private Sub ApplyDispatchBehavior(ByVal dispatcher As System.ServiceModel.Dispatcher.ChannelDispatcher)
            For Each handler In dispatcher.ErrorHandlers
                If TypeOf handler Is ExceptionMarshallingErrorHandler Then
                    Return
                End If
            Next
            ' Appended to the end of ErrorHandlers, so it runs after any handlers already
            ' registered on this dispatcher.
            dispatcher.ErrorHandlers.Add(New ExceptionMarshallingErrorHandler)
        End Sub

    End Class
End Namespace

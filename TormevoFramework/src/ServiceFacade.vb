Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.Collections.Concurrent

''' <summary>
''' Each call opens a WCF channel from a factory cached per contract type (or, for calls with
''' credentials, a factory made for that call), runs the delegate, then closes the channel.
''' </summary>
Public Class ServiceFacade
    Implements IServiceFacade
    ''' <summary>
    ''' Shared by all instances and threads. Keyed by the contract's full type name, so same-named
    ''' contracts in different namespaces get separate entries.
    ''' </summary>
    Private Shared m_channelFactories As New ConcurrentDictionary(Of String, Object)


    ''' <summary>
    ''' Readonly ConcurrentDictionary to provide access to component developers to the ChannelFactories
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property ChannelFactories As ConcurrentDictionary(Of String, Object)
        Get
            Return m_channelFactories
        End Get
    End Property


    ''' <summary>
    ''' Executes the specified function, allowing the calling assembly to leverage the ChannelFactories collection without knowing the underlying connection framework.
    ''' </summary>
    ''' <typeparam name="T">The Target Cleint Data Contract for Proxy generation.</typeparam>
    ''' <typeparam name="TResult">The requested parameter type for the specified function.</typeparam>
    ''' <param name="func">The function to be performed by the assigned service.</param>
    ''' <example>
    ''' CallWithReturn(&lt;Client&gt;AddressOf Client.SomeFunction)
    ''' </example>
    ''' <returns>The requested return type for the specified function.</returns>
    ''' <remarks></remarks>
    Public Function CallWithReturn(Of T, TResult)(func As Func(Of T, TResult)) _
                    As TResult Implements IServiceFacade.CallWithReturn

        ' Teardown runs even if func throws.
        Dim service = Build(Of T)()
        Try
            Return func.Invoke(service)
        Finally
            Teardown(Of T)(service)
        End Try

    End Function
    ''' <summary>
    ''' Executes the specified function, allowing the calling assembly to leverage the ChannelFactories collection without knowing the underlying connection framework.
    ''' </summary>
    ''' <typeparam name="T">The Target Cleint Data Contract for Proxy generation.</typeparam>
    ''' <typeparam name="TResult">The requested parameter type for the specified function.</typeparam>
    ''' <param name="func">The function to be performed by the assigned service.</param>
    ''' <param name="username">The username to use for authentication.</param>
    ''' <param name="password">The password to use for authentication.</param>
    ''' <example>
    ''' CallWithReturnUsingCredentials(&lt;Client&gt;AddressOf Client.SomeFunction,username,password)
    ''' </example>
    ''' <returns>The requested return type for the specified function.</returns>
    ''' <remarks></remarks>
    Public Function CallWithReturnUsingCredentials(Of T, TResult)(func As Func(Of T, TResult), username As String, password As String) _
                   As TResult Implements IServiceFacade.CallWithReturnUsingCredentials
        ' Each call builds its own factory with the credentials passed, released when the
        ' channel closes.
        Dim service = Build(Of T)(username, password)
        Try
            Return func.Invoke(service)
        Finally
            Teardown(Of T)(service)
        End Try
    End Function

    ''' <summary>
    ''' Executes the specified function, allowing the calling assembly to leverage the ChannelFactories collection without knowing the underlying connection framework.
    ''' </summary>
    ''' <typeparam name="T">The Target Cleint Data Contract for Proxy generation.</typeparam>
    ''' <param name="action">The action to be performed by the assigned service.</param>
    ''' <example>
    ''' CallOneWay(&lt;Client&gt;AddressOf Client.SomeSub)
    ''' </example>
    ''' <remarks></remarks>
    Public Sub CallOneWay(Of T)(action As Action(Of T)) Implements IServiceFacade.CallOneWay
        Dim service = Build(Of T)()
        Try
            action.Invoke(service)
        Finally
            Teardown(Of T)(service)
        End Try
    End Sub


    Private Shared Function Build(Of T)() As T
        Dim key = GetType(T).FullName
        If Not m_channelFactories.ContainsKey(key) Then
            ' The "*" name takes the first client endpoint configured for T. Without one the
            ' constructor throws.
            Dim channelFactory = New ChannelFactory(Of T)("*")

            ' The ContainsKey check and this store are separate steps, so concurrent first calls
            ' may each build a factory, and the last one stored is kept.
            m_channelFactories.AddOrUpdate(key, channelFactory, (Function(k, v) channelFactory))
        End If
        Dim service = CType(m_channelFactories(key), ChannelFactory(Of T)).CreateChannel
        CType(service, ICommunicationObject).Open()
        Return service
    End Function

    Private Shared Function Build(Of T)(username As String, password As String) As T

        Dim channelFactory = New ChannelFactory(Of T)("*")
        Dim cred = channelFactory.Endpoint.Behaviors.Find(Of ClientCredentials)
        ' Replaced rather than added, because an endpoint's behavior collection holds one
        ' entry per behavior type.
        channelFactory.Endpoint.Behaviors.Remove(cred)
        Dim clientcreds = New ClientCredentials()
        clientcreds.UserName.UserName = username
        clientcreds.UserName.Password = password
        channelFactory.Endpoint.Behaviors.Add(clientcreds)
        Dim service = channelFactory.CreateChannel
        Dim commObject = CType(service, ICommunicationObject)
        AddHandler commObject.Closed, Sub(sender As Object, e As EventArgs) channelFactory.Abort()
        commObject.Open()
        Return service
    End Function


    Private Shared Sub Teardown(Of T)(service As T)
        Dim channel = TryCast(service, IServiceChannel)
        If channel IsNot Nothing Then
            ' Close throws on a faulted channel, so a faulted one is aborted instead.
            If Not channel.State = CommunicationState.Faulted Then
                channel.Close()
            Else
                channel.Abort()
            End If

            channel = Nothing
        End If
    End Sub

End Class

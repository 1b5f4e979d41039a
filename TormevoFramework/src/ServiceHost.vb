Option Strict On
Option Explicit On

Imports System.ServiceModel
Imports System.Runtime.CompilerServices

''' <summary>
''' Hosts service type T by handing GetType(T) to the base ServiceHost, so callers give only base
''' addresses.
''' </summary>
Public Class ServiceHost(Of T)
    Inherits ServiceHost

    Public Sub New()

        MyBase.New(GetType(T))

    End Sub

    Public Sub New(ByVal ParamArray BaseAddresses() As String)

        MyBase.New(GetType(T), Convert(BaseAddresses))

    End Sub

    Public Sub New(ByVal ParamArray BaseAddresses() As Uri)

        MyBase.New(GetType(T), BaseAddresses)

    End Sub

    Public Shared Function Convert(BaseAddresses() As String) As Uri()

        ' Each string becomes the Uri at the same index; a malformed address throws
        ' UriFormatException before the host is built.
        Return Array.ConvertAll(BaseAddresses, Function(address As String) New Uri(address))

    End Function

End Class

Imports System.Threading

''' <summary>
''' This class serves as a reentrancy Table per Key and it incapsulates the functionality of ReentrancyMonitor class.
''' </summary>
''' <typeparam name="T"></typeparam>
''' <remarks>
''' It is used to controll reentraicy for a given action in a given method in a given class by disssalowing reentrance
''' while there is an active block in the monitor for the same key. It is advisable to use one instance per usage of lock.
''' Its core purpuse is to provide a sort of running chain of events while guarantying non reentrance,
''' it is very easy to get to stack overflow if user is not carefull.
''' </remarks>
Public Class ReentrancyManager(Of T)
    Inherits ReentrancyMonitor

#Region "class level variables"

    ''' <summary>
    ''' Represents a reentrancy table for a collection of types and objects
    ''' </summary>
    ''' <remarks></remarks>
    Dim m_Monitors As New Dictionary(Of T, ReentrancyMonitor)

#End Region

#Region "Properties"

    ''' <summary>
    ''' Read only property that provides access to the current state of thos reentrancy monitor if it is startes/locked or free
    ''' </summary>
    ''' <param name="Key">The key of the monitor in the collection</param>
    ''' <value>Boolean Value showing if the monitor for the specifif object identified with the Key is started or locked</value>
    ''' <returns></returns>
    ''' <remarks>
    ''' This method reads the value not checks for it and will return the same value at whatever time is called between monitor
    ''' blocks.
    ''' </remarks>
    Public ReadOnly Property IsBlocked(Key As T) As Boolean
        Get
            ' While the inherited monitor is blocked, every key reports blocked.
            If MyBase.IsBlocked Then
                Return True
            End If

            ' Even this read adds a monitor for a key not seen before.
            Return getMonitor(Key).IsBlocked
        End Get
    End Property

    ''' <summary>
    ''' Whether the monitor for Key is blocked, as IsBlocked(Key) reads it.
    ''' </summary>
    Default Public ReadOnly Property Item(Key As T) As Boolean
        Get
            Return IsBlocked(Key)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Checks for reentrancy for the given key.
    ''' </summary>
    ''' <param name="Key"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function CheckReentrancy(Key As T) As Boolean
        ' If the base monitor is blocked
        If MyBase.IsBlocked Then
            'Then this monitor is blocked
            Return False
        End If
        'we check if monitor is in state to accept requests
        Return getMonitor(Key).CheckReentry()

    End Function

    ''' <summary>
    ''' Exits only the key's own monitor, never the inherited one.
    ''' </summary>
    Sub ExitBlock(Key As T)
        'we exit block if there is one active for this monitor, if there is no active mlock for this monitor or key
        'no action is preformed
        getMonitor(Key).ExitBlock()
    End Sub

    ''' <summary>
    ''' Returns the monitor for the given key, adding a new one to the collection if none exists yet.
    ''' </summary>
    ''' <param name="Key"></param>
    ''' <remarks>
    ''' Do not consider "if a monitor for a new key is added then a blocking at exit should be set" this functionality is left out, 
    ''' since there is no way to predict it history of useges.
    ''' </remarks>
    Private Function getMonitor(Key As T) As ReentrancyMonitor
        Dim _monitor As ReentrancyMonitor
        ' Monitors are never removed, so the table grows with each distinct key. The
        ' Dictionary is not synchronized, and a Nothing key throws.
        If Not m_Monitors.ContainsKey(Key) Then
            _monitor = New ReentrancyMonitor()
            m_Monitors.Add(Key, _monitor)
        Else
            _monitor = m_Monitors(Key)
        End If
        Return _monitor
    End Function

End Class

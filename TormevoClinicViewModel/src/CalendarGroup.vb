' Describes a calendar group by ID, name, description and group type. Two groups count as equal
' when their ID and GroupType match, whatever their names or descriptions, and the class is also
' an EqualityComparer of its own type. Clone copies all four values into a new instance.
Option Strict On
Option Explicit On

Imports System.Collections.Generic

Public Class CalendarGroup
    Inherits EqualityComparer(Of CalendarGroup)
    Implements ICloneable

    ''' <summary>
    ''' -1 marks a group that has not been given an ID.
    ''' </summary>
    Private m_ID As Integer = -1

    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property

    Private m_Name As String = "Undefined CalendarGroup"

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    Private m_Description As String = "Undefined CalendarGroup Description"

    Public Property Description() As String
        Get
            Return m_Description
        End Get
        Set(ByVal value As String)
            m_Description = value
        End Set
    End Property

    Private Property m_GroupType() As CalendarGroupType = CalendarGroupType.Undefined

    Public Property GroupType() As CalendarGroupType
        Get
            Return m_GroupType
        End Get
        Set(ByVal value As CalendarGroupType)
            m_GroupType = value
        End Set
    End Property

    Overloads Shared Operator =(ByVal x As CalendarGroup, ByVal y As CalendarGroup) As Boolean
        ' Name and Description play no part in equality.
        Return x.ID = y.ID AndAlso x.GroupType = y.GroupType
    End Operator

    Overloads Shared Operator <>(ByVal x As CalendarGroup, ByVal y As CalendarGroup) As Boolean
        Return x.ID <> y.ID OrElse x.GroupType <> y.GroupType
    End Operator

    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        If TypeOf obj Is CalendarGroup Then
            Return Me.ID = CType(obj, CalendarGroup).ID And Me.GroupType = CType(obj, CalendarGroup).GroupType
        End If
        ' For anything that is not a CalendarGroup, the base Object comparison decides.
        Return MyBase.Equals(obj)
    End Function

    Public Overloads Overrides Function Equals(x As CalendarGroup, y As CalendarGroup) As Boolean
        Return x = y
    End Function

    Public Overloads Overrides Function GetHashCode(ByVal obj As CalendarGroup) As Integer
        ' Combines ID and GroupType with a bitwise And, so groups that compare equal always get
        ' the same hash.
        Return obj.ID And obj.GroupType
    End Function

    Public Function Clone() As Object Implements ICloneable.Clone
        Return New CalendarGroup() With {.ID = Me.ID, .Description = Me.Description, .Name = Me.Name, .GroupType = Me.GroupType}
    End Function
End Class

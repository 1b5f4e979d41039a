' Describes a schedulable calendar resource. Its identity is the pair of ID and ResourceType: both
' operators and both Equals overloads compare only those two fields. Two resources with the same
' ID and type but different names are therefore equal. Because the class derives from
' EqualityComparer, an instance can also serve as the comparer for collections of resources. Clone
' copies every field, including the two auto-properties at the end.
Imports System
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports Tormevo.Framework.Model.MetaData
Imports Tormevo.Framework.Model
Imports Tormevo.Data.Services
Imports Tormevo.Framework.ServiceModel
Imports Tormevo.Framework.Service.Client
Imports Tormevo.Model


Public Class CalendarResource
    Inherits EqualityComparer(Of CalendarResource)
    Implements ICloneable
    ''' <summary>
    ''' The numeric IDs start at -1, and the name and description start as placeholder text, so an
    ''' unfilled resource is recognisable.
    ''' </summary>
    Private m_ID As Integer = -1
    Private m_Name As String = "Undefined ResourceDay Name"
    Private m_Description As String = "Undefined ResourceDay Description"
    Private m_ResourceType As CalendarResourceType = CalendarResourceType.Undefined
    Private m_AddToNodeList As Boolean = True
    Public Property ID As Integer
        Get
            Return m_ID
        End Get
        Set(value As Integer)
            m_ID = value
        End Set
    End Property
    Public Property Name As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
        End Set
    End Property
    Public Property Description As String
        Get
            Return m_Description
        End Get
        Set(value As String)
            m_Description = value
        End Set
    End Property

    Public Property AddToNodeList As Boolean
        Get
            Return m_AddToNodeList
        End Get
        Set(value As Boolean)
            m_AddToNodeList = value
        End Set
    End Property

    Public Property ResourceType As CalendarResourceType
        Get
            Return m_ResourceType
        End Get
        Set(value As CalendarResourceType)
            m_ResourceType = value
        End Set
    End Property

    ''' <summary>
    ''' When either side is Nothing, the result is a reference check: two Nothings are equal, and
    ''' Nothing against an instance is not. And does not short-circuit, so both field comparisons
    ''' always run.
    ''' </summary>
    Public Overloads Shared Operator =(ByVal x As CalendarResource, ByVal y As CalendarResource) As Boolean
        If x Is Nothing OrElse y Is Nothing Then Return x Is y
        Return x.ID = y.ID And x.ResourceType = y.ResourceType
    End Operator


    Public Overloads Shared Operator <>(ByVal x As CalendarResource, ByVal y As CalendarResource) As Boolean
        If x Is Nothing OrElse y Is Nothing Then Return x IsNot y
        Return Not (x.ID = y.ID And x.ResourceType = y.ResourceType)
    End Operator

    ''' <summary>
    ''' Used when the class acts as a comparer. Unlike the operators, it reads both arguments
    ''' without checking either for Nothing.
    ''' </summary>
    Public Overloads Overrides Function Equals(ByVal x As CalendarResource,
                         ByVal y As CalendarResource) As Boolean

        Return x.ID = y.ID And x.ResourceType = y.ResourceType

    End Function

    ''' <summary>
    ''' An argument that is not a CalendarResource, including Nothing, falls back to the base
    ''' Equals.
    ''' </summary>
    Public Overloads Overrides Function Equals(obj As Object) As Boolean
        If TypeOf obj Is CalendarResource Then
            Return Me.ID = DirectCast(obj, CalendarResource).ID And Me.ResourceType = DirectCast(obj, CalendarResource).ResourceType
        Else
            Return MyBase.Equals(obj)
        End If
    End Function

    ''' <summary>
    ''' The hash is the bitwise And of the ID and the type's underlying value. For example, ID 6
    ''' (binary 110) with a type value of 3 (011) gives 2. Equal resources always share a hash,
    ''' which keeps it consistent with Equals.
    ''' </summary>
    Public Overloads Overrides Function GetHashCode(ByVal obj As CalendarResource) As Integer
        Return obj.ID And obj.ResourceType
    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim c As New CalendarResource
        c.ID = ID
        c.Description = Description
        c.Name = Name
        c.AddToNodeList = AddToNodeList
        c.ResourceType = ResourceType
        c.CalendarDayAssetID = CalendarDayAssetID
        c.EventResourceID = EventResourceID
        Return c
    End Function

    ''' <summary>
    ''' These two IDs are copied by Clone but play no part in equality or hashing.
    ''' </summary>
    Property CalendarDayAssetID As Integer = -1
    Property EventResourceID As Integer = -1

End Class

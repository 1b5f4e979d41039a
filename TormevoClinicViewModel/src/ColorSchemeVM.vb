' Wraps a ctColorScheme model so its fields can be bound. Each setter writes through to the model
' and raises a change notification for that property. LoadSchemes wraps every model returned by
' ctColorScheme.GetAll. Two wrappers count as equal when both ID and SchemeName match, while the
' comparer's hash uses ID alone.
Imports Tormevo.Model

Public Class ColorSchemeVM
    Inherits NotifyPropertyChangedBase
    Implements IEqualityComparer(Of ColorSchemeVM)
    Private _ColorSchemeModel As ctColorScheme

#Region "Constructors"
    Sub New()
        _ColorSchemeModel = New ctColorScheme
    End Sub

    ''' <summary>
    ''' The wrapper reads and writes through the passed model rather than holding separate values.
    ''' </summary>
    Sub New(ByRef Model As ctColorScheme)
        _ColorSchemeModel = Model
        RaisePropertyChanged()
    End Sub
#End Region

#Region "Properties"


    ''' <summary>
    ''' ID
    ''' </summary>
    Public Property ID() As Int32
        Get
            Return _ColorSchemeModel.ID
        End Get
        Set(ByVal value As Int32)
            _ColorSchemeModel.ID = value
            RaisePropertyChanged("ID")
        End Set
    End Property
    ''' <summary>
    ''' Name of the scheme
    ''' </summary>
    Public Property SchemeName() As String
        Get
            Return _ColorSchemeModel.SchemeName
        End Get
        Set(ByVal value As String)
            _ColorSchemeModel.SchemeName = value
            RaisePropertyChanged("SchemeName")
        End Set
    End Property
    ''' <summary>
    ''' Free text
    ''' </summary>
    Public Property Description() As String
        Get
            Return _ColorSchemeModel.Description
        End Get
        Set(ByVal value As String)
            _ColorSchemeModel.Description = value
            RaisePropertyChanged("Description")
        End Set
    End Property

    ''' <summary>
    ''' DisplayOrder
    ''' </summary>
    Public Property DisplayOrder() As Int32
        Get
            Return _ColorSchemeModel.DisplayOrder
        End Get
        Set(ByVal value As Int32)
            _ColorSchemeModel.DisplayOrder = value
            RaisePropertyChanged("DisplayOrder")
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Load All Color Schemes View Models
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function LoadSchemes() As IList(Of ColorSchemeVM)
        ' Keeps the order of GetAll and gives one wrapper per model. An empty result gives an
        ' empty list.
        Dim ModelList As IList(Of ctColorScheme) = ctColorScheme.GetAll()
        Dim VMList As IList(Of ColorSchemeVM) = New List(Of ColorSchemeVM)
        For Each item As ctColorScheme In ModelList
            VMList.Add(New ColorSchemeVM(item))
        Next
        Return VMList
    End Function

#End Region

#Region "IEqualityComparer Implementation"

    ''' <summary>
    ''' Calls the override on x, so x must not be Nothing.
    ''' </summary>
    Public Overloads Function Equals(x As ColorSchemeVM, y As ColorSchemeVM) As Boolean Implements IEqualityComparer(Of ColorSchemeVM).Equals
        Return x.Equals(y)
    End Function

    ''' <summary>
    ''' Nothing or any other type gives False. Both fields must match: ID 3 "Blue" against ID 3
    ''' "Green" gives False.
    ''' </summary>
    Public Overrides Function Equals(value As Object) As Boolean
        If TypeOf value Is ColorSchemeVM Then
            Dim comp As ColorSchemeVM = DirectCast(value, ColorSchemeVM)
            Return (Me.ID = comp.ID AndAlso Me.SchemeName = comp.SchemeName)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Objects that are equal always share an ID, so hashing on ID alone keeps equal items in the
    ''' same bucket.
    ''' </summary>
    Public Overloads Function GetHashCode(obj As ColorSchemeVM) As Int32 Implements IEqualityComparer(Of ColorSchemeVM).GetHashCode
        Return obj.ID
    End Function

#End Region


End Class

' Wraps a model navigation page so a UI can bind to its View and ViewModel names with change
' notifications, and creates the view model that the ViewModel name points to.
Imports Tormevo.Model

Namespace ReferanceItems
Public Class NavPage
    Inherits ReferanceItemBase(Of Model.NavPage)
    Public Sub New(ByVal navPage As Model.NavPage)
        MyBase.New(navPage)
    End Sub

    Public Property View As String
        Get
            Return ReferanceItem.View
        End Get
        Set(ByVal value As String)
            ReferanceItem.View = value
            RaisePropertyChanged("View")
        End Set
    End Property


    Public Property ViewModel As String
        Get
            Return ReferanceItem.ViewModel
        End Get
        Set(ByVal value As String)
            ReferanceItem.ViewModel = value
            RaisePropertyChanged("ViewModel")
        End Set
    End Property

    ''' <summary>
    ''' Resolves the type as "&lt;executing assembly name&gt;.&lt;ViewModel&gt;", so assembly A with
    ''' ViewModel B gives A.B. The type must be in this assembly, derive from ViewModelBase and have
    ''' a parameterless constructor, or the creation or the cast fails.
    ''' </summary>
    Public Function NewViewModel() As ViewModelBase
        Dim AssemblyName As String = Reflection.Assembly.GetExecutingAssembly().GetName().Name
        Dim t As Type = Type.GetType(AssemblyName & "." & ViewModel)
        Return CType(Activator.CreateInstance(t), ViewModelBase)
    End Function

End Class
End Namespace

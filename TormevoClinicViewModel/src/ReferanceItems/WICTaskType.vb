' Wraps a model WIC task type and exposes its description, default priority and navigation page id
' read-only. It holds a NavPage wrapper that InitializeNavigationProperties builds from the model.
' Both GetNavigatonViewModel overloads create the view model named by that page, and one of them
' also hands it a task.
Imports Tormevo.Model

Namespace ReferanceItems
Public Class WICTaskType
    Inherits ReferanceItemBase(Of Model.WICTaskType)

    Private m_NavPage As NavPage
    Public Sub New(ByVal _WICTaskType As Model.WICTaskType)
        MyBase.New(_WICTaskType)

    End Sub

    Public ReadOnly Property Description As String
        Get
            Return ReferanceItem.Description
        End Get
    End Property

    Public ReadOnly Property DefaultPriority As Integer
        Get
            Return ReferanceItem.DefaultPriority
        End Get
    End Property

    Public ReadOnly Property NavPageID As Nullable(Of Integer)
        Get
            Return ReferanceItem.NavPageID
        End Get
    End Property

    Public Property NavPage() As NavPage
        Get
            Return m_NavPage
        End Get
        Set(ByVal value As NavPage)
            m_NavPage = value
            RaisePropertyChanged("NavPage")
        End Set
    End Property

    ''' <summary>
    ''' Runs the base step first and then wraps the model's NavPage. Both GetNavigatonViewModel
    ''' overloads read NavPage and need this to have run.
    ''' </summary>
    Public Overrides Sub InitializeNavigationProperties()
        MyBase.InitializeNavigationProperties()
        Me.NavPage = New NavPage(ReferanceItem.NavPage)
    End Sub

    ''' <summary>
    ''' Builds the view model the same way NavPage.NewViewModel does, then assigns the task through
    ''' ITaskNavigationTarget. A view model that doesn't implement that interface makes DirectCast
    ''' throw.
    ''' </summary>
    Public Function GetNavigatonViewModel(ByVal Task As WICTask) As ViewModelBase
        Dim AssemblyName As String = Reflection.Assembly.GetExecutingAssembly().GetName().Name
        Dim t As Type = Type.GetType(AssemblyName & "." & NavPage.ViewModel)
        Dim viewModel As ViewModelBase = CType(Activator.CreateInstance(t), ViewModelBase)
        DirectCast(viewModel, ITaskNavigationTarget).Task = Task
        Return viewModel
    End Function

    Public Function GetNavigatonViewModel() As ViewModelBase
        Return NavPage.NewViewModel()
    End Function

End Class
End Namespace

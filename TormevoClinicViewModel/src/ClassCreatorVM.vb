' Provides view-model classes for a nutrition-education class grid. ProgramHeaders stands for one
' topic column header. It pushes "select all" and the chosen method down into the shared
' participation's individual items and into the matching contact detail rows.
' IndividualColumnHeaders labels a person column, and NEClassFamilyMemberVM and Person wrap member
' and user name data. Each ProgramHeaders keeps the participation and topic objects given to its
' constructor, so its writes to their items are seen by every other holder of those objects.
Imports Tormevo.Framework.Services
Imports Tormevo.Model

Public Class ProgramHeaders
    Inherits ViewModelBase
    ''' <summary>
    ''' Shared, so one handler receives changes from every ProgramHeaders instance and must tell
    ''' them apart by the ProgramID argument.
    ''' </summary>
    Public Shared Event HeaderCellItemChanged(ProgramID As Integer, SelectedMethod As NutritionEducationTopicMethod)

    Private m_Name As String
    Public ReadOnly Property Name As String
        Get
            Return m_Name
        End Get
    End Property
    Private m_ID As Integer
    Public ReadOnly Property ProgramID As Integer
        Get
            Return m_ID
        End Get
    End Property

    ''' <summary>
    ''' The constructor replaces this empty list with the topic's method collection, so Methods
    ''' returns whatever the topic holds, including Nothing.
    ''' </summary>
    Private m_Methods As IList(Of NutritionEducationTopicMethod) = New List(Of NutritionEducationTopicMethod)()
    Public ReadOnly Property Methods As IList(Of NutritionEducationTopicMethod)
        Get
            Return m_Methods
        End Get
    End Property
    Private m_NutritionEducationClassParticipation As NutritionPartcipation
    Public Property NutritionEducationClassParticipation As NutritionPartcipation
        Get
            Return m_NutritionEducationClassParticipation
        End Get
        Set(value As NutritionPartcipation)
            m_NutritionEducationClassParticipation = value
        End Set
    End Property

    Private m_NutritionEducationTopic As NutritionEducationTopicVM
    Public Property NutritionEducationTopic As NutritionEducationTopicVM
        Get
            Return m_NutritionEducationTopic
        End Get
        Set(value As NutritionEducationTopicVM)
            m_NutritionEducationTopic = value
        End Set
    End Property

    Private m_IndividualClassItem As IndividualClassItem
    Public Property IndividualClassItem() As IndividualClassItem
        Get
            Return m_IndividualClassItem
        End Get
        Set(value As IndividualClassItem)
            m_IndividualClassItem = value
        End Set
    End Property

    ''' <summary>
    ''' When True, setting IsSelectedAll only stores the value and raises the change notification,
    ''' leaving every item's IsSelected untouched.
    ''' </summary>
    Private m_SkipCheckAll As Boolean = False
    Public Property SkipCheckAll As Boolean
        Get
            Return m_SkipCheckAll
        End Get
        Set(value As Boolean)
            m_SkipCheckAll = value
        End Set
    End Property

    Private m_IsSelectedAll As Boolean
    Public Property IsSelectedAll As Boolean
        Get
            Return m_IsSelectedAll
        End Get
        Set(value As Boolean)
            ' The new value is stored before propagating, so the IsSelectedAll reads below see it;
            ' the participation must be set whenever SkipCheckAll is False.
            m_IsSelectedAll = value
            If Not SkipCheckAll Then
                If IsSelectedAll Then
                    For Each item In m_NutritionEducationClassParticipation.IndividualClassItem
                        If item.ProgramID = ProgramID Then
                            ' Only enabled items for this program follow the header, and disabled
                            ' items keep their current selection in both branches.
                            If item.IsIndividualEnable Then
                                item.IsSelected = True
                            End If
                        End If
                    Next
                Else
                    For Each item In m_NutritionEducationClassParticipation.IndividualClassItem
                        If item.ProgramID = ProgramID Then
                            If item.IsIndividualEnable Then
                                item.IsSelected = False
                            End If
                        End If

                    Next
                End If
            End If
            RaisePropertyChanged("IsSelectedAll")

        End Set
    End Property

    Private m_SelectedMethod As NutritionEducationTopicMethod
    Public Property SelectedMethod As NutritionEducationTopicMethod
        Get
            Return m_SelectedMethod
        End Get
        Set(value As NutritionEducationTopicMethod)
            m_SelectedMethod = value
            ' Assigning Nothing skips propagation, but the shared event and notification still
            ' fire with Nothing as the method.
            If m_SelectedMethod IsNot Nothing Then
                LoadEachCellItem()
            End If
            RaiseEvent HeaderCellItemChanged(ProgramID, m_SelectedMethod)
            RaisePropertyChanged("SelectedMethod")
        End Set
    End Property

    Public Sub New(Topic As NutritionEducationTopic, ByRef nutritionEducationClassParticipation As NutritionPartcipation, ByRef NutritionEducationTopicVM As NutritionEducationTopicVM)
        m_ID = Topic.ID
        m_Name = Topic.Subject
        m_NutritionEducationClassParticipation = nutritionEducationClassParticipation
        m_NutritionEducationTopic = NutritionEducationTopicVM
        m_Methods = Topic.NutritionEducationTopicMethods
    End Sub

    ''' <summary>
    ''' Sets the backing field directly, so no items are changed and no change notification is
    ''' raised.
    ''' </summary>
    Private Sub OnselectAll(param As Boolean)
        m_IsSelectedAll = param
    End Sub

    ''' <summary>
    ''' Requires NutritionEducationTopic and its NutritionEducationContactV to be non-null, and is
    ''' called only with a non-null m_SelectedMethod.
    ''' </summary>
    Private Sub LoadEachCellItem()
        If (NutritionEducationTopic.NutritionEducationContactV.NutritionEducationContactList IsNot Nothing AndAlso NutritionEducationTopic.NutritionEducationContactV.NutritionEducationContactList.Count > 0) Then
            For Each itemrow As NutritionEducationContactWrapperVM In NutritionEducationTopic.NutritionEducationContactV.NutritionEducationContactList
                ' SingleOrDefault throws if a row holds more than one detail for this program and
                ' returns Nothing when it holds none.
                Dim detailitem As NutritionEducationContactDetailVM = itemrow.NutritionEdicationDetailVMs.Where(Function(_item As NutritionEducationContactDetailVM) _item.ProgramID = ProgramID).SingleOrDefault()
                If detailitem IsNot Nothing Then
                    detailitem.NutritionEducationTopicMethodID = m_SelectedMethod.ID
                Else
                    For Each item In m_NutritionEducationClassParticipation.IndividualClassItem
                        If item.ProgramID = ProgramID Then
                            item.SelectedMethodID = m_SelectedMethod.ID
                            item.SelectedMethod = m_SelectedMethod
                        End If

                    Next

                End If
            Next
        Else
            ' With no contact rows, whether the list is Nothing or empty, the method goes straight
            ' onto every participation item of this program.
            For Each item In m_NutritionEducationClassParticipation.IndividualClassItem
                If item.ProgramID = ProgramID Then
                    item.SelectedMethodID = m_SelectedMethod.ID
                    item.SelectedMethod = m_SelectedMethod
                End If

            Next
        End If

    End Sub
End Class
''' <summary>
''' Name and ID are set only by the constructor and have no setters.
''' </summary>
Public Class IndividualColumnHeaders
    Inherits ViewModelBase

    Private m_Name As String
    Private m_ID As Integer

    Public Sub New(IndividualID As Integer, FullName As String)
        m_Name = FullName
        m_ID = IndividualID
    End Sub
    Public ReadOnly Property IndividualID As Integer
        Get
            Return m_ID
        End Get
    End Property
    Public ReadOnly Property Name As String
        Get
            Return m_Name
        End Get
    End Property

End Class
Public Class NEClassFamilyMemberVM
    Inherits ViewModelBase

    Private m_IndividualID As Integer
    Private m_FirstName As String
    Private m_LastName As String
    Private m_FullName As String
    Public Property IndividualID As Integer
        Get
            Return m_IndividualID
        End Get
        Set(value As Integer)
            m_IndividualID = value
        End Set
    End Property
    Public Property FullName As String
        Get
            Return m_FullName
        End Get
        Set(value As String)
            m_FullName = value
        End Set
    End Property
    Public Property FirstName As String
        Get
            Return m_FirstName
        End Get
        Set(value As String)
            m_FirstName = value
        End Set
    End Property
    Public Property LastName As String
        Get
            Return m_LastName
        End Get
        Set(value As String)
            m_LastName = value
        End Set
    End Property
    Public Sub New()

        ' Runs before any property is assigned, so FullName starts as " ", since VB treats Nothing
        ' as an empty string here. It is not recomputed when FirstName or LastName are set later.
        FullName = FirstName + " " + LastName
    End Sub
End Class

Public Class Person
    Inherits ViewModelBase
    Private m_person As Model.Person
    ''' <summary>
    ''' AppUser must not be Nothing; its Person may be, which FullName and ShortName handle but
    ''' PersonID, FirstName and LastName do not.
    ''' </summary>
    Sub New(AppUser As Model.AppUser)
        m_person = AppUser.Person
        Me.ID = AppUser.ID
    End Sub

    Public ReadOnly Property FullName() As String
        Get
            Dim name As String = String.Empty
            If m_person IsNot Nothing Then
                With m_person
                    ' Order is last, first, middle with single spaces; Last "L", First "F" and
                    ' Middle Nothing give "L F " with a trailing space.
                    name = .LastName + " " + .FirstName + " " + .MiddleName
                End With
            End If
            Return name
        End Get
    End Property
    Public ReadOnly Property ShortName() As String
        Get
            Dim name As String = String.Empty
            If m_person IsNot Nothing Then
                With m_person
                    ' First then last, e.g. First "F", Last "L" gives "F L"; it returns an empty
                    ' string when there is no person.
                    name = .FirstName + " " + .LastName
                End With
            End If
            Return name
        End Get
    End Property
    ''' <summary>
    ''' Reads and writes the wrapped model's ID directly and raises no change notification.
    ''' </summary>
    Public Property PersonID As Integer
        Get
            Return m_person.ID
        End Get
        Set(value As Integer)
            m_person.ID = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the AppUser's ID from the constructor, which is separate from PersonID on the wrapped
    ''' person.
    ''' </summary>
    Public Property ID() As Integer
    Public Property FirstName() As String
        Get
            Return m_person.FirstName
        End Get
        Set(value As String)
            m_person.FirstName = value
            ' Only FirstName is announced, so bindings to FullName or ShortName are not told that
            ' their value changed.
            RaisePropertyChanged("FirstName")
        End Set
    End Property
    Public Property LastName As String
        Get
            Return m_person.LastName
        End Get
        Set(value As String)
            m_person.LastName = value
            ' Writes through to the shared model person, so the new last name also shows in
            ' FullName and ShortName the next time they are read.
            RaisePropertyChanged("LastName")
        End Set
    End Property

End Class

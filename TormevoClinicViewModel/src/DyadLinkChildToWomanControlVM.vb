' Lets a user link a child to a woman's pregnancy outcome, or remove that link, inside a popup
' with save and cancel results. On construction the candidate women are gathered from the child's
' family and from the delivery-date search on the child's birth date, and each woman is wrapped
' with only the outcomes matching that date. If the child's outcome already has a pregnancy, its
' woman and outcome are preselected and remembered as the current link. Link and UnLink call the
' child model and then refresh HasMother and LinkedWomanName.
Imports System.Windows.Input

''' <summary>
''' Selection flows one way: choosing a woman replaces PregnancyOutcomes with her filtered outcomes,
''' and Link acts on whichever outcome is then selected.
''' </summary>
Public Class DyadLinkChildToWomanControlVM
    Inherits ViewModelBase

#Region "member vairables"
    ''' <summary>
    ''' The child this instance links or unlinks.
    ''' </summary>
    Private m_Child As Model.Child
    Private m_OldPregnancyOutcome As Model.PregnancyOutcome
    Private m_PregnancyOutcomes As List(Of PregnancyOutcomeDetailVM)
    Private m_WomanList As List(Of SearchWomanDetialsVM)
    Private m_SelectedWoman As SearchWomanDetialsVM
    Private m_SelectedOutcome As PregnancyOutcomeDetailVM
    ''' <summary>
    ''' Outcome treated as the current link; it changes on Link, stays as it is after UnLink, and
    ''' drives HasMother and LinkedWomanName.
    ''' </summary>
    Private m_LinkedOutcome As PregnancyOutcomeDetailVM
    Private m_ShowPopup As Boolean
    Private m_IsPopupClose As Boolean
    Private m_IsPopupResultValid As Boolean
#End Region

#Region "Constructor"
    ''' <summary>
    ''' constructor for the DyadLinkChildToWomanVM
    ''' </summary>
    Public Sub New(ByVal ForChild As Model.Child)
        m_Child = ForChild
        Initialize()
    End Sub
#End Region

#Region "Properties"
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Public ReadOnly Property LinkedWomanName As String
        Get
            ' The name is returned only while the tracked outcome still has a child, so once the
            ' model clears that outcome's Child the display falls back to None.
            If m_LinkedOutcome IsNot Nothing Then
                If m_LinkedOutcome.PregnancyOutcome.Child IsNot Nothing Then
                    Return m_LinkedOutcome.PregnancyOutcome.Pregnancy.Woman.FullName
                Else
                    Return "None"
                End If
            Else
                Return "None"
            End If
        End Get
    End Property
    Public Property PregnancyOutcomes() As List(Of PregnancyOutcomeDetailVM)
        Get
            Return m_PregnancyOutcomes
        End Get
        Set(ByVal value As List(Of PregnancyOutcomeDetailVM))
            m_PregnancyOutcomes = value
            RaisePropertyChanged("PregnancyOutcomes")
        End Set
    End Property
    Public Property SelectedOutcome() As PregnancyOutcomeDetailVM
        Get
            Return m_SelectedOutcome
        End Get
        Set(ByVal value As PregnancyOutcomeDetailVM)
            ' Unlike the other settable properties, this raises no PropertyChanged.
            m_SelectedOutcome = value
        End Set
    End Property
    Public ReadOnly Property WomanList As IList(Of SearchWomanDetialsVM)
        Get
            Return m_WomanList
        End Get
    End Property
    Public Property SelectedWoman() As SearchWomanDetialsVM
        Get
            Return m_SelectedWoman
        End Get
        Set(ByVal value As SearchWomanDetialsVM)
            m_SelectedWoman = value
            ' Clearing the woman also clears the outcome list; otherwise the list shown is the
            ' woman's own list object, not a copy.
            If value Is Nothing Then
                Me.PregnancyOutcomes = Nothing
            Else
                Me.PregnancyOutcomes = value.PregnancyOutcomes
            End If
            RaisePropertyChanged("PregnancyOutcomes")
        End Set
    End Property
    Public Property IsPopupClose() As Boolean
        Get
            Return m_IsPopupClose
        End Get
        Set(ByVal value As Boolean)
            m_IsPopupClose = value
            RaisePropertyChanged("IsPopupClose")
        End Set
    End Property
    Public Property IsPopupResultValid() As Boolean
        Get
            Return m_IsPopupResultValid
        End Get
        Set(ByVal value As Boolean)
            m_IsPopupResultValid = value
            RaisePropertyChanged("IsPopupResultValid")
        End Set
    End Property
    Public ReadOnly Property ChildName As String
        Get
            Return m_Child.FullName
        End Get
    End Property
    Public ReadOnly Property DateOfBirth As Date
        Get
            Return m_Child.DateOfBirth
        End Get
    End Property
    ''' <summary>
    ''' determine if the woman has a child linked yet 
    ''' </summary>
    Public ReadOnly Property HasMother As Boolean
        Get
            If m_LinkedOutcome IsNot Nothing Then
                ' The check reads the tracked outcome's Child, not m_Child, so it follows whatever
                ' the model now records for that outcome.
                Return Not m_LinkedOutcome.PregnancyOutcome.Child Is Nothing
            Else
                Return False
            End If
        End Get
    End Property
#End Region

#Region "Initialize"
    Private Sub Initialize()
        ' refresh list
        m_WomanList = GetWomanList()

        ' Only a child whose outcome already has a pregnancy is preselected; otherwise nothing is
        ' selected and HasMother starts False.
        If m_Child.PregnancyOutcome.Pregnancy IsNot Nothing Then
            Dim linkedWoman As SearchWomanDetialsVM = (From _Item As SearchWomanDetialsVM In m_WomanList Where _Item.Woman.ID = m_Child.PregnancyOutcome.Pregnancy.Woman.ID).FirstOrDefault
            ' When the mother is not among the candidates she is added with a wrapper holding only
            ' this child's outcome, so the preselection below can still find it.
            If linkedWoman Is Nothing Then
                linkedWoman = New SearchWomanDetialsVM(m_Child.PregnancyOutcome.Pregnancy.Woman, m_Child.DateOfBirth, m_Child.PregnancyOutcome)
                m_WomanList.Add(linkedWoman)
            End If
            ' Going through the SelectedWoman setter fills m_PregnancyOutcomes, which the query on
            ' the next line reads; setting the field directly would leave it Nothing here.
            Me.SelectedWoman = linkedWoman
            ' Matched by ID; if the woman's date-filtered outcomes do not include the child's
            ' outcome, nothing is selected and no link is recorded.
            Me.m_SelectedOutcome = (From _Item As PregnancyOutcomeDetailVM In m_PregnancyOutcomes Where _Item.PregnancyOutcome.ID = m_Child.PregnancyOutcome.ID).FirstOrDefault
            m_LinkedOutcome = m_SelectedOutcome
            If Not m_LinkedOutcome Is Nothing Then
                m_OldPregnancyOutcome = m_SelectedOutcome.PregnancyOutcome
            End If
        End If
    End Sub
#End Region
#Region "Woman List"
    ''' <summary>
    '''     Retrives woman that has not been linked to a child yet
    ''' </summary>
    Private Function GetWomanList() As List(Of SearchWomanDetialsVM)
        'Temp list
        Dim addedWomen As New List(Of Model.Woman)
        ' Family women come first, and women from the delivery-date search are appended after
        ' them, skipping any whose ID is already present; for example, family women with IDs 5 and
        ' 7 and search results 7 and 9 give the order 5, 7, 9.
        If m_Child IsNot Nothing Then
            ' By rule, first mom in family list
            For Each w As Model.Individual In m_Child.Family.AllIndividuals
                Dim ind As Model.Individual = w
                If w.IsWoman Then
                    addedWomen.Add(CType(w, Model.Woman))
                End If
            Next

            'Get all woman with unlinked pregnancy outcomes based on the delivery date
            Dim allWomenWithPregnancyOutcomesBasedOnDeliveryDate As List(Of Model.Woman) _
                = Model.Woman.GetAllWomanWithPregnancyOutcomesOnDeliveryDateWithNoChildren(m_Child.DateOfBirth)

            If allWomenWithPregnancyOutcomesBasedOnDeliveryDate.Count > 0 Then
                For Each foundWoman As Model.Woman In allWomenWithPregnancyOutcomesBasedOnDeliveryDate
                    Dim uniqueWomanID As Int32 = foundWoman.ID
                    If addedWomen.Exists(Function(Item) Item.ID = uniqueWomanID) = False Then
                        addedWomen.Add(foundWoman)
                    End If
                Next
            End If

        End If
        ' Each woman keeps her outcomes with no child from a delivery on this child's birth date,
        ' and those whose child was born on that date.
        Dim returnList As List(Of SearchWomanDetialsVM) = (From _Item As Model.Woman In addedWomen Select New SearchWomanDetialsVM(_Item, m_Child.DateOfBirth)).ToList
        RaisePropertyChanged("WomanList")
        Return returnList
    End Function
#End Region

#Region "Link/UnLink"
    Public ReadOnly Property LinkCommand() As ICommand
        Get
            ' Each read returns a new RelayCommand with no CanExecute check, so whether anything
            ' happens is decided inside Link and UnLink.
            Return New RelayCommand(AddressOf Link)
        End Get
    End Property
    Public ReadOnly Property UnlinkCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf UnLink)
        End Get
    End Property
    Private Sub UnLink(ByVal p As Object)
        ' With no tracked link this only re-raises the two notifications; m_LinkedOutcome is not
        ' cleared, so only a later Link replaces it.
        If m_LinkedOutcome IsNot Nothing Then
            m_Child.UnlinkPregnancyOutcome(m_LinkedOutcome.PregnancyOutcome)
        End If
        RaisePropertyChanged("HasMother")
        RaisePropertyChanged("LinkedWomanName")
    End Sub
    Private Sub Link(ByVal p As Object)
        ' Nothing happens, not even a notification, until an outcome is selected; the outcome is
        ' handed to the child model and then becomes the tracked link.
        If m_SelectedOutcome IsNot Nothing Then
            m_Child.LinkPregnancyOutcome(m_SelectedOutcome.PregnancyOutcome)
            m_LinkedOutcome = m_SelectedOutcome
            RaisePropertyChanged("HasMother")
            RaisePropertyChanged("LinkedWomanName")
        End If
    End Sub
#End Region

#Region "Child Pop-up"
    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property
    Private Sub OnSave(ByVal param As Object)
        ' The result flag is set before IsPopupClose, so it is already in place when that change
        ' is announced; ShowPopup is lowered last.
        Me.IsPopupResultValid = True
        Me.IsPopupClose = True
        Me.ShowPopup = False
    End Sub

    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnCancel(ByVal param As Object)
        ' Same order as save, but with the result marked invalid.
        Me.IsPopupResultValid = False
        Me.IsPopupClose = True
        Me.ShowPopup = False
    End Sub
#End Region

End Class

''' <summary>
''' Wraps one pregnancy outcome for display in the outcome list.
''' </summary>
Public Class PregnancyOutcomeDetailVM
    Private m_PregnancyOutcome As Model.PregnancyOutcome

    Public ReadOnly Property PregnancyOutcome As Model.PregnancyOutcome
        Get
            Return m_PregnancyOutcome
        End Get
    End Property

    Public ReadOnly Property Display() As String
        Get
            ' Joins result name, weight and length; for example 7 pounds 8 ounces and 1 foot 8
            ' inches give the result name followed by \ 7 lbs 8 oz \ 1 ft 8 in, with a trailing
            ' space.
            Dim s As String =
                m_PregnancyOutcome.PregnancyBirthResult.Name & " \ " &
                m_PregnancyOutcome.BirthWeight.Pounds.ToString & " lbs " &
                m_PregnancyOutcome.BirthWeight.Ounces.ToString & " oz \ " &
                m_PregnancyOutcome.BirthLength.Feet.ToString & " ft " &
                m_PregnancyOutcome.BirthLength.Inches.ToString & " in "
            Return s
        End Get
    End Property


    Public Sub New(PregnancyOutcome As Model.PregnancyOutcome)
        m_PregnancyOutcome = PregnancyOutcome
    End Sub
End Class

''' <summary>
''' Pairs a candidate woman with the outcomes relevant to one child's birth date, collected once at
''' construction.
''' </summary>
Public Class SearchWomanDetialsVM
    Inherits ViewModelBase

#Region "member variables"
    Private m_Woman As Model.Woman
    Private m_DateOfBirth As Date
    Private m_PregnancyOutcomes As List(Of PregnancyOutcomeDetailVM)
#End Region

#Region "constructor"
    ''' <summary>
    '''     Constructor.
    ''' </summary>
    Public Sub New(Woman As Model.Woman, ChildDateOfBirth As Date)
        m_Woman = Woman

        m_PregnancyOutcomes = New List(Of PregnancyOutcomeDetailVM)

        For Each matchPregnancy As Model.Pregnancy In m_Woman.Pregnancies
            For Each matchPO As Model.PregnancyOutcome In matchPregnancy.PregnancyOutcomes
                ' A childless outcome is kept when its pregnancy's delivery date falls on the same
                ' calendar day as the birth date, at any hour; an outcome with a child is kept
                ' only when that child's birth date equals it exactly, time included. An outcome
                ' with no child and no delivery date is dropped. If() evaluates only the chosen
                ' branch, so Child is never read when it is Nothing.
                If If(matchPO.Child Is Nothing, matchPregnancy.DeliveryDate.HasValue AndAlso matchPregnancy.DeliveryDate.Value.Date = ChildDateOfBirth.Date, matchPO.Child.DateOfBirth = ChildDateOfBirth) Then
                    m_PregnancyOutcomes.Add(New PregnancyOutcomeDetailVM(matchPO))
                End If
            Next
        Next
    End Sub

    Public Sub New(Woman As Model.Woman, ChildDateOfBirth As Date,
                   CurrentChildPregnancyOutcome As Model.PregnancyOutcome)
        ' Skips the date filter: the list holds just the given outcome, which is how Initialize
        ' adds a mother missing from the candidates.
        m_Woman = Woman
        m_PregnancyOutcomes = New List(Of PregnancyOutcomeDetailVM)
        m_PregnancyOutcomes.Add(New PregnancyOutcomeDetailVM(CurrentChildPregnancyOutcome))
    End Sub
#End Region

#Region "properties"
    Public Property Woman As Model.Woman
        Get
            Return m_Woman
        End Get
        Set(ByVal value As Model.Woman)
            m_Woman = value
        End Set
    End Property

    Public ReadOnly Property Display As String
        Get
            Return Me.Woman.FullName & " / " & Me.Woman.DateOfBirth.ToShortDateString()
        End Get
    End Property

    Public ReadOnly Property PregnancyOutcomes() As List(Of PregnancyOutcomeDetailVM)
        Get
            Return m_PregnancyOutcomes
        End Get
    End Property
#End Region

End Class

''' <summary>
''' Prism event type whose payload is a plain Object; it has no members of its own beyond the
''' parameterless constructor.
''' </summary>
Public Class UpdateInterConceptionAge
    Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of Object)

    ''' <summary>
    ''' publish to notify the System Alerts controls on other pages that alerts were updated on inter conception age
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

End Class

' Builds a popup list of care plan goals, keeping only goals that share a WIC category with a
' living member of the owning MaintainGoalsVM's family, and hands the checked ones back to that
' view model on save. The constructor does the filtering once. The save and cancel commands read
' each wrapper's IsChecked, close the popup by clearing ShowPopup, and raise SaveButtonPressed or
' CancelButtonPressed for the host. Cancelling with any goal checked asks for confirmation, and a
' Yes answer runs the save path instead. IndividualCarePlanGoalVM wraps one Individual with a
' display name that includes its WIC category.
Option Strict On
Imports Tormevo.Model
Imports System.Collections.ObjectModel
Imports System.Windows.Input

Public Class GoalsListVM
    Inherits ViewModelBase

    Private m_MainVM As MaintainGoalsVM
    Private m_Showpopup As Boolean
    ''' <summary>
    ''' Filled only by the constructor; Goals returns this same instance rather than a copy.
    ''' </summary>
    Private m_IndividualGoals As New List(Of CarePlanGoalVM)

    Public Event SaveButtonPressed()
    Public Event CancelButtonPressed()
    ''' <summary>
    ''' Goals
    ''' </summary>
    Public ReadOnly Property Goals As List(Of CarePlanGoalVM)
        Get
            Return m_IndividualGoals
        End Get
    End Property

    ''' <summary>
    ''' flag is reset once per goal and is set when any living individual's category equals any of
    ''' the goal's categories. Exit For leaves only the category loop, and nothing clears flag
    ''' afterwards, so one match is enough. Goals whose WicCategories is Nothing are never kept. For
    ''' example, a goal with categories {A, B} and members in categories C and B is kept because of
    ''' the second member. Kept goals stay in input order.
    ''' </summary>
    Public Sub New(ByRef _MainVM As MaintainGoalsVM, IndividualGoals As IList(Of Tormevo.Model.CarePlanGoal))
        m_MainVM = _MainVM
        Dim flag As Boolean
        Dim individualCategory As WicCategory

        For Each goal As CarePlanGoal In IndividualGoals

            flag = False
            For Each Individual As Individual In m_MainVM.Family.LivingIndividuals
                If Not goal.WicCategories Is Nothing Then
                    individualCategory = Individual.GetWICCategory
                    For Each wiccategory As WicCategory In goal.WicCategories
                        If wiccategory = individualCategory Then
                            flag = True
                            Exit For
                        End If
                    Next
                End If

            Next
            If flag Then
                m_IndividualGoals.Add(New CarePlanGoalVM(goal))
            End If
        Next

    End Sub

    Public Property ShowPopup() As Boolean
        Get
            Return m_Showpopup
        End Get
        Set(value As Boolean)
            m_Showpopup = value
            Me.RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            ' Each read builds a new command bound to OnSave.
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnCancel(NavigateTo As Object)
        ' Dirtiness is recomputed here from the check boxes alone, so the prompt appears only when
        ' at least one goal is checked.
        Me.PageIsDirty = m_IndividualGoals.Any(Function(c) c.IsChecked)
        If PageIsDirty AndAlso Not PageIsReadOnly Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf OnCancelConfirmation, False)
        Else
            ' With no prompt needed, a simulated No answer closes the popup without saving.
            OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
    End Sub

    ''' <summary>
    ''' A Cancel answer matches neither branch, so the popup stays open.
    ''' </summary>
    Private Sub OnCancelConfirmation(Param As MessageBoxButtonPressedEventArgs)
        If Param.Result = MessageBoxResult.Yes Then
            BPSaveCommand.Execute(Nothing)
        ElseIf Param.Result = MessageBoxResult.No Then
            ShowPopup = False
            RaiseEvent CancelButtonPressed()
            m_MainVM.PageIsDirty = m_MainVM.PageIsDirty
        End If
    End Sub

    ''' <summary>
    ''' Checked goals are copied in list order into a new collection. If none are checked, an empty
    ''' collection is still passed to AddGoals before the popup closes and the main view model is
    ''' notified.
    ''' </summary>
    Private Sub OnSave(NavigateTo As Object)
        Dim flag As Boolean = False

        Dim NewGoals As New ObservableCollection(Of CarePlanGoalVM)
        For Each changeGoal As CarePlanGoalVM In m_IndividualGoals
            If changeGoal.IsChecked Then
                NewGoals.Add(changeGoal)
            End If
        Next
        m_MainVM.AddGoals(NewGoals)
        ShowPopup = False
        RaiseEvent SaveButtonPressed()
        m_MainVM.InvokePropertyChanged()

    End Sub

End Class

Public Class IndividualCarePlanGoalVM
    Private m_Individual As Individual
    Private m_FullName As String
    Private m_WicType As String
    Private m_Woman As Woman
    Private m_Child As Child

    ''' <summary>
    ''' Any individual that is not IsChild is cast to Woman, and CType throws if it is not one. For
    ''' a name N in category C, FullName becomes "N(C)" with no space before the parenthesis.
    ''' </summary>
    Public Sub New(_Individual As Individual)
        m_Individual = _Individual
        If _Individual.IsChild Then
            Child = CType(_Individual, Child)
            FullName = Child.FullName & "(" & Child.WicCategory.ToString & ")"
            WicType = Child.WicCategory.ToString
        Else
            Woman = CType(_Individual, Woman)
            FullName = Woman.FullName & "(" & Woman.WicCategory.ToString & ")"
            WicType = Woman.WicCategory.ToString
        End If
    End Sub

    Public ReadOnly Property ID() As Integer
        Get
            Return m_Individual.ID
        End Get
    End Property

    Public Property FullName() As String
        Get
            Return Me.m_FullName
        End Get
        Set(Value As String)
            Me.m_FullName = Value
        End Set
    End Property

    Public Property WicType() As String
        Get
            Return m_WicType
        End Get
        Set(value As String)
            m_WicType = value
        End Set
    End Property

    Public Property Child() As Child
        Get
            Return m_Child
        End Get
        Set(value As Child)
            m_Child = value
        End Set
    End Property

    Public Property Woman() As Woman
        Get
            Return m_Woman
        End Get
        Set(value As Woman)
            m_Woman = value
        End Set
    End Property

End Class

' Loads one individual's breastfeeding contact records into an observable list for display, tracks
' the record the user selects, and exposes that record's complications filtered by whether the
' view is for a child or a woman. The constructor stores the child flag and then calls
' Inititalize, which loads the records. RefreshBreastFeedingHistory reruns the same load for the
' stored individual and announces the new list. Selecting a record fills in its creator and last
' modifier users before notifying the view. It also notifies the derived complications list so
' that list is recomputed.
Imports System.Collections.ObjectModel
Imports Tormevo.Model

Public Class BreastFeedingContactHistoryVM
    Inherits ViewModelBase

#Region "Fields"
    Private m_BreastFeedingContacts As ObservableCollection(Of BreastFeedingContact)
    Private m_SelectedBFContactHistoryItem As BreastFeedingContact
    Private m_Individual As Individual
    ''' <summary>
    ''' Set once in the constructor and read by SelectedBreastFeedingContactComplications to decide
    ''' which complications to keep.
    ''' </summary>
    Private m_IsLoadedForChild As Boolean
#End Region

#Region "Properties"
    ''' <summary>
    ''' Copied from the individual in Inititalize and passed to the load query.
    ''' </summary>
    Public Property IsWoman As Boolean
    Public Property BreastFeedingContacts() As ObservableCollection(Of BreastFeedingContact)
        Get
            Return m_BreastFeedingContacts
        End Get
        Set(ByVal value As ObservableCollection(Of BreastFeedingContact))
            m_BreastFeedingContacts = value
            RaisePropertyChanged("BreastFeedingContacts")
        End Set
    End Property
    Public Property SelectedBFContactHistoryItem As BreastFeedingContact
        Get
            Return m_SelectedBFContactHistoryItem
        End Get
        Set(ByVal value As BreastFeedingContact)
            m_SelectedBFContactHistoryItem = value
            If m_SelectedBFContactHistoryItem IsNot Nothing Then
                ' The audit users are looked up on each selection, so the bound record shows who
                ' created and last changed it; a Nothing selection skips both lookups.
                m_SelectedBFContactHistoryItem.CreatedByAppUser = AppUser.GetUser(m_SelectedBFContactHistoryItem.CreatedByAppUserID)
                m_SelectedBFContactHistoryItem.LastModifiedByAppUser = AppUser.GetUser(m_SelectedBFContactHistoryItem.LastModifiedByAppUserID)
            End If
            RaisePropertyChanged("SelectedBFContactHistoryItem")
            ' The complications property has no backing field, so it must be announced here
            ' whenever the selection changes.
            RaisePropertyChanged("SelectedBreastFeedingContactComplications")
        End Set
    End Property
    Public ReadOnly Property SelectedBreastFeedingContactComplications As IList(Of Model.BreastFeedingContactComplication)
        Get
            If m_SelectedBFContactHistoryItem Is Nothing Then
                ' An empty list is returned instead of Nothing, so bindings always get a
                ' collection.
                Return New List(Of Model.BreastFeedingContactComplication)
            Else
                Dim allComplications = m_SelectedBFContactHistoryItem.BreastFeedingContactComplications
                ' A child view keeps complications not marked as applying to the woman, and any
                ' other view keeps those that are; for example, a contact with two woman
                ' complications and one other yields one item for a child view and two otherwise.
                If m_IsLoadedForChild Then
                    Return allComplications.Where(Function(_Item) _Item.Complication.AppliesToWoman = False).ToList
                Else
                    Return allComplications.Where(Function(_Item) _Item.Complication.AppliesToWoman = True).ToList
                End If
            End If
        End Get
    End Property

#End Region
#Region "Constructor"
    Public Sub New(ByVal individual As Model.Individual, ByVal IsLoadedForChild As Boolean)
        m_IsLoadedForChild = IsLoadedForChild
        Inititalize(individual)
    End Sub
#End Region

#Region "Methods"
    Public Sub RefreshBreastFeedingHistory()
        ' Inititalize assigns the backing field directly and bypasses the property setter, so the
        ' change notification has to be raised here.
        Inititalize(m_Individual)
        RaisePropertyChanged("BreastFeedingContacts")
    End Sub
    Private Sub Inititalize(ByVal Individual As Individual)
        m_Individual = Individual
        If Individual.IsWoman Then
            IsWoman = True
        Else
            IsWoman = False

        End If

        ' A new collection is created on each load rather than cleared, so an earlier reference
        ' held elsewhere keeps the old items.
        m_BreastFeedingContacts = New ObservableCollection(Of BreastFeedingContact)
        Dim BreastfeedingHistory = BreastFeedingContact.LoadByIndividual(m_Individual.ID, IsWoman)

        If BreastfeedingHistory.Count > 0 Then
            For Each item In BreastfeedingHistory
                m_BreastFeedingContacts.Add(item)
            Next
        End If

    End Sub

#End Region

End Class

Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Model

Public Class ThreadedComments
    Inherits ViewModelBase

#Region " Properties "

    Private m_CommentThread As CommentThread

    Public Event CommentAdded(commentItem As CommentItem)
    Public Event CommentEdited(commentItem As CommentItem)
    Public Event CommentDeleted(commentItem As CommentItem)
    Public Event HideButtonClicked()

    ''' <summary>
    ''' Get whether or not an archived comment can be edited
    ''' </summary>
    Private m_CanEditArchivedItem As Boolean = False
    Public Property CanEditArchivedItem As Boolean
        Get
            Return Me.m_CanEditArchivedItem
        End Get
        Set(value As Boolean)
            Me.m_CanEditArchivedItem = value
            ' Reading CommentItems here forces the list to load if it has not been loaded yet.
            Me.CommentItems.ToList().ForEach(Sub(_CommentItem) _CommentItem.CanEditArchivedItem = value)
            RaisePropertyChanged("CanEditArchivedItem")
        End Set
    End Property

    ''' <summary>
    ''' The thread that is being displayed by this view
    ''' </summary>
    Public ReadOnly Property CommentThread As CommentThread
        Get
            Return Me.m_CommentThread
        End Get
    End Property

    ''' <summary>
    ''' The ID of the comment thread this object is linked to
    ''' </summary>
    Public ReadOnly Property CommentThreadID As Integer
        Get
            Return Me.m_CommentThread.ID
        End Get
    End Property

    Private m_CommentItems As ObservableCollection(Of CommentItem)
    ''' <summary>
    ''' The list of comments which can be displayed and edited by this collection
    ''' </summary>
    Public ReadOnly Property CommentItems As ObservableCollection(Of CommentItem)
        Get
            If m_CommentItems Is Nothing Then
                ' Created on first access. Handlers are attached so that edits to loaded comments
                ' update PageIsDirty.
                m_CommentItems = New ObservableCollection(Of CommentItem)(m_CommentThread.Comments.Select(Function(c As Comment) New CommentItem(c)))
                For Each _CommentItem As CommentItem In m_CommentItems
                    AddHandler _CommentItem.PropertyChanged, AddressOf OnCommentItemPropertyChanged
                Next
            End If
            Return m_CommentItems
        End Get
    End Property

    ''' <summary>
    ''' The string value of this comment thread (for display)
    ''' </summary>
    Public ReadOnly Property DisplayComment As String
        Get
            Return Me.m_CommentThread.DisplayComment
        End Get
    End Property

    Private m_IsShown As Boolean = False
    Public Property IsShown As Boolean
        Get
            Return m_IsShown
        End Get
        Set(value As Boolean)
            m_IsShown = value
            RaisePropertyChanged("IsShown")
        End Set
    End Property

    Public Overrides Property PageIsDirty As Boolean
        Get
            ' Dirtiness is always derived from the items; any value stored through the setter is
            ' never read back here.
            Return CommentItems.Any(Function(_CommentItem As CommentItem) CheckIfCommentItemIsDirty(_CommentItem))
        End Get
        Set(value As Boolean)
            MyBase.PageIsDirty = value
        End Set
    End Property

#End Region
#Region " Constructors and overloads "

    Public Sub New()
        m_CommentThread = New CommentThread
    End Sub

    Public Sub New(ByVal commentThread As CommentThread)
        ' A thread is required. Use the parameterless constructor to start a new one.
        If commentThread Is Nothing Then Throw New ArgumentNullException("commentThread")
        m_CommentThread = commentThread
    End Sub

#End Region
#Region " Commands "

    Public ReadOnly Property AddCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAdd)
        End Get
    End Property

    Public ReadOnly Property EditCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnEdit)
        End Get
    End Property

    Public ReadOnly Property DeleteCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDelete)
        End Get
    End Property

    Public ReadOnly Property ClearCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnClear)
        End Get
    End Property

    Public ReadOnly Property SaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnAdd(ByVal e As Object)
        MoveCurrentCommentItemOutOfEditMode()
        Dim newCommentItem As New CommentItem()
        ' The handler is attached before the item is changed, so any HasBeenEdited change it
        ' raises is seen.
        AddHandler newCommentItem.PropertyChanged, AddressOf OnCommentItemPropertyChanged
        ' New items go to the top, which matches the newest-first order applied after save.
        Me.CommentItems.Insert(0, newCommentItem)
        newCommentItem.IsInEditMode = True
        ' The setter only updates items that exist when it runs, so new items must copy the
        ' current setting.
        newCommentItem.CanEditArchivedItem = CanEditArchivedItem
        NotifyPageIsDirty()
        RaiseEvent CommentAdded(newCommentItem)
    End Sub

    Private Sub OnEdit(ByVal e As Object)
        ' Closing the current editor first may save or delete it, and it keeps editing to a single
        ' item.
        MoveCurrentCommentItemOutOfEditMode()
        Dim commentItem As CommentItem = e
        If Not commentItem Is Nothing AndAlso commentItem.IsEditable Then
            commentItem.IsInEditMode = True
        End If
    End Sub

    Private Sub OnDelete(ByVal e As Object)
        DeleteCommentItem(e)
    End Sub

    Private Sub OnClear(ByVal e As Object)
        Dim commentItem As CommentItem = e
        If Not commentItem Is Nothing Then
            ' Unlike delete, this removes the item from the list even when it has a database ID,
            ' so it is not part of the next save. A blank item in edit mode takes its place.
            m_CommentItems.Remove(commentItem)
            OnAdd(Nothing)
            NotifyPageIsDirty()

            RaiseEvent CommentDeleted(commentItem)
        End If
    End Sub

    Private Sub DeleteCommentItem(commentItem As CommentItem)
        If Not commentItem Is Nothing Then
            'is this comment in the DB?
            If commentItem.CommentID <> 0 Then
                'can't remove from DB yet, so set it as inactive and save later
                commentItem.IsActive = False
            Else
                'didn't get loaded from DB or hasn't been saved yet, so just remove it from the list
                m_CommentItems.Remove(commentItem)
            End If

            NotifyPageIsDirty()
            RaiseEvent CommentDeleted(commentItem)
        End If
    End Sub

    Private Sub OnSave(ByVal e As Object)
        Dim updatedCommentItem As CommentItem = e
        ' Blank text is not saved, and the item stays in edit mode.
        If Not updatedCommentItem Is Nothing AndAlso updatedCommentItem.IsEditable AndAlso Not String.IsNullOrWhiteSpace(updatedCommentItem.CommentText) Then
            updatedCommentItem.Save()
            updatedCommentItem.IsInEditMode = False
            If updatedCommentItem.HasBeenEdited Then
                NotifyPageIsDirty()
                RaiseEvent CommentEdited(updatedCommentItem)
            End If
        End If
    End Sub

    Private Sub OnCancel(ByVal e As Object)
        Dim existingCommentItem As CommentItem = e
        If Not existingCommentItem Is Nothing Then
            ' With no previous text the comment was never saved, so cancelling discards it.
            If String.IsNullOrWhiteSpace(existingCommentItem.PreviousCommentText) Then
                DeleteCommentItem(existingCommentItem)
            Else
                existingCommentItem.CancelEdit()
            End If
        End If
    End Sub

    Public Sub OnHideButtonClicked(sender As Object, e As EventArgs)
        RaiseEvent HideButtonClicked()
    End Sub

#End Region

    ''' <summary>
    ''' Event handler for the property changed event for comment items. Used to fire off edited event
    ''' </summary>
    Private Sub OnCommentItemPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        If e.PropertyName = "HasBeenEdited" Then
            NotifyPageIsDirty()
            RaiseEvent CommentEdited(sender)
        End If
    End Sub

    ''' <summary>
    ''' Handles moving a specific comment item out of edit mode - checks first to see
    ''' if the comment can be deleted, edited, or no change has been made
    ''' </summary>
    Private Sub MoveCommentItemOutOfEditMode(commentItem As CommentItem)
        If Not commentItem Is Nothing AndAlso Not Me.CommentItems Is Nothing Then
            If String.IsNullOrWhiteSpace(commentItem.PreviousCommentText) Then
                'this was never saved, so we don't need to save with this status, therefore this is
                'either an add or a cancel
                If String.IsNullOrWhiteSpace(commentItem.CommentText) Then
                    DeleteCommentItem(commentItem)
                Else
                    commentItem.Save()
                    commentItem.IsInEditMode = False
                    If commentItem.HasBeenEdited Then
                        NotifyPageIsDirty()
                        RaiseEvent CommentEdited(commentItem)
                    End If

                End If
            Else
                'this was saved, so we're either cancelling, saving, or deleting
                If commentItem.CommentText = commentItem.PreviousCommentText Then
                    'no change, just cancel
                    commentItem.CancelEdit()
                Else
                    ' Blanking a saved comment reverts the text instead of deleting the comment.
                    If String.IsNullOrWhiteSpace(commentItem.CommentText) Then
                        commentItem.CancelEdit()
                    Else
                        commentItem.Save()
                        commentItem.IsInEditMode = False
                        If commentItem.HasBeenEdited Then
                            NotifyPageIsDirty()
                            RaiseEvent CommentEdited(commentItem)
                        End If

                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks to see if a particular comment has been edited
    ''' </summary>
    ''' <param name="commentItem">Comment item to check</param>
    Private Function CheckIfCommentItemIsDirty(ByVal commentItem As CommentItem) As Boolean
        If commentItem Is Nothing Then Throw New ArgumentNullException("commentItem")
        ' An item counts as dirty when it is inactive, when it is new with text, or when it has
        ' been edited. For example, an active new item with text "x" is dirty, an active new item
        ' with empty text is not, and any inactive item is.
        Return Not (commentItem.IsActive AndAlso Not (commentItem.IsNew And Not String.IsNullOrEmpty(commentItem.CommentText))) OrElse commentItem.HasBeenEdited
    End Function

    Private Sub NotifyPageIsDirty()
        ' The getter recomputes dirtiness from the items, so assigning it to itself pushes the
        ' fresh value through the base setter.
        Me.PageIsDirty = Me.PageIsDirty
    End Sub

    Public Sub MoveCurrentCommentItemOutOfEditMode()
        If Not Me.CommentItems Is Nothing Then
            ' Only the first item found in edit mode is closed.
            Dim currentCommentItem = Me.m_CommentItems.Where(Function(c As CommentItem) Not c Is Nothing AndAlso c.IsInEditMode).FirstOrDefault()
            MoveCommentItemOutOfEditMode(currentCommentItem)
        End If
    End Sub

    ''' <summary>
    ''' Moves a comment out of edit mode without saving it to the database
    ''' Added to prevent comment from being saved when user has no write access to the tab (ex: nursing)
    ''' </summary>
    ''' <param name="commentItem">Comment item</param>
    Public Sub MoveCommentItemOutOfEditModeWithoutSave(ByVal commentItem As CommentItem)
        ' Requires a non-null item. The text is kept in memory and not written to the database
        ' here.
        If commentItem.IsInEditMode() Then
            commentItem.IsInEditMode = False
            If commentItem.HasBeenEdited Then
                NotifyPageIsDirty()
                RaiseEvent CommentEdited(commentItem)
            End If
        End If
    End Sub

    Public Sub RemoveEmptyComment()
        If Not Me.CommentItems Is Nothing Then
            ' SingleOrDefault throws if more than one item is in edit mode, so callers must keep
            ' at most one editing item.
            Dim currentCommentItem = Me.m_CommentItems.Where(Function(c As CommentItem) Not c Is Nothing AndAlso c.IsInEditMode).SingleOrDefault()
            'Only delete when the current CommentItem is not null, in EditMode(which will always be the case if this sub is called), and "empty"
            If Not currentCommentItem Is Nothing AndAlso String.IsNullOrWhiteSpace(currentCommentItem.CommentText) Then
                DeleteCommentItem(currentCommentItem)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the current comment thread
    ''' </summary>
    ''' <returns>whether or not the save succeeded</returns>
    Public Function SaveCommentThread(Optional reloadCommentsAfterSave As Boolean = False) As Boolean
        'check to see if the comment thread is new
        If Me.m_CommentThread.ID = 0 Then
            Dim result As Integer = m_CommentThread.AddOrUpdateCommentThread()
            ' A zero result means the thread was not created, so no comments are saved against it.
            If result = 0 Then Return False
        End If

        'if there are any comment items in the list
        If Me.CommentItems.Count > 0 Then
            'check if the object needs to be moved out of edit mode before being saved
            If Not System.Windows.Application.Current Is Nothing Then
                ' Closing the editor can remove items from a bound collection, and that must
                ' happen on the UI thread.
                If Not System.Windows.Application.Current.Dispatcher.CheckAccess() Then
                    System.Windows.Application.Current.Dispatcher.Invoke(Sub() MoveCurrentCommentItemOutOfEditMode())
                Else
                    MoveCurrentCommentItemOutOfEditMode()
                End If
            Else
                ' With no WPF application, for example when run outside the UI, the call runs
                ' directly.
                MoveCurrentCommentItemOutOfEditMode()
            End If

            ' This query is deferred, so it runs again at each use and reflects the item state at
            ' that moment.
            Dim modifiedCommentItems = m_CommentItems.Where(Function(_CommentItem As CommentItem) CheckIfCommentItemIsDirty(_CommentItem))

            Dim commentsToSave As New List(Of Comment)(modifiedCommentItems.Select(Of Comment)(Function(_CommentItem As CommentItem) _CommentItem.Comment))
            If commentsToSave.Count > 0 Then
                ' Every comment in this save is stamped with the same user just before it is
                ' written.
                Dim loggedInUserID As Integer = AppUser.LoggedInUser.ID
                commentsToSave.ForEach(Sub(c) c.LastModifiedByAppUserID = loggedInUserID)

                'comment list loops through all comments in the thread, saves the
                Dim result As Boolean = Me.m_CommentThread.AddOrUpdateComments(commentsToSave, reloadCommentsAfterSave)
                'one if the db save result is success
                If result Then
                    If reloadCommentsAfterSave Then
                        'In case with a reload after save, we bind to a brand new collection of CommentItems
                        Me.m_CommentItems = New ObservableCollection(Of CommentItem)(m_CommentThread.Comments.Select(Function(c As Comment) New CommentItem(c)))
                        For Each _CommentItem As CommentItem In m_CommentItems
                            AddHandler _CommentItem.PropertyChanged, AddressOf OnCommentItemPropertyChanged
                            _CommentItem.CanEditArchivedItem = CanEditArchivedItem
                        Next
                    Else
                        ' A snapshot is taken because the loop removes items from the collection
                        ' it would otherwise be enumerating, which would throw.
                        For Each commentItem In modifiedCommentItems.ToList()
                            If commentItem.IsActive Then
                                'sets the active commentitem to ihasbeenedited = false
                                commentItem.ResetAndRecheckStatus()
                            Else
                                'just remove it as it's not in the db
                                m_CommentItems.Remove(commentItem)
                            End If
                        Next
                        If m_CommentItems.Count > 0 Then
                            'Reorder the comments so that the newly saved one (most recent) goes to the top
                            Me.m_CommentItems = New ObservableCollection(Of CommentItem)(m_CommentItems.OrderByDescending(Function(c) c.CommentDate))
                        End If
                    End If
                    ' The collection instance may have been replaced, so bindings must be told to
                    ' pick up the new one.
                    RaisePropertyChanged("CommentItems")
                End If

                Return result
            End If
        End If

        ' Also reached when there are no items or nothing is dirty, which counts as success.
        Return True
    End Function
End Class

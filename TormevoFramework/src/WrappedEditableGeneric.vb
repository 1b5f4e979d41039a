''' <summary>
''' Provides basic editing semantics for an object.
''' </summary>
Public Class WrappedEditableGeneric(Of T)
    Inherits WrappedGeneric(Of T)
    Implements IWrappedEditableGeneric(Of T)

    ''' <summary>
    ''' Provides a place to store the value of IsEditing
    ''' </summary>
    Protected m_IsEditing As Boolean = False

    ''' <summary>
    ''' Provides a place to store the value of the IsInitialized property
    ''' </summary>
    Private m_IsInitialized As Boolean = False

    ''' <summary>
    ''' Provides a place to store the value of the IsCommitPending property
    ''' </summary>
    Private m_IsCommitPending As Boolean = False

    ''' <summary>
    ''' Whether the object is being edited. The default value is false.
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <returns>Boolean</returns>
    ''' <remarks>This property is triggered by the BeginEdit, EndEdit, and CancelEdit
    ''' methods.</remarks>
    Public Overridable Property IsEditing As Boolean Implements IEditable.IsEditing
        Get
            Return m_IsEditing
        End Get
        Set(value As Boolean)
            ' PropertyChanged is raised only on a real change.
            If m_IsEditing <> value Then
                m_IsEditing = value
                RaisePropertyChanged("IsEditing")
            End If

            ' Every assignment of False clears any pending commit, even when IsEditing was
            ' already False. That assignment also raises IsCommitPending.
            If Not value Then
                IsCommitPending = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Provide a way to safely update the UI in parallel activities. 
    ''' Calling a CommitPending method will result in a value assignment for this variable, 
    ''' then awaiting on the parallel activity will lead to the final commit.
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <returns>Boolean</returns>
    Public Overridable Property IsCommitPending As Boolean Implements IEditable.IsCommitPending
        Get
            Return m_IsCommitPending
        End Get
        Set(value As Boolean)
            ' No comparison, so that a client can force re-computation
            m_IsCommitPending = value
            RaisePropertyChanged("IsCommitPending")
        End Set
    End Property

    ''' <summary>
    ''' Whether or not the object values have been initialized. 
    ''' Using properties on an object that is not initialized is not recommended!
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <returns>Boolean</returns>
    Public Overridable ReadOnly Property IsInitialized As Boolean Implements IEditable.IsInitialized
        Get
            Return m_IsInitialized
        End Get
    End Property

    ''' <summary>
    ''' Allows an external object, typically the ViewModel, to declare that a WrappedEditableGeneric 
    ''' object is initialized.
    ''' </summary>
    Public Overridable Sub SetAsInitialized() Implements IEditable.SetAsInitialized
        ' Raised on every call, even when already initialized.
        m_IsInitialized = True
        RaisePropertyChanged("IsInitialized")
    End Sub

    ''' <summary>
    ''' Allows an external object, such as the ViewModel, to begin editing an object.
    ''' This does not establish rollback semantics.
    ''' </summary>
    Public Overridable Sub BeginEdit() Implements IEditable.BeginEdit
        ' No values are captured here, so CancelEdit cannot restore anything.
        IsEditing = True
    End Sub

    ''' <summary>
    ''' Allows an external object, such as the ViewModel, to cancel editing.
    ''' </summary>
    Public Overridable Sub CancelEdit() Implements IEditable.CancelEdit
        ' Unlike EndEdit, this leaves IsInitialized unchanged.
        IsEditing = False
    End Sub

    ''' <summary>
    ''' Allows an external object, such as the ViewModel, to end editing on an object.
    ''' </summary>
    Public Overridable Sub EndEdit() Implements IEditable.EndEdit
        ' Editing ends, and any pending commit is cleared, before the object is marked
        ' initialized.
        IsEditing = False
        SetAsInitialized()
    End Sub

    ''' <summary>
    ''' Clears property values provided by subclasses. Sets the original values to default
    ''' values specified by the business requirements.
    ''' </summary>
    ''' <remarks>The WrappedEditableGeneric object does not enforce property initialization.
    ''' It is recommended that a subclass implement the sub Clear() and call it in each property
    ''' Set code block whenever m_IsInitialized is false.</remarks>
    Protected Overridable Sub Clear()
        ' Assigning False also clears IsCommitPending. The field is written directly because
        ' IsInitialized has no setter.
        IsEditing = False
        m_IsInitialized = False
        RaisePropertyChanged("IsInitialized")
    End Sub


End Class

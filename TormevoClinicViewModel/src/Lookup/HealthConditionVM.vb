' Presents a Model.Lookup.HealthCondition to views and pairs it with a ThreadedComments view model
' built on first use. Name, CommentTitle and IsActive read the model on each access, and comment
' add, edit and delete events mark this object dirty.
Imports Tormevo.Model

Namespace Lookup

    Public Class HealthConditionVM
        Inherits ViewModelBase

        ''' <summary>
        ''' Held here directly because this class derives from ViewModelBase, not LookupBase.
        ''' </summary>
        Private m_LookupBase As Model.Lookup.HealthCondition
        Private m_ThreadedCommentsVM As ThreadedComments

        Public ReadOnly Property HealthConditionModel() As Model.Lookup.HealthCondition
            Get
                Return m_LookupBase
            End Get
        End Property

        Public Property ThreadedCommentsVM() As ThreadedComments
            Get
                ' On first read, it points at the model's comment thread when CommentThreadID has
                ' a value and otherwise starts empty, then attaches the handlers once.
                If m_ThreadedCommentsVM Is Nothing Then
                    If HealthConditionModel.CommentThreadID.HasValue Then
                        m_ThreadedCommentsVM = New ThreadedComments(New Model.CommentThread With {.ID = HealthConditionModel.CommentThreadID.Value})
                    Else
                        m_ThreadedCommentsVM = New ThreadedComments()
                    End If
                    AddHandlers()
                End If
                Return m_ThreadedCommentsVM
            End Get
            Set(ByVal value As ThreadedComments)
                ' A newly assigned instance gets the same three handlers before bindings are told
                ' the property changed.
                m_ThreadedCommentsVM = value
                AddHandlers()
                RaisePropertyChanged("ThreadedCommentsVM")
            End Set
        End Property

        ''' <summary>
        ''' Copies the comment view model's dirty state upward, but only ever sets PageIsDirty to
        ''' True.
        ''' </summary>
        Private Sub NotifyThreadedCommentsUpdated(commentItem As CommentItem)
            If m_ThreadedCommentsVM IsNot Nothing Then
                If m_ThreadedCommentsVM.PageIsDirty Then
                    Me.PageIsDirty = True
                End If
            End If
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return HealthConditionModel.Name
            End Get
        End Property

        Public ReadOnly Property CommentTitle() As String
            Get
                Return HealthConditionModel.CommentTitle
            End Get
        End Property

        Public ReadOnly Property IsActive() As Boolean
            Get
                Return HealthConditionModel.IsActive
            End Get
        End Property

        ''' <summary>
        ''' Only stores the model, which must not be Nothing for the read-only properties; the
        ''' comments view model is created lazily.
        ''' </summary>
        Public Sub New(ByVal HealthConditionModel As Model.Lookup.HealthCondition)
            Me.m_LookupBase = HealthConditionModel
        End Sub

        Private Sub AddHandlers()
            AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
            AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
            AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
        End Sub
    End Class

End Namespace

' Exposes a family's read and spoken languages and its two interpreter flags for binding, writing
' every change straight through to the wrapped Model.Family. Either constructor stores the family
' and then calls Initialize, which copies the configured language lists and fills in a clinic
' default for any language the family lacks. When an owning FamilyVM exists, each setter compares
' the old and new values to raise its IsBasicInfoUpdated flag, then raises PropertyChanged and
' marks the page dirty. CheckPreSaveValidation reruns the language setters on empty selections so
' their Required errors are recorded before a save.
Imports Tormevo.Model
Imports System.Linq.Expressions
Public Class LanguageControlVM
    Inherits ViewModelBase

#Region "Private Members"
    Private m_Family As Model.Family
    ''' <summary>
    ''' Nothing when built from a bare Model.Family, and then no setter reports changes to a
    ''' FamilyVM.
    ''' </summary>
    Private m_FamilyVM As FamilyVM
    Private m_LanguageRead As Lookup.LanguageRead
    Private m_LanguageSpoken As Lookup.LanguageSpoken
    ''' <summary>
    ''' Starts True; when False the language setters only clear their errors and add none, and
    ''' CheckPreSaveValidation does nothing.
    ''' </summary>
    Private m_IsValidationActive As Boolean = True
    ''' <summary>
    ''' Private copies of the configured lookup lists, made once in Initialize and offered as
    ''' binding sources.
    ''' </summary>
    Private m_LanguagesRead As IList(Of Lookup.LanguageRead)
    Private m_LanguagesSpoken As IList(Of Lookup.LanguageSpoken)
#End Region

#Region "Properties"
    Public ReadOnly Property LanguagesRead As IList(Of Lookup.LanguageRead)
        Get
            Return Me.m_LanguagesRead
        End Get
    End Property
    Public Property LanguageRead As Lookup.LanguageRead
        Get
            Return Me.m_LanguageRead
        End Get
        Set(value As Lookup.LanguageRead)
            ' The comparison must run before m_LanguageRead is replaced below. A change counts
            ' when the IDs differ or when exactly one of the old and new values is Nothing, so
            ' reselecting the same ID leaves the flag alone, and so does clearing an already empty
            ' value.
            If Me.m_FamilyVM IsNot Nothing Then
                If value IsNot Nothing Then
                    If Me.m_LanguageRead IsNot Nothing Then
                        If Me.m_LanguageRead.ID <> value.ID Then
                            Me.m_FamilyVM.IsBasicInfoUpdated = True
                        End If
                    Else
                        Me.m_FamilyVM.IsBasicInfoUpdated = True
                    End If
                Else
                    If Me.m_LanguageRead IsNot Nothing Then
                        Me.m_FamilyVM.IsBasicInfoUpdated = True
                    End If
                End If

            End If
            ' Clearing first lets a valid selection remove an earlier Required error; a wrapper
            ' whose LanguageReadModel is Nothing counts as no selection.
            Me.ClearValidationErrors("LanguageRead")

            If Me.IsValidationActive Then
                If value Is Nothing OrElse value.LanguageReadModel Is Nothing Then
                    Me.AddValidationError("LanguageRead", StringTable.Participant.ValidationErrorMessages.LanguageRead.Required, MessageType.Erratum)
                End If
            End If

            Me.m_LanguageRead = value
            ' Keeps the model in step, so clearing the selection also clears the family's
            ' LanguageRead.
            Me.m_Family.LanguageRead = If(Me.m_LanguageRead Is Nothing, Nothing, Me.m_LanguageRead.LanguageReadModel)
            MyBase.RaisePropertyChanged("LanguageRead")
            Me.PageIsDirty = True
        End Set
    End Property
    Public ReadOnly Property LanguagesSpoken As IList(Of Lookup.LanguageSpoken)
        Get
            Return Me.m_LanguagesSpoken
        End Get
    End Property
    Public Property LanguageSpoken As Lookup.LanguageSpoken
        Get
            Return Me.m_LanguageSpoken
        End Get
        Set(value As Lookup.LanguageSpoken)
            ' Same change rules as LanguageRead: the IDs are compared before the field is
            ' overwritten, and a move to or from Nothing also counts.
            If Me.m_FamilyVM IsNot Nothing Then
                If value IsNot Nothing Then
                    If Me.m_LanguageSpoken IsNot Nothing Then
                        If Me.m_LanguageSpoken.ID <> value.ID Then
                            Me.m_FamilyVM.IsBasicInfoUpdated = True
                        End If
                    Else
                        Me.m_FamilyVM.IsBasicInfoUpdated = True
                    End If
                Else
                    If Me.m_LanguageSpoken IsNot Nothing Then
                        Me.m_FamilyVM.IsBasicInfoUpdated = True
                    End If
                End If

            End If

            Me.ClearValidationErrors("LanguageSpoken")

            If Me.IsValidationActive Then
                If value Is Nothing OrElse value.LanguageSpokenModel Is Nothing Then
                    Me.AddValidationError("LanguageSpoken", StringTable.Participant.ValidationErrorMessages.LanguageSpoken.Required, MessageType.Erratum)
                End If
            End If

            Me.m_LanguageSpoken = value
            Me.m_Family.LanguageSpoken = If(Me.m_LanguageSpoken Is Nothing, Nothing, Me.m_LanguageSpoken.LanguageSpokenModel)
            MyBase.RaisePropertyChanged("LanguageSpoken")
            Me.PageIsDirty = True
        End Set
    End Property
    ''' <summary>
    ''' Backed by the family rather than a field; IsBasicInfoUpdated is set only on a real change,
    ''' but PageIsDirty is set on every assignment.
    ''' </summary>
    Public Property IsInterpreterNeeded As Boolean
        Get
            Return Me.m_Family.IsInterpreterNeeded
        End Get
        Set(value As Boolean)
            If Me.m_FamilyVM IsNot Nothing Then
                If value <> Me.m_Family.IsInterpreterNeeded Then
                    Me.m_FamilyVM.IsBasicInfoUpdated = True
                End If
            End If

            Me.m_Family.IsInterpreterNeeded = value
            MyBase.RaisePropertyChanged("IsInterpreterNeeded")
            Me.PageIsDirty = True
        End Set
    End Property

    Public Property IsSignLanguageInterpreterNeeded As Boolean
        Get
            Return Me.m_Family.IsSignLanguageInterpreterNeeded
        End Get
        Set(value As Boolean)
            If Me.m_FamilyVM IsNot Nothing Then
                If value <> Me.m_Family.IsSignLanguageInterpreterNeeded Then
                    Me.m_FamilyVM.IsBasicInfoUpdated = True
                End If
            End If

            Me.m_Family.IsSignLanguageInterpreterNeeded = value
            MyBase.RaisePropertyChanged("IsSignLanguageInterpreterNeeded")
            Me.PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Changing this does not revalidate the current selections; it only affects later setter calls
    ''' and pre-save checks.
    ''' </summary>
    Public Property IsValidationActive As Boolean
        Get
            Return Me.m_IsValidationActive
        End Get
        Set(value As Boolean)
            Me.m_IsValidationActive = value
            MyBase.RaisePropertyChanged("IsValidationActive")
        End Set
    End Property
#End Region

#Region "Constructors"
    Public Sub New(familyObj As Model.Family)
        ' Without a FamilyVM, edits still update the model and the dirty flag but report no
        ' basic-info changes.
        If familyObj Is Nothing Then Throw New ArgumentNullException("familyObj")
        Me.m_Family = familyObj
        Me.Initialize()
    End Sub
    Public Sub New(familyVM As FamilyVM)
        If familyVM Is Nothing Then Throw New ArgumentNullException("familyVM")
        Me.m_FamilyVM = familyVM
        Me.m_Family = Me.m_FamilyVM.Family
        Me.Initialize()
    End Sub
    Private Sub Initialize()
        ' New List copies the entries, so the exposed lists are separate list instances from those
        ' in ConfigurationVM.
        Me.m_LanguagesRead = New List(Of Lookup.LanguageRead)(ConfigurationVM.LanguagesRead)
        Me.m_LanguagesSpoken = New List(Of Lookup.LanguageSpoken)(ConfigurationVM.LanguagesSpoken)

        ' Defaults are written to the fields and the family directly, bypassing the setters, so
        ' construction raises no PropertyChanged, sets no dirty flag and records no validation
        ' error.
        If Me.m_Family.LanguageSpoken Is Nothing Then
            If ClinicConfiguration.Current IsNot Nothing Then
                ' Single requires exactly one configured entry with the clinic's default ID and
                ' throws if there are none or several.
                Me.m_LanguageSpoken = ConfigurationVM.LanguagesSpoken.Where(Function(_LS) _LS.ID = ClinicConfiguration.Current.lkLanguageSpokenID).Single
            Else
                ' With no clinic configuration the first listed language is used, so the list must
                ' not be empty.
                Me.m_LanguageSpoken = Me.m_LanguagesSpoken.Item(0)
            End If
            Me.m_Family.LanguageSpoken = Me.m_LanguageSpoken.LanguageSpokenModel
        Else
            ' An existing model value is wrapped in a new lookup object instead of being matched
            ' to an entry of LanguagesSpoken.
            Me.m_LanguageSpoken = New Tormevo.Clinic.ViewModel.Lookup.LanguageSpoken(Me.m_Family.LanguageSpoken)
        End If

        If Me.m_Family.LanguageRead Is Nothing Then
            If ClinicConfiguration.Current IsNot Nothing Then
                Me.m_LanguageRead = ConfigurationVM.LanguagesRead.Where(Function(_LR) _LR.ID = ClinicConfiguration.Current.lkLanguageReadID).Single
            Else
                Me.m_LanguageRead = Me.m_LanguagesRead.Item(0)
            End If
            Me.m_Family.LanguageRead = Me.m_LanguageRead.LanguageReadModel
        Else
            Me.m_LanguageRead = New Tormevo.Clinic.ViewModel.Lookup.LanguageRead(Me.m_Family.LanguageRead)
        End If

    End Sub
#End Region

#Region "Validation"
    ''' <summary>
    ''' Assigning an empty wrapper goes through the property setter, so its Required check runs and
    ''' the page is marked dirty; selections that are already valid are left untouched.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        If Me.IsValidationActive Then
            If Me.LanguageRead Is Nothing OrElse Me.LanguageRead.LanguageReadModel Is Nothing Then
                Me.LanguageRead = New Lookup.LanguageRead(Nothing)
            End If

            If Me.LanguageSpoken Is Nothing OrElse Me.LanguageSpoken.LanguageSpokenModel Is Nothing Then
                Me.LanguageSpoken = New Lookup.LanguageSpoken(Nothing)
            End If
        End If
    End Sub
#End Region

End Class

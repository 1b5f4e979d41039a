' Presents a family's individuals as a checkable list in a popup and reports which ones were
' picked. A constructor loads the family's individuals through Tormevo.Model.Family.GetIndividuals
' as unchecked rows, optionally pre-checking a given set of IDs. On save, the IDs of the checked
' rows are collected and validated. If at least one is checked, the popup closes and
' SaveButtonPressed carries the IDs; otherwise the validation summary is shown. Cancel closes the
' popup and raises CancelButtonPressed.
Imports System.Collections.ObjectModel
Imports System.Windows.Input


Public Class SanctionedIndividuals
    Inherits ViewModelBase
    Private m_ShowPopup As Boolean
    Private m_FamilyID As Integer
    ''' <summary>
    ''' Created with the instance, so the constructors can add rows to it straight away.
    ''' </summary>
    Private m_Individuals As ObservableCollection(Of SanctionedIndividual) = New ObservableCollection(Of SanctionedIndividual)
    Private m_CheckAllIndividual As Boolean
    ''' <summary>
    ''' Replaced on each save with the IDs of the rows checked at that moment.
    ''' </summary>
    Private m_SelectedIndividualIDs As New List(Of Integer)

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property


    Public ReadOnly Property Individuals() As ObservableCollection(Of SanctionedIndividual)
        Get
            If m_Individuals Is Nothing Then

            End If
            Return m_Individuals
        End Get
    End Property
    Public Property CheckAllIndividual() As Boolean
        Get
            Return m_CheckAllIndividual
        End Get
        Set(value As Boolean)
            m_CheckAllIndividual = value
            ' Pushes the value to every row. Rows checked or unchecked one by one do not change
            ' this flag.
            If m_CheckAllIndividual Then
                For Each item As SanctionedIndividual In Individuals
                    item.Checked = True
                Next
            Else
                For Each item As SanctionedIndividual In Individuals
                    item.Checked = False
                Next
            End If
            RaisePropertyChanged("CheckAllIndividual")
        End Set
    End Property

    Public Property SelectedIndividualIDs() As List(Of Integer)
        Get
            Return m_SelectedIndividualIDs
        End Get
        Set(value As List(Of Integer))
            m_SelectedIndividualIDs = value
        End Set
    End Property


    Public Event SaveButtonPressed(_IDs As List(Of Integer))
    Public Event CancelButtonPressed()

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Each individual becomes a row with Checked = False.
    ''' </summary>
    Public Sub New(FamilyID As Integer)

        Dim individuales = Tormevo.Model.Family.GetIndividuals(FamilyID)

        For Each individual In individuales

            Dim ind As New SanctionedIndividual(individual.FullName, individual.ID, False)
            Individuals.Add(ind)
        Next

    End Sub
    ''' <summary>
    ''' Builds the same rows, then checks those whose ID appears in the list. For example, IDs {5,
    ''' 99} with rows 5 and 7 check only row 5. Unmatched IDs are ignored.
    ''' </summary>
    Public Sub New(FamilyID As Integer, SelectedIndividualIDs As List(Of Integer))

        Dim individuales = Tormevo.Model.Family.GetIndividuals(FamilyID)

        For Each individual In individuales

            Dim ind As New SanctionedIndividual(individual.FullName, individual.ID, False)
            Individuals.Add(ind)
        Next

        For Each item As Integer In SelectedIndividualIDs
            Dim ind = Individuals.Where(Function(_item) _item.Id = item).FirstOrDefault
            If ind IsNot Nothing Then
                ind.Checked = True
            End If
        Next

    End Sub

    ''' <summary>
    ''' Each read returns a new RelayCommand bound to OnSave.
    ''' </summary>
    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancelPopup)
        End Get
    End Property
    Private Sub OnCancelPopup(ByVal NavigateTo As Object)
        ShowPopup = False
        RaiseEvent CancelButtonPressed()
    End Sub
    Private Sub OnSave(ByVal NavigateTo As Object)

        ' Taken from the rows' Checked flags before validation, so Validate sees the current
        ' choices.
        SelectedIndividualIDs = (From item In Individuals Where item.Checked Select item.Id).ToList
        ' Clears earlier errors so the error count reflects only this attempt.
        Me.ClearAllValidationErrors()
        If Validate() Then
            ShowPopup = False
            RaiseEvent SaveButtonPressed(SelectedIndividualIDs)

        Else
            Me.IsValidationErrorSummaryVisible = True
        End If
    End Sub
    Private Function Validate() As Boolean

        ' An empty selection adds an error under the "Sanction" key.
        If SelectedIndividualIDs.Count = 0 Then

            AddValidationError("Sanction", StringTable.CaseFile.ValidationErrorMessages.SanctionedIndividuals, MessageType.Erratum)
        End If

        If ValidationErrors.Count = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

End Class

' Holds one individual's refusal of nutrition education as a bindable row with a refusal date, a
' reason, a comment and a checked flag. Setting Checked drives the date: checking stamps today,
' and unchecking clears errors and empties the date. Either way the page is marked dirty and
' OnSelectedIndividualChecked is raised so a listener can react. Setting RefusedDate runs
' Validate, which records errors only while the row is checked. CheckPreSaveValidation forces that
' validation before saving if it has not yet run.
Imports Tormevo.Model

Public Class NutritionalEducationRefuasalIndividuals
    Inherits ViewModelBase

#Region "Class Members"

    Private m_Individual As Individual
    Private m_IndividualID As Integer
    Private m_RefusedDate As Date?
    Private m_comment As String
    Private m_Checked As Boolean
    Private m_ClassRefusedReason As Lookup.NutritionalEducationRefusedReason
    Private m_NutritionEducationContactRefusal As NutritionEducationContactRefusal
#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Raised at the end of every Checked assignment, after RefusedDate has already been updated.
    ''' </summary>
    Public Event OnSelectedIndividualChecked()

    Public Property NutritionEducationContactRefusal As NutritionEducationContactRefusal
        Get
            Return m_NutritionEducationContactRefusal
        End Get
        Set(value As NutritionEducationContactRefusal)
            m_NutritionEducationContactRefusal = value
            RaisePropertyChanged("NutritionEducationContactRefusal")
        End Set
    End Property

    Public Property RefusedDate As Date?
        Get
            Return m_RefusedDate
        End Get
        Set(ByVal value As Date?)
            m_RefusedDate = value
            PageIsDirty = True
            Validate("RefusedDate")
            RaisePropertyChanged("RefusedDate")
        End Set
    End Property

    Public Property Comment As String
        Get
            Return m_comment
        End Get
        Set(ByVal value As String)
            m_comment = value
            PageIsDirty = True
            RaisePropertyChanged("Comment")
        End Set
    End Property

    Public Property Checked As Boolean
        Get
            Return m_Checked
        End Get
        Set(ByVal value As Boolean)
            m_Checked = value
            If m_Checked Then
                ' m_Checked is stored before this assignment, so the RefusedDate setter's
                ' validation sees the row as checked.
                RefusedDate = TormevoDate.Today
            Else
                ' Because Checked is now False, the validation triggered by the next line adds no
                ' required-date error.
                ClearAllValidationErrors()
                RefusedDate = Nothing
            End If
            PageIsDirty = True
            RaiseEvent OnSelectedIndividualChecked()
        End Set
    End Property

    Public Property IndividualID As Integer
        Get
            Return m_IndividualID
        End Get
        Set(ByVal value As Integer)
            m_IndividualID = value
        End Set
    End Property

    Public Property ClassRefusedReason As Lookup.NutritionalEducationRefusedReason
        Get
            Return m_ClassRefusedReason
        End Get
        Set(ByVal value As Lookup.NutritionalEducationRefusedReason)
            m_ClassRefusedReason = value
            PageIsDirty = True
            RaisePropertyChanged("ClassRefusedReason")
        End Set
    End Property

    Public Property Individual As Individual
        Get
            Return m_Individual
        End Get
        Set(ByVal value As Individual)
            m_Individual = value
        End Set
    End Property

    Public ReadOnly Property NutritionalEducationRefusedReasons() As IList(Of Lookup.NutritionalEducationRefusedReason)
        Get
            ' The reason choices come from shared configuration, so every row offers the same
            ' list.
            Return ConfigurationVM.NutritionalEducationRefusedReasons
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New(individual As Individual)
        Me.Individual = individual
        ' A Nothing individual throws here when ID is read.
        Me.IndividualID = individual.ID
    End Sub

    Public Sub New()
        MyBase.ListenforErrorChanges = True
    End Sub

#End Region

#Region "Validation"
    Public Overrides Sub CheckPreSaveValidation()
        If Me.Checked Then
            If Not HasBeenValidated("RefusedDate") Then
                ' Reassigning the stored value runs it through the setter, so Validate runs; the
                ' page is also marked dirty as a side effect.
                Me.RefusedDate = m_RefusedDate
            End If
        End If
    End Sub

    Private Sub Validate(ByVal propertyName As String)
        ' Clearing first makes each run reflect only the current value, so errors do not
        ' accumulate.
        ClearValidationErrors(propertyName)
        Select Case propertyName
            Case "RefusedDate"
                If Me.Checked Then
                    If Not m_RefusedDate.HasValue Then
                        AddValidationError("RefusedDate", StringTable.NutritionalEducation.ClassStatus.RequiredRefusedDate, MessageType.Erratum)
                    Else
                        ' This is reached only when a date is present, so a refusal dated tomorrow
                        ' fails and one dated today passes.
                        If Me.RefusedDate > TormevoDate.Today Then
                            AddValidationError("RefusedDate", StringTable.NutritionalEducation.ClassStatus.NotgreaterRefusedDate, MessageType.Erratum)
                        End If
                    End If
                End If
        End Select
        ' Bindings are notified so any error display for the property refreshes.
        RaisePropertyChanged(propertyName)
    End Sub
#End Region
End Class

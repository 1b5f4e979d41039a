' Groups one individual, that individual's ID, a high-risk flag and a list of contact detail view
' models. The shown code only stores these values, and none of the setters raises a change
' notification.
Imports Tormevo.Model
Imports System.Collections.ObjectModel
Imports Tormevo.Model.Lookup.NutritionEducationStatus

Public Class NutritionEducationContactWrapperVM
    Inherits ViewModelBase

#Region "Properties"

    Private m_Individual As Individual
    Public Property Individual As Individual
        Get
            Return m_Individual
        End Get
        Set(value As Individual)
            m_Individual = value
        End Set
    End Property

    Private m_IndividualID As Integer
    Public Property IndividualID As Integer
        Get
            Return m_IndividualID
        End Get
        Set(value As Integer)
            m_IndividualID = value
        End Set
    End Property

    Public Property IsHighRisk As Boolean

    ''' <summary>
    ''' Created along with the wrapper, so it starts empty rather than Nothing. Adding items
    ''' notifies bindings through the collection itself, but replacing the collection through the
    ''' setter does not.
    ''' </summary>
    Private m_NutritionEdicationDetailVMs As New ObservableCollection(Of NutritionEducationContactDetailVM)
    Public Property NutritionEdicationDetailVMs As ObservableCollection(Of NutritionEducationContactDetailVM)
        Get
            Return m_NutritionEdicationDetailVMs
        End Get
        Set(value As ObservableCollection(Of NutritionEducationContactDetailVM))
            m_NutritionEdicationDetailVMs = value
        End Set
    End Property

#End Region
    Public Sub New()
        MyBase.New()
    End Sub
End Class

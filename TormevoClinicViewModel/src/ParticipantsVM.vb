' Wraps an Individual for display, exposing its ID, names, birth date and WIC category as
' read-only values taken from the wrapped object on each read.
Imports Tormevo.Model

Public Class ParticipantsVM
    Inherits ViewModelBase

    Private m_Individual As Individual
    Private m_FIToBeReplaced As List(Of FoodInstrument)

    ''' <summary>
    ''' Stores the caller's list reference itself, so later changes to that list are visible through
    ''' this field.
    ''' </summary>
    Sub New(Individual As Individual, FIToBeReplaced As List(Of FoodInstrument))
        m_Individual = Individual
        m_FIToBeReplaced = FIToBeReplaced
    End Sub

    ''' <summary>
    ''' The food-instrument list stays Nothing with this constructor.
    ''' </summary>
    Sub New(Individual As Individual)
        m_Individual = Individual
    End Sub

    Public ReadOnly Property ID As Integer
        Get
            ' ID is read through the ModelBase type of the individual.
            Return DirectCast(m_Individual, ModelBase).ID
        End Get
    End Property

    Public ReadOnly Property Individual As Individual
        Get
            Return m_Individual
        End Get
    End Property

    Public ReadOnly Property WICCategory As String
        Get
            ' The category is computed and turned into text on every read.
            Return m_Individual.GetWICCategory().ToString()
        End Get
    End Property

    Public ReadOnly Property FirstName As String
        Get
            Return m_Individual.FirstName
        End Get
    End Property

    Public ReadOnly Property LastName As String
        Get
            Return m_Individual.LastName
        End Get
    End Property

    Public ReadOnly Property DateOfBirth As Date
        Get
            Return m_Individual.DateOfBirth
        End Get
    End Property

End Class

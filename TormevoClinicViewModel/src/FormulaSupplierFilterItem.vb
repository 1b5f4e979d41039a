' Wraps a formula supplier's ID and name as a selectable filter entry, announcing each property
' change through ViewModelBase's RaisePropertyChanged. Assigning Selected also raises
' FormulaSupplierSelectionChanged, so an owner holding a list of these items can react to toggles.
' The owner can attach its handler up front through the two-argument constructor, whose delegate
' type is the one Visual Basic generates for the event.
Option Explicit On
Option Strict On

Imports Tormevo.Model

Imports System.Windows

Public Class FormulaSupplierFilterItem
    Inherits ViewModelBase

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Copies ID and Name from the supplier and subscribes the handler; Selected stays False and no
    ''' event fires while constructing.
    ''' </summary>
    Public Sub New( _
        ByVal FormulaSupplier As FormulaSupplier, _
        ByVal OnSelectionChangedHandler As FormulaSupplierSelectionChangedEventHandler _
    )
        m_ID = FormulaSupplier.ID
        m_Name = FormulaSupplier.Name

        AddHandler FormulaSupplierSelectionChanged, OnSelectionChangedHandler

    End Sub

    Public Sub New( _
        ByVal FormulaSupplier As FormulaSupplier _
    )
        m_ID = FormulaSupplier.ID
        m_Name = FormulaSupplier.Name

    End Sub

    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
            RaisePropertyChanged("ID")
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
            RaisePropertyChanged("Name")
        End Set
    End Property

    Public Property Selected() As Boolean
        Get
            Return m_Selected
        End Get
        Set(ByVal value As Boolean)

            m_Selected = value
            RaisePropertyChanged("Selected")

            ' Raised after PropertyChanged, so handlers read the new value; it fires on every
            ' assignment, even an unchanged one.
            RaiseEvent FormulaSupplierSelectionChanged()
        End Set
    End Property

    Private m_ID As Integer
    Private m_Name As String
    Private m_Selected As Boolean

    Public Event FormulaSupplierSelectionChanged()

End Class

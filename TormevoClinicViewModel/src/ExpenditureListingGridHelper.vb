' Wraps one accounting transaction as a read-only grid row that exposes its ID, date, amount,
' description and four level labels. The constructor looks up the level info once by the
' transaction's LevelInfoID. All four level properties read that cached object, so assigning
' Levelinfo changes every label. A flag fixed at construction chooses codes or names.
Imports System
Imports Tormevo.Model
Imports System.Collections.Generic
Imports Microsoft.Practices.Composite.Presentation.Events

Public Class ExpenditurelistingHelperClass
    Inherits ViewModelBase
    Private m_Trasaction As StateAccountingTransaction
    Private m_displaycodes As Boolean
    ''' <summary>
    ''' Must not be Nothing whenever a level property is read, since each one dereferences it.
    ''' </summary>
    Private m_Levelinfo As LevelInfo

    ''' <summary>
    ''' Transaction must not be Nothing, because its LevelInfoID is read here.
    ''' </summary>
    Public Sub New(ByVal Transaction As StateAccountingTransaction, ByVal displaycodes As Boolean)
        m_Trasaction = Transaction
        m_displaycodes = displaycodes
        m_Levelinfo = LevelInfo.GetLevelInfoByID(m_Trasaction.LevelInfoID)
    End Sub


    Public ReadOnly Property AccountingTransactionID As String
        Get
            Return If(m_Trasaction Is Nothing, Nothing, m_Trasaction.AccountingTransactionId)
        End Get
    End Property
    Public Property Levelinfo As LevelInfo
        Get
            Return Me.m_Levelinfo
        End Get
        Set(ByVal value As LevelInfo)
            Me.m_Levelinfo = value
        End Set
    End Property


    Public ReadOnly Property Level1Name As String
        Get
            ' A null or zero Level1ID gives an empty cell without touching Level1. Otherwise Code
            ' shows when displaycodes is True and Name when it is False. Levels 2 to 4 follow the
            ' same rule.
            If m_Levelinfo.Level1ID.GetValueOrDefault() <> 0 Then
                Return If(m_displaycodes, CType(m_Levelinfo.Level1, Level).Code, CType(m_Levelinfo.Level1, Level).Name)
            Else
                Return String.Empty
            End If
        End Get


    End Property
    Public ReadOnly Property Level2Name As String
        Get
            If m_Levelinfo.Level2ID.GetValueOrDefault() <> 0 Then
                Return If(m_displaycodes, CType(m_Levelinfo.Level2, Level).Code, CType(m_Levelinfo.Level2, Level).Name)
            Else
                Return String.Empty
            End If
        End Get


    End Property

    Public ReadOnly Property Level3Name As String
        Get
            If m_Levelinfo.Level3ID.GetValueOrDefault() <> 0 Then
                Return If(m_displaycodes, CType(m_Levelinfo.Level3, Level).Code, CType(m_Levelinfo.Level3, Level).Name)
            Else
                Return String.Empty
            End If
        End Get


    End Property

    Public ReadOnly Property Level4Name As String
        Get
            If m_Levelinfo.Level4ID.GetValueOrDefault() <> 0 Then
                Return If(m_displaycodes, CType(m_Levelinfo.Level4, Level).Code, CType(m_Levelinfo.Level4, Level).Name)
            Else
                Return String.Empty
            End If
        End Get

    End Property
    Public ReadOnly Property TransactionDate As Date?
        Get
            Return Me.m_Trasaction.TransactionDateTime
        End Get


    End Property
    Public ReadOnly Property Amount As Decimal
        Get
            ' The sign flips for display: a stored 250.00 shows as -250.00, and a stored -40 shows
            ' as 40.
            Return Decimal.Negate(Me.m_Trasaction.TransactionAmount)
        End Get


    End Property
    Public ReadOnly Property OtherData As String
        Get
            ' Yields the description as stored, Nothing included.
            Return If(Me.m_Trasaction.Description IsNot Nothing, Me.m_Trasaction.Description, Nothing)
        End Get


    End Property
End Class

''' <summary>
''' Composite event with an Object payload, so subscribers must cast what publishers send.
''' </summary>
Public Class FNS798ReportChangeEvent
    Inherits CompositePresentationEvent(Of Object)
End Class

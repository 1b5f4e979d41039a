' Exposes three edit commands for binding, each wrapping an edit handler in a RelayCommand whose
' can-execute check passes a per-command securable and the inverse of PageIsReadOnly to
' SecurityManager.HasAccess. It also declares delegate types for spinner display, row expansion
' and selection-change notifications.
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Printing
Imports System.Windows.Input
Imports System.Windows.Xps

Partial Public Class PrepareFamilyFoodInstruments
    Inherits ViewModelBase


    Public Delegate Sub DisplaySpinnerEventHandler(ByVal Display As Boolean)
    Public Delegate Sub ExpandedRowChangedEventHandler()
    Public Delegate Sub OnAttendeeSelectionChangedEventHandler()
    Public Delegate Sub OnIssueSelectionChangedEventHandler()

#Region "Commands"


    Public ReadOnly Property EditFamilyIssuanceDayCommand() As ICommand
        Get
            ' Each read of the property builds a fresh RelayCommand, and the lambda re-reads
            ' PageIsReadOnly on every can-execute query, so toggling read-only mode changes
            ' availability without rebuilding the command.
            Return New RelayCommand(AddressOf OnFamilyIssuanceDayEdit, Function() SecurityManager.HasAccess(Model.SecurableFDR.PrepareFamilyFoodInstrumentsEditFamilyDate, Not PageIsReadOnly))
        End Get
    End Property

    Public ReadOnly Property EditIssuanceFrequencyCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnIssuanceFrequencyEdit, Function() SecurityManager.HasAccess(Model.SecurableFDR.PrepareFamilyFoodInstrumentsEditFrequency, Not PageIsReadOnly))
        End Get
    End Property

    Public ReadOnly Property ChangeRxCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnChangeRx, Function() SecurityManager.HasAccess(Model.SecurableFDR.PrepareFamilyFoodInstrumentsChangeRx, Not PageIsReadOnly))
        End Get
    End Property

#End Region

End Class

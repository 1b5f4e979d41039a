' Holds two classes. EBTCardValidation is a set of shared checks that record errors on a
' ViewModelBase under the changed property's name. AlternateUnitOfMeasure is a view model for a
' popup that edits one alternate unit of measure against a chosen base unit. Each setter raises
' PropertyChanged and revalidates only its own field. SaveCommand then validates everything, saves
' a model, closes the popup, clears the fields and raises AlternateUOMSaved.
Imports System.ComponentModel
Imports System.Windows.Input
Imports Tormevo.Model
Public Class EBTCardValidation
    ''' <summary>
    ''' Method to validate EBT card number, used by multiple validations
    ''' </summary>
    Public Shared Sub ValidateCardNumber(ByVal view As ViewModelBase, ByVal eventArgs As PropertyChangedEventArgs, ByVal NewCardNumber As String)
        ' The checks run in order and stop at the first failure, so a call adds at most one error.
        ' For example, a number with the wrong length gets only the length message, even if its
        ' prefix is also wrong. The duplicate lookup runs only for numbers that pass every format
        ' check.
        If String.IsNullOrWhiteSpace(NewCardNumber) Then
            view.AddValidationError(eventArgs.PropertyName, StringTable.EBTCardIssuance.ValidationErrorMessages.CardNumber, MessageType.Erratum)
        ElseIf NewCardNumber.Length <> SystemConfiguration.Current.EbtCardNumberLength Then
            view.AddValidationError(eventArgs.PropertyName, String.Format(StringTable.EBTCardIssuance.ValidationErrorMessages.InvalidCardLength, SystemConfiguration.Current.EbtCardNumberLength), MessageType.Erratum)
        ElseIf Not NewCardNumber.StartsWith(SystemConfiguration.Current.EbtCardIssuerIdentificationNumbers) Then
            view.AddValidationError(eventArgs.PropertyName, String.Format(StringTable.EBTCardIssuance.ValidationErrorMessages.InvalidCardPrefix, SystemConfiguration.Current.EbtCardIssuerIdentificationNumbers), MessageType.Erratum)
        ElseIf Not CardIssuance.IsValidLuhnCheckDigit(NewCardNumber) Then
            view.AddValidationError(eventArgs.PropertyName, StringTable.EBTCardIssuance.ValidationErrorMessages.InValidCardNumber, MessageType.Erratum)
        ElseIf CardIssuance.IsCardNumberAlreadyUsed(NewCardNumber, Lookup.CardTypeAssociation.EBT) Then
            view.AddValidationError(eventArgs.PropertyName, StringTable.EBTCardIssuance.ValidationErrorMessages.IsDuplicateCardNumber, MessageType.Erratum)
        End If
    End Sub
    ''' <summary>
    ''' Method to validate a farmers market EBT card number
    ''' </summary>
    Public Shared Sub ValidateFarmersMarketCardNumber(ByVal view As ViewModelBase, ByVal eventArgs As PropertyChangedEventArgs, ByVal NewCardNumber As String)
        ' This follows the same chain as ValidateCardNumber, except that the required prefix comes
        ' from FMEBTIssuerID. The duplicate check still uses the EBT card type association.
        If String.IsNullOrWhiteSpace(NewCardNumber) Then
            view.AddValidationError(eventArgs.PropertyName, StringTable.EBTCardIssuance.ValidationErrorMessages.CardNumber, MessageType.Erratum)
        ElseIf NewCardNumber.Length <> SystemConfiguration.Current.EbtCardNumberLength Then
            view.AddValidationError(eventArgs.PropertyName, String.Format(StringTable.EBTCardIssuance.ValidationErrorMessages.InvalidCardLength, SystemConfiguration.Current.EbtCardNumberLength), MessageType.Erratum)
        ElseIf Not NewCardNumber.StartsWith(SystemConfiguration.Current.FMEBTIssuerID) Then
            view.AddValidationError(eventArgs.PropertyName, String.Format(StringTable.EBTCardIssuance.ValidationErrorMessages.InvalidCardPrefix, SystemConfiguration.Current.FMEBTIssuerID), MessageType.Erratum)
        ElseIf Not CardIssuance.IsValidLuhnCheckDigit(NewCardNumber) Then
            view.AddValidationError(eventArgs.PropertyName, StringTable.EBTCardIssuance.ValidationErrorMessages.InValidCardNumber, MessageType.Erratum)
        ElseIf CardIssuance.IsCardNumberAlreadyUsed(NewCardNumber, Lookup.CardTypeAssociation.EBT) Then
            view.AddValidationError(eventArgs.PropertyName, StringTable.EBTCardIssuance.ValidationErrorMessages.IsDuplicateCardNumber, MessageType.Erratum)
        End If
    End Sub
    ''' <summary>
    ''' Method to validate the deactivate reason of an EBT card
    ''' </summary>
    Public Shared Sub ValidateDeactivationReason(ByVal view As ViewModelBase, ByVal eventArgs As PropertyChangedEventArgs, ByVal Reason As Lookup.DeactivateReason)

        ' Only a missing reason is rejected; any selected reason passes.
        If Reason Is Nothing Then
            view.AddValidationError(eventArgs.PropertyName, StringTable.EBTCardDeactivation.ValidationErrorMessages.DeactivateReason, MessageType.Erratum)
        End If
    End Sub
    ''' <summary>
    ''' Method to validate the reason for replacing an EBT card
    ''' </summary>
    Public Shared Sub ValidateReplacementReason(ByVal view As ViewModelBase, ByVal eventArgs As PropertyChangedEventArgs, ByVal Reason As Lookup.DeactivateReason)

        If Reason Is Nothing Then
            ' The message comes from the IDCardIssuance string table, not the EBTCardDeactivation
            ' one used above.
            view.AddValidationError(eventArgs.PropertyName, StringTable.IDCardIssuance.DeactivateReasonRequired, MessageType.Erratum)
        End If
    End Sub
End Class

''' <summary>
''' Edits are held in private fields, and the setters validate as the user types. The popup closes
''' through OnSave or OnCancel, and both of them clear the fields.
''' </summary>
Public Class AlternateUnitOfMeasure
    Inherits ViewModelBase
    ''' <summary>
    ''' IsAnInsert is True when the ID was 0 before the save ran.
    ''' </summary>
    Public Event AlternateUOMSaved(ByVal ModelAlternateUOM As Model.AlternateUnitOfMeasure, ByVal IsAnInsert As Boolean)
    ''' <summary>
    ''' Zero means the record has not been saved; OnSave uses this to tell an insert from an update.
    ''' </summary>
    Private m_AlternateUOMID As Integer
    Private m_AlternateUOM As String
    Private m_ConversionFactor As Decimal
    Private m_SelectedUOMID As Integer
    ''' <summary>
    ''' Filled once by Initialize with wrappers around the configured units; the list is not rebuilt
    ''' later.
    ''' </summary>
    Private m_UOMVMs As List(Of Clinic.ViewModel.Lookup.UnitOfMeasure)
    Private m_ShowPopup As Boolean
    Public Sub New()
        Call Initialize()
    End Sub
    ''' <summary>
    ''' The fields are assigned directly, bypassing the setters, so building from a model raises no
    ''' change notifications and adds no validation errors.
    ''' </summary>
    Public Sub New(ByVal aUOM As Model.AlternateUnitOfMeasure)
        Call Initialize()
        With aUOM
            m_ConversionFactor = .ConversionFactor
            m_AlternateUOM = .AlternateUnitOfMeasureDesc
            m_SelectedUOMID = .ctUnitOfMeasureID
            m_AlternateUOMID = .ID
        End With
    End Sub
    Public ReadOnly Property UOMs As List(Of Lookup.UnitOfMeasure)
        Get
            Return m_UOMVMs
        End Get
    End Property
    Public Property SelectedUOMID() As Integer
        Get
            Return m_SelectedUOMID
        End Get
        Set(ByVal value As Integer)
            m_SelectedUOMID = value
            RaisePropertyChanged("SelectedUOMID")
            ' Errors for the selection are recorded under the key "UOMs", not "SelectedUOMID", so
            ' this validates that key to match the full Validate pass.
            Validate("UOMs")
        End Set
    End Property
    Public Property AlternateUOM As String
        Get
            Return m_AlternateUOM
        End Get
        Set(ByVal State As String)
            m_AlternateUOM = State
            RaisePropertyChanged("AlternateUOM")
            Validate("AlternateUOM")
        End Set
    End Property
    Public Property ConversionFactor() As Decimal
        Get
            Return m_ConversionFactor
        End Get
        Set(ByVal value As Decimal)
            m_ConversionFactor = value
            RaisePropertyChanged("ConversionFactor")
            Validate("ConversionFactor")
        End Set
    End Property
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    ''' <summary>
    ''' Wraps each unit from Configuration.Current.UnitOfMeasures in a new Lookup.UnitOfMeasure,
    ''' keeping the configured order.
    ''' </summary>
    Private Sub Initialize()
        With Tormevo.Model.Configuration.Current
            Dim tVMs As IList(Of Model.Lookup.UnitOfMeasure) = .UnitOfMeasures
            m_UOMVMs = New List(Of Lookup.UnitOfMeasure)
            For Each v In tVMs
                m_UOMVMs.Add(New Lookup.UnitOfMeasure(v))
            Next
        End With
    End Sub
    ''' <summary>
    ''' This writes the fields directly, so no PropertyChanged is raised and bound controls keep
    ''' their old values until they re-read. Nothing assigned to Decimal or Integer gives 0.
    ''' </summary>
    Private Sub ResetProperties()
        m_AlternateUOMID = 0
        m_ConversionFactor = Nothing
        m_AlternateUOM = ""
        m_SelectedUOMID = Nothing
    End Sub
    Private Sub OnSave(ByVal e As Object)
        If Validate() Then
            ' Captured before Save, because the ID is read back from the model afterwards.
            Dim IsNewAlternateUOM As Boolean = (m_AlternateUOMID = 0)
            Dim aAUOM As New Model.AlternateUnitOfMeasure With {.ID = m_AlternateUOMID, _
                                                .ConversionFactor = ConversionFactor, _
                                                .AlternateUnitOfMeasureDesc = AlternateUOM, _
                                                .ctUnitOfMeasureID = SelectedUOMID, _
                                                .IsActive = True}
            aAUOM.Save()
            m_AlternateUOMID = aAUOM.ID
            ' The popup closes and the fields are reset before the event fires. Handlers should
            ' use the event's model argument, not this view model's properties, which are already
            ' cleared.
            ShowPopup = False : ResetProperties()
            RaiseEvent AlternateUOMSaved(aAUOM, IsNewAlternateUOM)
        End If
    End Sub
    ''' <summary>
    ''' Validates the Properties
    ''' </summary>
    ''' <param name="PropertyName">Optionally only validate this property</param>
    ''' <returns>True if valid</returns>
    Private Function Validate(Optional ByVal PropertyName As String = "") As Boolean
        If PropertyName.Length = 0 Then
            ClearAllValidationErrors()
        Else
            ClearValidationErrors(PropertyName)
        End If
        Dim Passed As Boolean = True
        If PropertyName.Length = 0 Or PropertyName = "ConversionFactor" Then
            ' For a Decimal, Nothing compares equal to 0, so this rejects only zero; negative
            ' factors pass.
            If ConversionFactor = 0 OrElse ConversionFactor = Nothing Then
                AddValidationError("ConversionFactor", "A value is required in the Conversion field.", MessageType.Erratum)
                Passed = False
            End If
        End If
        If PropertyName.Length = 0 Or PropertyName = "AlternateUOM" Then
            If AlternateUOM Is Nothing OrElse AlternateUOM.Length = 0 Then
                AddValidationError("AlternateUOM", "The Alternate Unit of Measure field is required.", MessageType.Erratum)
                Passed = False
            End If
        End If
        If PropertyName.Length = 0 Or PropertyName = "UOMs" Then
            ' As above, Nothing equals 0 for an Integer, so only the unselected value 0 fails.
            If (SelectedUOMID = 0) OrElse (SelectedUOMID = Nothing) Then
                AddValidationError("UOMs", "A selection of the Unit of Measure is required.", MessageType.Erratum)
                Passed = False
            End If
        End If

        ' The summary is only switched on here, never off, so it stays visible after later passes
        ' succeed.
        If Not Passed Then IsValidationErrorSummaryVisible = True
        Return Passed
    End Function
    ''' <summary>
    ''' Discards the edits without saving and without raising AlternateUOMSaved.
    ''' </summary>
    Private Sub OnCancel(ByVal e As Object)
        ShowPopup = False : ResetProperties()
    End Sub
    ''' <summary>
    ''' Builds a model from the current values without validating them. Unlike OnSave, it leaves
    ''' IsActive unset.
    ''' </summary>
    Public Function GetModel() As Model.AlternateUnitOfMeasure
        Dim ModelAlternateUOM As New Model.AlternateUnitOfMeasure With {.ID = m_AlternateUOMID, _
                                                    .ConversionFactor = ConversionFactor, _
                                                    .AlternateUnitOfMeasureDesc = AlternateUOM, _
                                                    .ctUnitOfMeasureID = SelectedUOMID}
        Return ModelAlternateUOM
    End Function
    Public ReadOnly Property SaveCommand() As ICommand
        Get
            ' Each read of the property returns a new RelayCommand that wraps OnSave.
            Dim save As Action(Of Object) = AddressOf OnSave
            Return New RelayCommand(save)
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            ' Also builds a fresh command on each read, wrapping OnCancel.
            Dim cancel As Action(Of Object) = AddressOf OnCancel
            Return New RelayCommand(cancel)
        End Get
    End Property
End Class

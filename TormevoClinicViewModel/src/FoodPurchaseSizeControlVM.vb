' Backs a popup for entering a food purchase size, made up of a name and a conversion factor held
' as text. Each property setter validates its own field, marks the page dirty and notifies the
' view. Save reruns validation; if it passes, it raises OKCommand for the owner to handle, posts a
' status message and closes the popup. Cancel closes directly when nothing has changed. Otherwise
' it asks for confirmation: Yes saves, No discards and closes, and Cancel keeps the popup open.
Imports Tormevo.Model
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Lookup
Public Class FoodPurchaseSizeControlVM
    Inherits ViewModelBase

#Region "Private Fields"

    Private m_Name As String
    ''' <summary>
    ''' Held as a string so that invalid text can be kept and reported; Validate does the parsing.
    ''' </summary>
    Private m_ConversionFactor As String
    Private m_ShowPopup As Boolean


    Public Sub New()
        MyBase.New()
        ' Starts with no errors, so an empty popup is not flagged before the user types anything.
        ClearAllValidationErrors()
        HelpLink = Help.Define_Food_Purchase_Size
    End Sub

#End Region


#Region "Public Properties"


    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
            Validate("Name")
            Me.PageIsDirty = True
            RaisePropertyChanged("Name")

        End Set
    End Property

    Public Property ConversionFactor() As String
        Get
            Return m_ConversionFactor
        End Get
        Set(ByVal value As String)
            m_ConversionFactor = value
            Validate("ConversionFactor")
            Me.PageIsDirty = True
            RaisePropertyChanged("ConversionFactor")

        End Set
    End Property
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

#End Region


    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            ' A new command object is created each time this property is read.
            Return New RelayCommand(AddressOf OnPopupCancel)
        End Get
    End Property
    Private Sub OnPopupCancel(ByVal param As Object)
        If PageIsDirty Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Cancel", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf OnCancelConfirmation, False)
        Else
            ShowPopup = False
        End If
    End Sub
    Private Sub OnCancelConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)

        If Param.Result = MessageBoxResult.Yes Then
            ' Yes goes through the normal save, so if validation fails the popup stays open with
            ' the error summary.
            OnPopupSave(Nothing)

        ElseIf Param.Result = MessageBoxResult.No Then
            ' No discards the edits and closes the popup; any other result leaves the popup open.
            ClearAllValidationErrors()
            Me.ShowValidationErrorSummaryPopup = False
            PageIsDirty = False
            ShowPopup = False
        End If
    End Sub

    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnPopupSave)
        End Get
    End Property

    Private Sub OnPopupSave(ByVal param As Object)
        ClearAllValidationErrors()
        CheckPreSaveValidation()
        If IsValid Then
            ClearAllValidationErrors()
            ' OKCommand carries no data, so handlers read Name and ConversionFactor from this
            ' object before the popup closes.
            RaiseEvent OKCommand()
            PostStatusMessage(StringTable.FoodPurchaseSize.InformationalMessages.PurchaseSizeAdded, Events.StatusMessageTypeEnum.Informational)
            ShowPopup = False
        Else
            Me.IsValidationErrorSummaryVisible = True
        End If
    End Sub
    Public Event OKCommand()
    Public Overrides Sub CheckPreSaveValidation()
        Me.ClearAllValidationErrors()
        ' A field that was never validated, for example one never typed into, is assigned to
        ' itself so that its setter runs Validate; this also sets PageIsDirty.
        If Me.HasBeenValidated("Name") = False Then
            Name = m_Name
        End If
        If Me.HasBeenValidated("ConversionFactor") = False Then
            ConversionFactor = m_ConversionFactor
        End If

    End Sub
    Private Sub Validate(ByVal propertyName As String)
        Me.ClearValidationErrors(propertyName)
        If String.Equals(propertyName, "Name") Then
            If String.IsNullOrEmpty(Name) Then
                AddValidationError(propertyName, StringTable.FoodPurchaseSize.WeightConversionName, MessageType.Erratum)
            End If
        ElseIf String.Equals(propertyName, "ConversionFactor") Then
            If String.IsNullOrEmpty(ConversionFactor) Then
                AddValidationError(propertyName, StringTable.FoodPurchaseSize.ConversionFactor, MessageType.Erratum)
            ElseIf ConversionFactor IsNot Nothing Then
                Dim parsedFactor As Double
                ' Accepts text of at most 7 characters that parses to a value no greater than
                ' 99.9999 with at most four decimal places. For example, 12.3456 times 10000 is
                ' 123456, which leaves no remainder and passes; 1.23456 gives 12345.6 and fails;
                ' 123.5 fails the upper bound.
                If ConversionFactor.Length <= 7 AndAlso Double.TryParse(ConversionFactor, parsedFactor) AndAlso parsedFactor <= 99.9999 AndAlso Math.Round(parsedFactor * 10000, 3) Mod 1 = 0 Then

                Else
                    AddValidationError(propertyName, StringTable.FoodPurchaseSize.ConversionFactorInDecimal, MessageType.Erratum)
                End If


            End If
        End If
    End Sub

End Class

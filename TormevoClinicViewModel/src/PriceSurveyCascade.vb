' Backs a popup where the user chooses which vendors, grouped by geographic area, a price survey
' should cascade to. The constructor receives the area tree. The OK and Cancel commands report the
' outcome through the CascadeOkPressed and CancelButtonPressed events, and they close the popup by
' setting ShowPopup to False. The radio choice and VendorId drive check states across the tree:
' choosing "this survey only" clears every check, and any other choice or a new VendorId checks
' each vendor leaf whose VendorID matches. Cancel asks for confirmation only when the page is
' dirty and not read-only, and a Yes answer follows the same path as OK.
Imports Tormevo.Model
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Public Class PriceSurveyCascade
    Inherits ViewModelBase

#Region "Public Events"
    Public Event CancelButtonPressed()
    ''' <summary>
    ''' Raised by OnOk before ShowPopup is set to False, so handlers run while the popup flag is
    ''' still True.
    ''' </summary>
    Public Event CascadeOkPressed()
#End Region

#Region "Member Variables"

    Private m_PriceSurveyModel As Tormevo.Model.PriceSurvey
    Private m_VendorCascadeGeographicAreas As ObservableCollection(Of VendorCascadeGeographicArea)
#End Region

#Region "Construction"

    ''' <summary>
    ''' Assigned through the property so bindings get PropertyChanged; VendorId is still 0 here, so
    ''' no leaf is checked until VendorId or the radio option is set.
    ''' </summary>
    Public Sub New(ByVal VendorCascadeGeographicAreasList As ObservableCollection(Of VendorCascadeGeographicArea))
        VendorCascadeGeographicAreas = VendorCascadeGeographicAreasList
    End Sub
#End Region

#Region "Commands"

    Public ReadOnly Property OkCommand() As System.Windows.Input.ICommand    'ICommand is an Interface here in System.Windows.Input, related to XAML Namespace and Commands that can be used to command MVVM ViewModel changes from XAML pages.
        Get
            ' A new RelayCommand is built on every read; it holds nothing but the OnOk delegate,
            ' so each instance behaves the same.
            Return New RelayCommand(AddressOf OnOk)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand    'ICommand is an Interface here in System.Windows.Input, related to XAML Namespace and Commands that can be used to command MVVM ViewModel changes from XAML pages.
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
#End Region

#Region "Model Accessors"

    Private m_IsVendorListVisibleOnCascadePopup As Boolean

    Public Property VendorCascadeGeographicAreas() As ObservableCollection(Of VendorCascadeGeographicArea)
        Get
            Return m_VendorCascadeGeographicAreas
        End Get
        Set(ByVal value As ObservableCollection(Of VendorCascadeGeographicArea))
            m_VendorCascadeGeographicAreas = value
            RaisePropertyChanged("VendorCascadeGeographicAreas")
        End Set
    End Property

    Public Property IsVendorListVisibleOnCascadePopup() As Boolean
        Get
            Return m_IsVendorListVisibleOnCascadePopup
        End Get
        Set(ByVal value As Boolean)
            m_IsVendorListVisibleOnCascadePopup = value
            RaisePropertyChanged("IsVendorListVisibleOnCascadePopup")
        End Set
    End Property

    Private m_SelectRadioButtonThisSurveyOnly As Boolean
    ''' <summary>
    ''' Both branches change check states before PageIsDirty is set and before the notification, so
    ''' bound tree checkboxes update first. True clears every area and vendor; False only adds
    ''' checks for matching vendors and leaves other checks as they were. The page is marked dirty
    ''' even when the same value is assigned again.
    ''' </summary>
    Public Property SelectRadioButtonThisSurveyOnly() As Boolean
        Get
            Return m_SelectRadioButtonThisSurveyOnly
        End Get
        Set(ByVal value As Boolean)
            m_SelectRadioButtonThisSurveyOnly = value
            If value Then     'User shall only rely on single-vendor CheckBox selection rather than the radio button options.
                UncheckAllVendorsInTreeView()
            Else
                CheckmarkThisPriceSurveyVendorId()
            End If
            PageIsDirty = True
            RaisePropertyChanged("SelectRadioButtonThisSurveyOnly")
        End Set
    End Property

    Private m_NoVendorsToCascadeMessage As String
    Public Property NoVendorsToCascadeMessage() As String
        Get
            Return m_NoVendorsToCascadeMessage
        End Get
        Set(ByVal value As String)
            m_NoVendorsToCascadeMessage = value
            RaisePropertyChanged("NoVendorsToCascadeMessage")
        End Set
    End Property

    Private Sub UpdateDirtyFlag()
        PageIsDirty = True
    End Sub

    Private m_VendorId As Integer
    ''' <summary>
    ''' Setting VendorId only adds checks and never clears the previous match: changing 5 to 7
    ''' leaves vendor 5 checked and also checks vendor 7. Unlike the radio option, it does not mark
    ''' the page dirty.
    ''' </summary>
    Public Property VendorId() As Integer
        Get
            Return m_VendorId
        End Get
        Set(ByVal value As Integer)
            m_VendorId = value
            If VendorCascadeGeographicAreas IsNot Nothing Then CheckmarkThisPriceSurveyVendorId()
            RaisePropertyChanged("VendorId")
        End Set
    End Property

    Public ReadOnly Property VendorsToCascadeExist() As Boolean
        Get
            ' True only for a non-null collection that holds at least one area.
            Return VendorCascadeGeographicAreas IsNot Nothing AndAlso VendorCascadeGeographicAreas.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Inverse of VendorsToCascadeExist, for bindings that need a plain True when the tree is null
    ''' or empty.
    ''' </summary>
    Public ReadOnly Property VendorsToCascadeDontExist() As Boolean
        Get
            Return Not VendorsToCascadeExist
        End Get
    End Property

    Private m_ShowPopup As Boolean
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Private m_VendorWicId As String
    Public Property VendorWicId() As String
        Get
            Return m_VendorWicId
        End Get
        Set(ByVal value As String)
            m_VendorWicId = value
            RaisePropertyChanged("VendorWicId")
        End Set
    End Property

    ''' <summary>
    ''' With VendorWicId "W1" this returns "Apply to this vendor only (W1)."; a null or empty id
    ''' drops the parenthesised part.
    ''' </summary>
    Public ReadOnly Property ApplyToThisVendorMessage() As String
        Get
            If Not String.IsNullOrEmpty(VendorWicId) Then
                Return "Apply to this vendor only (" & VendorWicId & ")."
            Else
                Return "Apply to this vendor only."
            End If
        End Get
    End Property

    ''' <summary>
    ''' The command parameter is ignored; the event fires first, then the popup flag is cleared.
    ''' </summary>
    Private Sub OnOk(ByVal value As Object)
        RaiseEvent CascadeOkPressed()
        ShowPopup = False
    End Sub

    Private Sub OnCancel(ByVal NavigateTo As Object)   'Object is your View that someone wants to navigate to.
        ' The result defaults to No, so on a clean or read-only page no prompt is shown and the
        ' popup closes as a plain cancel.
        Dim bpSavedResults As MessageBoxResult = MessageBoxResult.No
        If PageIsDirty AndAlso Not PageIsReadOnly Then
            bpSavedResults = MessageBoxHelper.Ask(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNo)
        End If

        'SECOND STEP - After the modal message box from the previous step is finished
        OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(bpSavedResults))
    End Sub

    Private Sub OnCancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)

        ' No clears validation errors, hides the popup and raises CancelButtonPressed; Yes is
        ' treated exactly as OK. A YesNo box yields only these two results, so no other result
        ' reaches this point.
        If e.Result = MessageBoxResult.No Then
            ClearAllValidationErrors()
            ShowPopup = False
            RaiseEvent CancelButtonPressed()
        ElseIf e.Result = MessageBoxResult.Yes Then
            OnOk(Nothing)
        End If


    End Sub

    'Uncheck all selected <CheckBox> controls within treeview. 
    Private Sub UncheckAllVendorsInTreeView()
        ' Setting an area's IsChecked to False already pushes False to its vendors; the inner loop
        ' also clears every leaf explicitly, including any under an area whose flag was already
        ' False.
        If VendorCascadeGeographicAreas IsNot Nothing AndAlso VendorCascadeGeographicAreas.Count > 0 Then
            For Each vcga As VendorCascadeGeographicArea In VendorCascadeGeographicAreas
                vcga.IsChecked = False
                If vcga.VendorPriceSurveyCascades IsNot Nothing AndAlso vcga.VendorPriceSurveyCascades.Count > 0 Then

                    For Each vpsc As VendorPriceSurveyCascade In vcga.VendorPriceSurveyCascades
                        vpsc.IsChecked = False
                    Next

                End If
            Next
        End If

    End Sub

    'Check the VendorID associated with this Price Survey in the treeview.
    Private Sub CheckmarkThisPriceSurveyVendorId()
        ' Only ever sets True: leaves that don't match keep their state, and each area's own
        ' IsChecked flag is left unchanged. A VendorID that appears under several areas is checked
        ' in each of them.
        If VendorCascadeGeographicAreas IsNot Nothing AndAlso VendorCascadeGeographicAreas.Count > 0 Then
            For Each vcga As VendorCascadeGeographicArea In VendorCascadeGeographicAreas
                If vcga.VendorPriceSurveyCascades IsNot Nothing AndAlso vcga.VendorPriceSurveyCascades.Count > 0 Then
                    For Each vpsc As VendorPriceSurveyCascade In vcga.VendorPriceSurveyCascades
                        If vpsc.VendorID = VendorId Then vpsc.IsChecked = True  'This Vendor Price Survey has the only ID we want to check.
                    Next
                End If
            Next
        End If
    End Sub

#End Region


End Class

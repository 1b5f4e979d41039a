''' <summary>
''' Pop-up for choosing risk factors from a list of RiskContactDetailVM children. Its dirty state
''' combines its own flag with the dirty flags of those children. OK raises OnRiskCodeAdded when
''' anything is dirty, clears every flag and hides the pop-up. Cancel asks first when anything is
''' dirty: Yes behaves like OK and No just hides the pop-up. Adding marks as selected the child
''' whose risk factor belongs to the code chosen in the dropdown, then runs OK.
''' </summary>
Public Class SelectRiskFactors
    Inherits ViewModelBase

#Region "Events"
    Public Event OnRiskCodeAdded()
#End Region

#Region "Fields"
    ''' <summary>
    ''' This starts as an empty RiskCode rather than Nothing, so OnAddRiskFactor passes its Nothing
    ''' check until the dropdown assigns Nothing.
    ''' </summary>
    Private m_SelectedDropDownRiskCode As New Tormevo.Model.RiskCode

    Private m_DropDownAvailableRiskCodeList As Framework.ThreadSafeObservableCollection(Of Tormevo.Model.RiskCode)


    ''' <summary>
    ''' This must be assigned before PageIsDirty is written, because the setter loops over it.
    ''' </summary>
    Private m_AvailableRiskContactDetailsList As Framework.ThreadSafeObservableCollection(Of RiskContactDetailVM)

    Private m_ShowPopup As Boolean

#End Region

#Region "Properties"

    Public Property SelectedDropDownRiskCode() As Model.RiskCode
        Get
            Return m_SelectedDropDownRiskCode
        End Get
        Set(ByVal value As Model.RiskCode)
            m_SelectedDropDownRiskCode = value
            RaisePropertyChanged("SelectedDropDownRiskCode")
        End Set
    End Property

    Public Property DropDownAvailableRiskCodeList() As Framework.ThreadSafeObservableCollection(Of Model.RiskCode)
        Get
            Return m_DropDownAvailableRiskCodeList
        End Get
        Set(ByVal value As Framework.ThreadSafeObservableCollection(Of Model.RiskCode))
            m_DropDownAvailableRiskCodeList = value
            RaisePropertyChanged("DropDownAvailableRiskCodeList")
        End Set
    End Property

    Public Property AvailableRiskContactDetailsList() As Framework.ThreadSafeObservableCollection(Of RiskContactDetailVM)
        Get
            Return m_AvailableRiskContactDetailsList
        End Get
        Set(ByVal value As Framework.ThreadSafeObservableCollection(Of RiskContactDetailVM))
            m_AvailableRiskContactDetailsList = value
            RaisePropertyChanged("AvailableRiskContactDetailsList")
        End Set
    End Property

    'True When using this page as a pop-up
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
    ''' Overloads hides the base property rather than overriding it, so code that holds this object
    ''' as a ViewModelBase reads only the base flag.
    ''' </summary>
    Public Overloads Property PageIsDirty() As Boolean
        Get

            ' For example, with the base flag False and one of three children dirty, the result is
            ' True.
            If MyBase.PageIsDirty Then
                Return True
            End If

            If AvailableRiskContactDetailsList Is Nothing OrElse AvailableRiskContactDetailsList.Count = 0 Then
                Return False
            End If

            'Check the childs for Dirty
            Return AvailableRiskContactDetailsList.Where(Function(_Item) _Item.PageIsDirty).Any

        End Get
        Set(ByVal value As Boolean)
            ' Writing False clears the base flag and every child's flag. This is how OnPopUpOkay
            ' resets the whole pop-up after raising its event.
            MyBase.PageIsDirty = value

            'propigate value down to children, don't check for nulls here
            For Each ietm In AvailableRiskContactDetailsList
                ietm.PageIsDirty = value
            Next

        End Set
    End Property


#End Region

#Region "Methods"

    Private Sub OnPopUpOkay(ByVal NavigateTo As Object)
        ' The event is raised only when something changed, but the pop-up closes either way.
        If PageIsDirty Then
            RaiseEvent OnRiskCodeAdded()
            PageIsDirty = False
        End If
        ShowPopup = False
    End Sub

    Private Sub OnPopUpCancel(ByVal NavigateTo As Object)

        If PageIsDirty Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf OnCancelConfirmation, False)
        Else
            ' When nothing changed, a No result is simulated so that closing goes through the same
            ' handler as the prompt.
            Dim ButtonPressed As MessageBoxButtonPressedEventArgs = New MessageBoxButtonPressedEventArgs(MessageBoxResult.No)
            OnCancelConfirmation(ButtonPressed)
        End If

    End Sub

    'Select the risk factor of the chosen Risk Code and close the pop-up
    Private Sub OnAddRiskFactor(ByVal NavigateTo As Object)
        If SelectedDropDownRiskCode IsNot Nothing Then
            ' This picks the first child whose risk factor has the chosen code's ID. If none
            ' matches, nothing is selected, and OnPopUpOkay raises the event only if some flag is
            ' already dirty.
            Dim R = (From RCDVM In AvailableRiskContactDetailsList
                     Where RCDVM.RiskFactor.RiskCode.ID = SelectedDropDownRiskCode.ID
                     Select RCDVM).FirstOrDefault()
            If R IsNot Nothing Then
                R.IsSelected = True
            End If

            'Close and save the Pop-up dialog.
            OnPopUpOkay(Nothing)
        End If


    End Sub

    'Handles the result of the message box
    Private Sub OnCancelConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)
        ' A Cancel result matches neither branch, so the pop-up stays open.
        If Param.Result = MessageBoxResult.Yes Then 'save
            OnPopUpOkay(Nothing)
        ElseIf Param.Result = MessageBoxResult.No Then 'cancel 
            ShowPopup = False
        End If

    End Sub


#End Region

#Region "Commands"
    'Command to save and close the dialog
    Public ReadOnly Property PopUpOkayCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnPopUpOkay)
        End Get
    End Property

    ''' <summary>Command to cancel changes in the pop-up</summary>
    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnPopUpCancel)
        End Get
    End Property

    'Command to add the selected risk code
    Public ReadOnly Property AddRiskFactorCommand() As System.Windows.Input.ICommand
        Get
            ' This command can run only while the page is not read-only; the OK and Cancel
            ' commands have no such condition.
            Return New RelayCommand(AddressOf OnAddRiskFactor, Function() Not PageIsReadOnly)
        End Get
    End Property


#End Region


End Class

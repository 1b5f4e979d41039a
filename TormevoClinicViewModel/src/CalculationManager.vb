Imports System.Text

Public Class CalculationManager
    Inherits ViewModelBase

    ''' <summary>
    ''' The various mathematical functions
    ''' </summary>
    ''' <remarks>These need to match the seeded ctAlgorithmFunctionID.ID</remarks>
    Public Enum Functions
        Round = 1
        Upper = 2
        Lower = 3
        Max = 4
        Min = 5
        Coalesce = 6
    End Enum

    ''' <summary>
    ''' The various mathematical operators operators
    ''' </summary>
    ''' <remarks>These need to match the seeded ctAlgorithmOperatorID.ID</remarks>
    Public Enum Operators
        Plus = 1
        Minus = 2
        Multiply = 3
        Divide = 4
        Modulo = 5
        LeftParenthesis = 6
        RightParenthesis = 7
        Comma = 8
        Percentage = 9
    End Enum

#Region " Fields and Properties "

#Region "My Items"

    ' Exists simply to satisfy the combobox. The actual value is stored in the model
    Private m_Domains As Dictionary(Of Integer, String)
    ''' <summary>
    ''' List of calculation domains to show in the combo box
    ''' </summary>
    ''' <value>the dictionary of calculation domains</value>
    ''' <returns>the dictionary of calculation domains</returns>
    Public ReadOnly Property Domains As Dictionary(Of Integer, String)
        Get
            ' The dictionary is built once and cached.
            If m_Domains Is Nothing Then
                ' Exists simply to satisfy the combobox. The actual value is stored in the model
                m_Domains = Model.Configuration.Current.AlgorithmDomains.ToDictionary(Function(e As Model.Lookup.AlgorithmDomain) e.ID, Function(e As Model.Lookup.AlgorithmDomain) e.Name)
            End If

            ' EBT if enabled, remove EBT from calculation interface
            If Model.SystemConfiguration.Current.IsEBTEnabled Then
                ' Runs on every read while EBT is enabled, but only the first read finds key
                ' 1. When no entry has key 1, the default pair has key 0, and Remove is called
                ' with 0. Remove returns False rather than throwing when the key is absent.
                Dim eligibleItem = m_Domains.FirstOrDefault(Function(_item) _item.Key = 1)
                m_Domains.Remove(eligibleItem.Key)
            End If

            Return m_Domains
        End Get
    End Property

    Private m_SelectedDomainID As Integer
    ''' <summary>
    ''' ID of the calculation domain selected with a combo box
    ''' </summary>
    ''' <value>Integer value of the selected calculation domain ID</value>
    ''' <returns>The selected calculation domain ID</returns>
    Public Property SelectedDomainID As Integer
        Get
            Return m_SelectedDomainID
        End Get
        Set(ByVal value As Integer)
            ' The same deferral as for the algorithm selection applies here. The requested
            ' domain is held in DomainIDChange, and OnDomainChanged applies it only on Yes.
            If PageIsDirty Then

                ' Set private variable holding the domain which the user wants to change to.
                DomainIDChange = value

                ShowMessageBox(StringTable.CalculationManager.Questions.ChangeCalculationTypeLoseChanges _
                                , "Discard Changes?" _
                                , MessageBoxButton.YesNo _
                                , MessageBoxImage.Question _
                                , AddressOf OnDomainChanged _
                                , True)

            Else
                m_SelectedDomainID = value

                ' Placeholders and names must be loaded before SelectedAlgorithmID is
                ' assigned. That setter and AddFormulaItem look up the ID in AlgorithmNames.
                Placeholders = LoadPlaceholders(DirectCast(SelectedDomainID, Model.Lookup.AlgorithmDomain.Domain))

                AlgorithmNames = LoadCalculations(DirectCast(SelectedDomainID, Model.Lookup.AlgorithmDomain.Domain))

                ' Select the first item after the sort
                SelectedAlgorithmID = (From _Name As KeyValuePair(Of Integer, String) In AlgorithmNames
                                       Order By _Name.Value
                                       Select _Name.Key).FirstOrDefault

                RaisePropertyChanged("SelectedDomainID")
            End If
        End Set
    End Property

    Private m_DomainSelectionVisible As Boolean = True
    ''' <summary>
    ''' The visibility of the calculation domain combo box
    ''' </summary>
    ''' <returns>Boolean value indicating whether or not the calculation domain combo box is visible</returns>
    Public Property DomainSelectionVisible As Boolean
        Get
            Return m_DomainSelectionVisible
        End Get
        Private Set(ByVal value As Boolean)
            m_DomainSelectionVisible = value
        End Set
    End Property

#End Region

#Region "Blood Pressure Items"

    ''' <summary>
    ''' Available algorithm names
    ''' </summary>
    ''' <value>Dictionary of algorithm names available to the app user</value>
    ''' <returns>All algorithm names available to the app user</returns>
    Public ReadOnly Property Algorithms As IOrderedEnumerable(Of KeyValuePair(Of Integer, String))
        Get
            ' The names are re-sorted on every read, so the list stays alphabetical after
            ' entries are added or removed.
            Return AlgorithmNames.OrderBy(Function(e As KeyValuePair(Of Integer, String)) e.Value)
        End Get
    End Property

    Private m_AlgorithmNames As Dictionary(Of Integer, String)
    ''' <summary>
    ''' Available algorithm names
    ''' </summary>
    ''' <value>Dictionary of algorithm names available to the app user</value>
    ''' <returns>All algorithm names available to the app user</returns>
    Private Property AlgorithmNames As Dictionary(Of Integer, String)
        Get
            Return m_AlgorithmNames
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            m_AlgorithmNames = value
            ' The view binds to the sorted Algorithms projection, so that name is raised
            ' rather than AlgorithmNames.
            RaisePropertyChanged("Algorithms")
        End Set
    End Property

    ''' <summary>
    ''' The algorithm to create or edit
    ''' </summary>
    ''' <value>The selected algorithm</value>
    Private Property SelectedAlgorithm As Model.Algorithm
        Get
            Return m_SelectedAlgorithm
        End Get
        Set(ByVal value As Model.Algorithm)
            ' Every switch, including to Nothing, empties both history stacks, rebuilds
            ' Formula from the stored stack and replaces the comment view model. Undo cannot
            ' cross from one algorithm into another.
            m_SelectedAlgorithm = value

            ' Always clear the stacks (undo/redo) when switching algorithms
            UndoStack.Clear()
            RedoStack.Clear()

            ' Populate the view model and comments if there is a selected algorithm
            Me.Formula = If(value IsNot Nothing,
                            New Framework.ThreadSafeObservableCollection(Of InfixFormulaItem)(ConvertDataToView(value.AlgorithmStack)),
                            Nothing)

            LoadComments()
        End Set
    End Property
    Private m_SelectedAlgorithm As Model.Algorithm

    Private m_SelectedAlgorithmID As Integer
    ''' <summary>
    ''' ID of the Alogrithm selected with a combo box
    ''' </summary>
    ''' <value>Integer value of the selected Algorithm ID</value>
    ''' <returns>Integer value of the selected Algorithm ID</returns>
    Public Property SelectedAlgorithmID As Integer
        Get
            Return m_SelectedAlgorithmID
        End Get
        Set(ByVal value As Integer)
            ' While the page is dirty, the requested ID is only stashed and the backing field
            ' keeps the old value. OnAlgorithmChanged applies or rejects it after the user
            ' answers.
            If PageIsDirty Then

                AlgorithmIDChange = value

                ShowMessageBox(StringTable.CalculationManager.Questions.ChangeCalculationLoseChanges _
                               , "Discard Changes?" _
                               , MessageBoxButton.YesNo _
                               , MessageBoxImage.Question _
                               , AddressOf OnAlgorithmChanged _
                               , True)

            Else

                m_SelectedAlgorithmID = value
                ' Selecting any saved algorithm discards the temporary key 0 entry left by a
                ' new, unsaved name. And evaluates both operands, so ContainsKey runs even
                ' when the ID is 0.
                If m_SelectedAlgorithmID <> 0 And AlgorithmNames.ContainsKey(0) Then
                    AlgorithmNames.Remove(0)
                    RaisePropertyChanged("Algorithms")
                End If
                ' IDs of 0 or below leave no algorithm selected. The Formula setter then turns
                ' the Nothing into an empty collection.
                SelectedAlgorithm = If(SelectedAlgorithmID > 0, Model.Algorithm.GetByID(SelectedAlgorithmID), Nothing)
                Me.AuditDetails = If(SelectedAlgorithm Is Nothing, New AuditDetails, New AuditDetails With {.CreatedByAppUserID = SelectedAlgorithm.CreatedByAppUserID, _
                                                                                                                  .CreatedDate = SelectedAlgorithm.CreatedDate, _
                                                                                                                  .LastModifiedByAppUserID = SelectedAlgorithm.LastModifiedByAppUserID, _
                                                                                                                  .LastModifiedDate = SelectedAlgorithm.LastModifiedDate})

                RaisePropertyChanged("SelectedAlgorithmID", "DeleteAlgorithmButtonEnabled")

            End If
        End Set
    End Property

    ''' <summary>
    ''' Enable DeleteAlgorithmButtonEnabled after selecting an Algorithm
    ''' </summary>
    ''' <returns>a boolean of ID larger than 0</returns>
    Public ReadOnly Property DeleteAlgorithmButtonEnabled As Boolean
        Get
            ' 0 is the unsaved new algorithm and cannot be deleted.
            Return SelectedAlgorithmID > 0
        End Get
    End Property

    Private m_AlgorithmNamesVisible As Boolean = True
    ''' <summary>
    ''' The visibility of the algorithm module combo box
    ''' </summary>
    ''' <returns>Boolean value indicating whether or not the algorithm module combo box is visible</returns>
    Public Property AlgorithmNamesVisible As Boolean
        Get
            Return m_AlgorithmNamesVisible
        End Get
        Private Set(ByVal value As Boolean)
            m_AlgorithmNamesVisible = value
            RaisePropertyChanged("AlgorithmNamesVisible")
        End Set
    End Property

    Private m_Placeholders As Dictionary(Of Integer, String)
    ''' <summary>
    ''' The algorithm placeholder names
    ''' </summary>
    ''' <value>The algorithm placeholder names</value>
    ''' <returns>The sorted dictionary of placeholders names and placeholder identifiers</returns>
    Public Property Placeholders As Dictionary(Of Integer, String)
        Get
            Return m_Placeholders
        End Get
        Private Set(ByVal value As Dictionary(Of Integer, String))
            m_Placeholders = value
            RaisePropertyChanged("Placeholders")
        End Set
    End Property

    Private m_Operand As Decimal?
    ''' <summary>
    ''' The operand to be added as an Algorithm stack item
    ''' </summary>
    ''' <value>Decimal value of the operand text box</value>
    ''' <returns>Decimal value of the operand text box</returns>
    Public Property Operand As Decimal?
        Get
            Return m_Operand
        End Get
        Set(ByVal value As Decimal?)
            m_Operand = value
            RaisePropertyChanged("Operand")
        End Set
    End Property

    ''' <summary>
    ''' Name entry view model
    ''' </summary>
    ''' <value>The name entry view model</value>
    Public Property NameEntryPopup As NameEntry
        Get
            Return m_NameEntryPopup
        End Get
        Private Set(ByVal value As NameEntry)
            m_NameEntryPopup = value
            RaisePropertyChanged("NameEntryPopup")
        End Set
    End Property
    Private m_NameEntryPopup As NameEntry

    Private m_Formula As Framework.ThreadSafeObservableCollection(Of InfixFormulaItem)
    ''' <summary>
    ''' The formula shown and changed in the view
    ''' </summary>
    ''' <value>The infix formula that is edited with this view model</value>
    Public Property Formula As Framework.ThreadSafeObservableCollection(Of InfixFormulaItem)
        Get
            Return m_Formula
        End Get
        Set(ByVal value As Framework.ThreadSafeObservableCollection(Of InfixFormulaItem))
            m_Formula = If(value Is Nothing, New Framework.ThreadSafeObservableCollection(Of InfixFormulaItem), value)
            RaisePropertyChanged("Formula")
        End Set
    End Property

    ''' <summary>
    ''' The stack used for performing the undos
    ''' </summary>
    Private UndoStack As New Stack(Of List(Of InfixFormulaItem))

    ''' <summary>
    ''' The stack used for performing the redos
    ''' </summary>
    Private RedoStack As New Stack(Of List(Of InfixFormulaItem))

    Private m_ThreadedCommentsVM As ThreadedComments
    ''' <summary> The view model for all comments related to this Algorithm.
    ''' Encapsulates the full comment thread for the view. </summary>
    ''' <value>The comment thread view model.</value>
    Public Property ThreadedCommentsVM As ThreadedComments
        Get
            Return m_ThreadedCommentsVM
        End Get
        Private Set(ByVal value As ThreadedComments)
            m_ThreadedCommentsVM = value
            RaisePropertyChanged("ThreadedCommentsVM")
        End Set
    End Property

    Public Overrides Property PageIsDirty As Boolean
        Get
            ' The page counts as dirty when either the formula or the comment thread has
            ' unsaved changes. The setter only touches the base flag, so comment changes are
            ' cleared by dropping or replacing ThreadedCommentsVM.
            Return If(ThreadedCommentsVM IsNot Nothing, (ThreadedCommentsVM.PageIsDirty Or MyBase.PageIsDirty), MyBase.PageIsDirty)
        End Get

        Set(value As Boolean)
            MyBase.PageIsDirty = value
        End Set
    End Property

    ''' <summary>
    ''' Audit details for created/last modified by/on
    ''' </summary>
    ''' <value>Properties of this type are publicly gettable and privately settable.</value>
    ''' <returns>An AuditDetails object containing the needed properties from the selected assessment segment.</returns>
    ''' <remarks>This object is not populated when creating a new entity. The object is only populated after 
    ''' making a selection, not after saving.</remarks>
    Public Property AuditDetails As AuditDetails
        Get
            Return m_AuditDetails
        End Get
        Private Set(value As AuditDetails)
            m_AuditDetails = value
            RaisePropertyChanged("AuditDetails")
        End Set
    End Property
    Private m_AuditDetails As AuditDetails

#Region " Comments Javascript Command Properties "

    Private Property DomainIDChange As Integer

    Private Property AlgorithmIDChange As Integer

#End Region ' " Comments Javascript Command Properties "

#End Region ' "Blood Pressure Items"

#End Region ' " Fields and Properties "

#Region " Commands "

    ''' <summary>
    ''' Create a new algorithm
    ''' </summary>
    ''' <returns>An instance of a RelayCommand object that performs the NewAlgorithm procedure.</returns>
    Public ReadOnly Property NewAlgorithmCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnNewAlgorithm, Function() Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>
    ''' Delete a algorithm
    ''' </summary>
    ''' <returns>An instance of a RelayCommand object that performs the DeleteAlgorithm procedure.</returns>
    Public ReadOnly Property DeleteAlgorithmCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnDeleteAlgorithm, Function() Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>
    ''' Remove the last item from the stack and put it on the redo stack
    ''' </summary>
    ''' <returns>An instance of a RelayCommand object that performs the Undo procedure.</returns>
    Public ReadOnly Property UndoCommand As System.Windows.Input.ICommand
        Get
            ' Undo and redo are enabled only while their stacks hold snapshots. The commands
            ' are rebuilt on every read, so CanExecute always sees the current stacks.
            Return New RelayCommand(AddressOf OnUndo, Function() UndoStack IsNot Nothing AndAlso UndoStack.Count > 0)
        End Get
    End Property

    ''' <summary>
    ''' Remove the last item from the redo stack and put it back on the formula
    ''' </summary>
    ''' <returns>An instance of a RelayCommand object that performs the Redo procedure.</returns>
    Public ReadOnly Property RedoCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnRedo, Function() RedoStack IsNot Nothing AndAlso RedoStack.Count > 0)
        End Get
    End Property

    ''' <summary>
    ''' Free the formula
    ''' </summary>
    ''' <returns>An instance of a RelayCommand object that performs the Clear procedure.</returns>
    Public ReadOnly Property ClearCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnClear, Function() Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>
    ''' Save the algorithm changes
    ''' </summary>
    ''' <returns>An instance of a RelayCommand object that performs the Save procedure.</returns>
    Public ReadOnly Property SaveAsCommand As System.Windows.Input.ICommand
        Get
            ' Save As is offered only for an algorithm already stored (ID > 0) that has at
            ' least one formula token.
            Return New RelayCommand(AddressOf OnSaveAs _
                                    , Function() Formula IsNot Nothing _
                                    AndAlso Formula.Count > 0 _
                                    AndAlso SelectedAlgorithm IsNot Nothing _
                                    AndAlso SelectedAlgorithm.ID > 0 _
                                    AndAlso Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>
    ''' Save the algorithm changes
    ''' </summary>
    ''' <returns>An instance of a RelayCommand object that performs the Save procedure.</returns>
    Public ReadOnly Property SaveCommand As System.Windows.Input.ICommand
        Get
            ' Save needs a non-empty formula and pending changes, which includes unsaved
            ' comments through PageIsDirty.
            Return New RelayCommand(AddressOf OnSave _
                                    , Function() Formula IsNot Nothing _
                                    AndAlso Formula.Count > 0 _
                                    AndAlso PageIsDirty _
                                    AndAlso Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>
    ''' Cancel changes
    ''' </summary>
    ''' <returns>An instance of a RelayCommand object that performs the Cancel procedure.</returns>
    Public ReadOnly Property CancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' Add an item to the formula stack
    ''' </summary>
    ''' <returns>An instance of a RelayCommand object that performs the Placeholder procedure.</returns>
    Public ReadOnly Property PlaceholderCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnPlaceholder, Function() Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>
    ''' Add an item to the formula stack
    ''' </summary>
    ''' <returns>An instance of a RelayCommand object that performs the Operand procedure.</returns>
    Public ReadOnly Property OperandCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnOperand, Function() Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>
    ''' Add an item to the formula stack
    ''' </summary>
    ''' <returns>An instance of a RelayCommand object that performs the OnOperator procedure.</returns>
    Public ReadOnly Property OperatorCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnOperator, Function() Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>
    ''' Add an item to the formula stack
    ''' </summary>
    ''' <returns>An instance of a RelayCommand object that performs the OnFunction procedure.</returns>
    Public ReadOnly Property FunctionCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnFunction, Function() Not PageIsReadOnly)
        End Get
    End Property

#End Region ' " Commands "

#Region " Constructor "

    ''' <summary>
    ''' Initializes a new instance of the <see cref="CalculationManager" /> class.
    ''' </summary>
    Public Sub New()
        ' The default domain is the first configured domain. It is read from the
        ' configuration, not from the Domains list.
        SelectedDomainID = (From e As Model.Lookup.AlgorithmDomain
                            In Model.Configuration.Current.AlgorithmDomains
                            Select e.ID).FirstOrDefault

        Me.HelpLink = Help.Manage_Calculations
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="CalculationManager" /> class.
    ''' </summary>
    ''' <param name="domainID">The domain ID</param>
    Public Sub New(ByVal domainID As Global.Tormevo.Model.Lookup.AlgorithmDomain.Domain)
        SelectedDomainID = domainID
        ' Callers that fix the domain hide the domain selector. This flag is only set in
        ' constructors.
        DomainSelectionVisible = False
        Me.HelpLink = Help.Manage_Calculations
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="CalculationManager" /> class.
    ''' </summary>
    ''' <param name="domainID">The domain ID</param>
    ''' <param name="calculationID">The calculation ID</param>
    Public Sub New(ByVal domainID As Global.Tormevo.Model.Lookup.AlgorithmDomain.Domain, _
                   ByVal calculationID As Integer)

        ' The domain must be set first because its setter reloads the algorithm list and
        ' selects the first name. Setting the calculation afterward overrides that choice.
        SelectedDomainID = domainID
        SelectedAlgorithmID = calculationID
        DomainSelectionVisible = False
        Me.HelpLink = Help.Manage_Calculations
    End Sub

    ''' <summary>
    ''' Load the placeholders for this type of algorithm
    ''' </summary>
    ''' <param name="domainID">The domain ID of the requested algorithm</param>
    Private Shared Function LoadPlaceholders(ByVal domainID As Model.Lookup.AlgorithmDomain.Domain) As Dictionary(Of Integer, String)
        ' Only placeholders for the given domain are kept, in DisplayOrder. ToDictionary
        ' throws if two share an ID.
        Return (From _Placeholder As Model.Lookup.AlgorithmPlaceholder _
                In Model.Configuration.Current.AlgorithmPlaceholders _
                Where _Placeholder.ctAlgorithmDomainID = domainID _
                Order By _Placeholder.DisplayOrder).ToDictionary(Function(e As Model.Lookup.AlgorithmPlaceholder) e.ID _
                                                                 , Function(e As Model.Lookup.AlgorithmPlaceholder) e.Name)
    End Function

    ''' <summary>
    ''' Load the calculations for thos type of algorithm
    ''' </summary>
    ''' <param name="domainID">The domain ID of the requested algorithm</param>
    Private Shared Function LoadCalculations(ByVal domainID As Model.Lookup.AlgorithmDomain.Domain) As Dictionary(Of Integer, String)
        Return Model.Algorithm.GetNamesByAlgorithmDomainID(domainID)
    End Function

#End Region ' " Constructor "

#Region " Command Handlers "

    ''' <summary>
    ''' Add a placeholder to the formula
    ''' </summary>
    Private Sub OnPlaceholder(o As Object)
        AddFormulaItem(New InfixFormulaItem(InfixFormulaItem.FormulaItemType.Placeholder, CInt(o)))
    End Sub

    ''' <summary>
    ''' Add an operand to the formula
    ''' </summary>
    Private Sub OnOperand(o As Object)

        Const MaxDigits = 9

        If Operand.HasValue Then

            ClearErrors()

            ' The whole part may have at most ten digits. For example, 9999999999.5 floors to
            ' 9999999999 and is accepted, while 10000000000 is rejected. Abs after Floor means
            ' -2.5 is checked as 3.
            If Math.Abs(Decimal.Floor(Operand.Value)) > 9999999999D Then
                AddValidationError("Operand", StringTable.CalculationManager.Errors.OperandTooLong, MessageType.Informational)
                IsValidationErrorSummaryVisible = True
            Else
                ' Any value that changes when rounded to nine places has too many decimals.
                ' For example, 1.1234567891 becomes 1.123456789 and is rejected.
                If Math.Round(Operand.Value, MaxDigits) <> Operand.Value Then
                    AddValidationError("Operand", StringTable.CalculationManager.Errors.OperandDecimalTooLong, MessageType.Informational)
                    IsValidationErrorSummaryVisible = True
                Else

                    AddFormulaItem(New InfixFormulaItem(InfixFormulaItem.FormulaItemType.Operand, Operand.Value))
                    ' The entry is cleared only after a successful add, so a rejected value
                    ' stays in the box for correction.
                    Operand = Nothing

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Add an operator to the formula
    ''' </summary>
    Private Sub OnOperator(o As Object)
        AddFormulaItem(New InfixFormulaItem(InfixFormulaItem.FormulaItemType.Operator, CInt(o)))
    End Sub

    ''' <summary>
    ''' Add a function to the formula
    ''' </summary>
    ''' <param name="o">The function</param>
    Private Sub OnFunction(o As Object)
        AddFormulaItem(New InfixFormulaItem(InfixFormulaItem.FormulaItemType.Function, CInt(o)))
    End Sub

    ''' <summary>
    ''' Move the last item on the formula into the redo stack
    ''' </summary>
    Private Sub OnUndo(ByVal o As Object)

        ' Undo and redo swap whole formula snapshots, not single items. The current formula
        ' goes onto the opposite stack before the popped snapshot replaces it.
        ClearErrors()

        ' Put the current formula on the stack
        Me.RedoStack.Push((Me.Formula.ToList))

        ' Displayed formula is now the last item on the undo stack
        Me.Formula = New Framework.ThreadSafeObservableCollection(Of InfixFormulaItem)(Me.UndoStack.Pop())

    End Sub

    ''' <summary>
    ''' Move the last item on the the redo stack back into the formula
    ''' </summary>
    Private Sub OnRedo(ByVal o As Object)

        ClearErrors()

        ' Put the current formula on the stack
        Me.UndoStack.Push((Me.Formula.ToList))

        ' Displayed formula is now the last item on the redo stack
        Me.Formula = New Framework.ThreadSafeObservableCollection(Of InfixFormulaItem)(Me.RedoStack.Pop())

    End Sub

    ''' <summary>
    ''' Clear current formula out
    ''' </summary>
    Private Sub OnClear(ByVal o As Object)

        ClearErrors()

        ' Clear out the redo stack
        Me.RedoStack.Clear()

        ' Put the current formula on the stack so that it can be undone
        Me.UndoStack.Push((Me.Formula.ToList))

        ' Clear the display as well as any selection
        Me.Formula = Nothing

        PageIsDirty = True

    End Sub

    ''' <summary>
    ''' Algorithm name entry screen
    ''' </summary>
    Private Sub OnSaveAs(ByVal o As Object)
        Me.NameEntryPopup = New NameEntry
        ' A new popup is created per request, so SaveNew is the only handler on it.
        AddHandler m_NameEntryPopup.SaveClicked, AddressOf SaveNew
        Me.NameEntryPopup.ShowPopup = True
    End Sub

    ''' <summary>
    ''' Save changes to the current Algorithm
    ''' </summary>
    Private Sub OnSave(o As Object)
        Save()
    End Sub

    ''' <summary>
    ''' Cancel changes
    ''' </summary>
    Private Sub OnCancel(o As Object)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Start the process of creating a new Algorithm
    ''' </summary>
    Private Sub OnNewAlgorithm(o As Object)

        ' Prompt the user with the dirty data dialog if the existing record as been modified
        If PageIsDirty Then
            ShowMessageBox(StringTable.CalculationManager.Questions.ChangeCalculationLoseChanges _
                           , "Discard Changes?" _
                           , MessageBoxButton.YesNo _
                           , MessageBoxImage.Question _
                           , AddressOf OnNewAlgorithmChanged _
                           , True)
        Else
            Me.NameEntryPopup = New NameEntry
            ' OnAlgorithmNamed is attached to a fresh popup, so a Save As handler cannot fire
            ' here.
            AddHandler m_NameEntryPopup.SaveClicked, AddressOf OnAlgorithmNamed
            Me.NameEntryPopup.ShowPopup = True
        End If
    End Sub

    Private Sub OnDeleteAlgorithm(o As Object)
        ' The Delete button is enabled through DeleteAlgorithmButtonEnabled, which is true
        ' only while a stored algorithm is selected.
        ShowMessageBox(String.Format(StringTable.CalculationManager.Questions.DeleteCalculation, Me.SelectedAlgorithm.Name) _
                 , "Delete Confirmation" _
                 , MessageBoxButton.YesNo _
                 , MessageBoxImage.Question _
                 , AddressOf OnConfirmDelete _
                 , True)
    End Sub

#End Region ' " Command Handlers "

#Region " Callbacks "
    Private Sub OnConfirmDelete(args As MessageBoxButtonPressedEventArgs)

        If args.Result = MessageBoxResult.Yes Then
            Model.Algorithm.DeleteByID(Me.SelectedAlgorithmID)

            ' Reset the dirty flag on the page
            Me.PageIsDirty = False

            ' The algorithm list needs to be updated
            Me.AlgorithmNames = LoadCalculations(DirectCast(SelectedDomainID, Model.Lookup.AlgorithmDomain.Domain))

            ' Clear out selected object
            Me.SelectedAlgorithmID = 0
        End If

    End Sub
    ''' <summary>
    ''' Handle the response from the dirty data dialog
    ''' </summary>
    ''' <param name="args">The dialog response args</param>
    Private Sub OnNewAlgorithmChanged(args As MessageBoxButtonPressedEventArgs)
        If args.Result = MessageBoxResult.Yes Then

            ' Reset the dirty flag on the page
            Me.PageIsDirty = False

            ' Clear out any comments
            If ThreadedCommentsVM.PageIsDirty Then LoadComments()

            ' Now prompt for the new name of the new algorithm
            Me.NameEntryPopup = New NameEntry
            AddHandler m_NameEntryPopup.SaveClicked, AddressOf OnAlgorithmNamed
            Me.NameEntryPopup.ShowPopup = True
        End If
        ' ELSE: The answer was No. Do nothing, no data loss.
    End Sub

    ''' <summary>
    ''' Handle the new algorithm name
    ''' </summary>
    ''' <param name="name">The new algorithm name</param>
    Private Sub OnAlgorithmNamed(ByVal name As String)
        If Model.Algorithm.IsDuplicateName(name, DirectCast(Me.SelectedDomainID, Model.Lookup.AlgorithmDomain.Domain)) Then
            ShowMessageBox(String.Format(StringTable.CalculationManager.Information.DuplicateName, name) _
                           , "Duplicate Name" _
                           , MessageBoxButton.OK _
                           , MessageBoxImage.Exclamation _
                           , AddressOf RelaunchNamePopup _
                           , False)
        Else
            ' Key 0 stands for the single unsaved, newly named algorithm. Any earlier unsaved
            ' name is replaced, so only one can exist at a time.
            If AlgorithmNames.ContainsKey(0) Then AlgorithmNames.Remove(0)

            AlgorithmNames.Add(0, name)
            RaisePropertyChanged("Algorithms")

            ' 0 value identified to the view to disable buttons
            SelectedAlgorithmID = 0
            SelectedAlgorithm = New Model.Algorithm With {.Name = name _
                                                                        , .ctAlgorithmDomainID = Me.SelectedDomainID _
                                    , .AlgorithmStack = New List(Of Model.AlgorithmStack)}
        End If
    End Sub

    ''' <summary>
    ''' Handle the new algorithm name popup
    ''' </summary>
    Private Sub RelaunchNamePopup(ByVal args As MessageBoxButtonPressedEventArgs)

        ' The existing popup is reused with its handler still attached, so the retry goes to
        ' the same routine that rejected the name.
        Me.NameEntryPopup.Name = String.Empty
        Me.NameEntryPopup.ShowPopup = True

    End Sub

    ''' <summary>
    ''' The user wants to save this algorithm with a new name. Save the new instance.
    ''' </summary>
    ''' <param name="name">The name the user wishes to give the new algorithm.</param>
    ''' <remarks>This save method will check for a unique name.</remarks>
    Private Sub SaveNew(ByVal name As String)

        If Model.Algorithm.IsDuplicateName(name, DirectCast(Me.SelectedDomainID, Model.Lookup.AlgorithmDomain.Domain)) Then
            ShowMessageBox(String.Format(StringTable.CalculationManager.Information.DuplicateName, name) _
                           , "Duplicate Name" _
                           , MessageBoxButton.OK _
                           , MessageBoxImage.Exclamation _
                           , AddressOf RelaunchNamePopup _
                           , True)
        Else

            ' set the new name, add the current formula items as the stack
            Dim newAlgorithm As New Model.Algorithm() With _
            { _
                .Name = name _
                , .AlgorithmStack = ConvertViewToData(Formula) _
                , .AlgorithmDisplay = ConvertTokensToString(Formula) _
                , .ctAlgorithmDomainID = Me.SelectedDomainID _
            }

            ' Assigning through the property rebuilds Formula from the converted stack, clears
            ' undo and redo, and creates a new comment view model for this algorithm.
            SelectedAlgorithm = newAlgorithm

            ' Go save it
            SaveAlgorithm()

        End If

    End Sub

    ''' <summary>
    ''' Save current changes to the database
    ''' </summary>
    Private Sub Save()
        ' The stored stack and display text are both regenerated from the current formula, so
        ' they always describe the same tokens.
        SelectedAlgorithm.AlgorithmStack = ConvertViewToData(Formula)
        SelectedAlgorithm.AlgorithmDisplay = ConvertTokensToString(Formula)

        ' Save the algorithm
        SaveAlgorithm()
    End Sub

    ''' <summary>
    ''' Save the algorithm
    ''' </summary>
    Private Sub SaveAlgorithm()

        Dim message As String = Nothing
        If Not SelectedAlgorithm.Validate(message) Then
            ' Validation failure leaves both the comments and the algorithm unsaved.
            AddValidationError("SelectedAlgorithm", message, MessageType.Erratum)
            IsValidationErrorSummaryVisible = True
        Else
            ' Save the comment thread (if necessary) and return the latest CommentThreadID
            Dim oldThreadID As Integer? = SelectedAlgorithm.CommentThreadID
            ' The comment thread is saved first so that a newly created thread ID can be
            ' stored on the algorithm in the same save. ThreadedCommentsVM is expected to be
            ' set here; LoadComments creates one on every SelectedAlgorithm assignment.
            If (ThreadedCommentsVM.PageIsDirty) Then
                If ThreadedCommentsVM.SaveCommentThread(False) Then
                    If (Not SelectedAlgorithm.CommentThreadID.HasValue OrElse SelectedAlgorithm.CommentThreadID.Value <> ThreadedCommentsVM.CommentThreadID) Then
                        SelectedAlgorithm.CommentThreadID = ThreadedCommentsVM.CommentThreadID
                    End If
                End If
            End If

            ' Only save the algorithm if it has changed
            If Me.PageIsDirty Or Me.SelectedAlgorithm.ID = 0 Or Not Me.SelectedAlgorithm.CommentThreadID.Equals(oldThreadID) Then
                Me.SelectedAlgorithm.Save()
                ' The dirty flag must be cleared before SelectedAlgorithmID is assigned, or
                ' that setter would show the discard prompt instead of selecting the saved
                ' record.
                Me.PageIsDirty = False

                Me.AlgorithmNames = LoadCalculations(DirectCast(Me.SelectedDomainID, Model.Lookup.AlgorithmDomain.Domain))

                ' Reselecting by ID reloads the record through GetByID. That refreshes audit
                ' details and rebuilds Formula, and assigning SelectedAlgorithm empties the
                ' undo and redo stacks. The names are reloaded first so the new ID is in the
                ' list and the temporary key 0 entry is dropped.
                Me.SelectedAlgorithmID = Me.SelectedAlgorithm.ID
            End If

            ' This message is posted whenever validation passes, including when nothing had
            ' changed and no save was made.
            PostStatusMessage(StringTable.CalculationManager.Information.SavedSuccess)
        End If
    End Sub

    ''' <summary>
    ''' Convert the algorithm stack entity to a view model
    ''' </summary>
    ''' <param name="data">The data from the view</param>
    ''' <returns>The view model of the algorithm stack</returns>
    Private Shared Function ConvertDataToView(ByVal data As IList(Of Model.AlgorithmStack)) As List(Of InfixFormulaItem)

        Dim results As New List(Of InfixFormulaItem)(data.Count)

        ' Tokens are ordered by StackOrder, not by list position. Each row maps to the first
        ' ID it has, checked in the order operand, operator, function, placeholder. A row with
        ' none of them is skipped.
        For Each item As Model.AlgorithmStack _
            In (From e As Model.AlgorithmStack In data Order By e.StackOrder).ToList

            If item.Operand.HasValue Then
                results.Add(New InfixFormulaItem(InfixFormulaItem.FormulaItemType.Operand, CType(item.Operand.Value, Decimal)))
            ElseIf item.ctAlgorithmOperatorID.HasValue Then
                results.Add(New InfixFormulaItem(InfixFormulaItem.FormulaItemType.Operator, CType(item.ctAlgorithmOperatorID.Value, Decimal)))
            ElseIf item.ctAlgorithmFunctionID.HasValue Then
                results.Add(New InfixFormulaItem(InfixFormulaItem.FormulaItemType.Function, CType(item.ctAlgorithmFunctionID.Value, Decimal)))
            ElseIf item.ctAlgorithmPlaceholderID.HasValue Then
                results.Add(New InfixFormulaItem(InfixFormulaItem.FormulaItemType.Placeholder, CType(item.ctAlgorithmPlaceholderID.Value, Decimal)))
            End If

        Next

        Return results

    End Function

    ''' <summary>
    ''' Convert the view data to the algorithm stack format
    ''' </summary>
    ''' <param name="viewModel">The data representing the stack</param>
    ''' <returns>The stack of algorithm tokens in a model entity format</returns>
    Private Shared Function ConvertViewToData(ByVal viewModel As IList(Of InfixFormulaItem)) As List(Of Model.AlgorithmStack)
        Dim results As List(Of Model.AlgorithmStack) = New List(Of Model.AlgorithmStack)(viewModel.Count)

        For i As Integer = 0 To viewModel.Count - 1

            ' Grab the next item
            Dim item As InfixFormulaItem = viewModel(i)
            ' StackOrder is the zero-based position in the formula. ConvertDataToView sorts on
            ' it, so a save and reload keeps the token order.
            Dim stackItem As New Model.AlgorithmStack With {.StackOrder = i}
            If item.ItemType = InfixFormulaItem.FormulaItemType.Operand Then
                stackItem.Operand = item.Value
            ElseIf item.ItemType = InfixFormulaItem.FormulaItemType.Operator Then
                ' Operator, function and placeholder IDs are whole numbers stored as Decimal,
                ' so converting to Int32 gives back the original ID.
                stackItem.ctAlgorithmOperatorID = Convert.ToInt32(item.Value)
            ElseIf item.ItemType = InfixFormulaItem.FormulaItemType.Function Then
                stackItem.ctAlgorithmFunctionID = Convert.ToInt32(item.Value)
            ElseIf item.ItemType = InfixFormulaItem.FormulaItemType.Placeholder Then
                stackItem.ctAlgorithmPlaceholderID = Convert.ToInt32(item.Value)
            End If
            results.Add(stackItem)
        Next

        Return results
    End Function

    ''' <summary>
    ''' Convert the infix tokens to a string
    ''' </summary>
    ''' <param name="tokens">The tokens to convert</param>
    ''' <returns>The string equivalent of the infix tokens</returns>
    Private Shared Function ConvertTokensToString(ByVal tokens As IList(Of InfixFormulaItem)) As String

        Dim result As New StringBuilder()

        ' Tokens are joined with no separator. Placeholders appear in braces and operands lose
        ' trailing zeros, so 2.50 shows as 2.5.
        For Each item As InfixFormulaItem In tokens
            result.Append(item.Display)
        Next

        Return result.ToString()
    End Function

    ''' <summary>
    ''' Add a formula item
    ''' </summary>
    ''' <param name="formulaItem">The formula Item to add</param>
    Private Sub AddFormulaItem(ByVal formulaItem As InfixFormulaItem)

        ' Only add this formula item if an Algorithm name has been selected
        If AlgorithmNames.ContainsKey(SelectedAlgorithmID) Then

            ClearErrors()

            ' Put the current formula on the stack
            Me.UndoStack.Push((Me.Formula.ToList))

            ' If anything is on the redo stack, get rid of it because that would 
            ' allow the user to redo stuff out of sequence
            Me.RedoStack.Clear()

            Me.Formula.Add(formulaItem)

            PageIsDirty = True
        End If

    End Sub

    Private Sub ClearErrors()
        ClearAllValidationErrors()
        IsValidationErrorSummaryVisible = False
    End Sub

    ''' <summary>
    ''' Load up any comments for this Algorithm.
    ''' </summary>
    Private Sub LoadComments()

        ' A new, empty comment view model is created when the algorithm has no thread.
        ' ThreadedCommentsVM is therefore never Nothing after a selection.
        If SelectedAlgorithm IsNot Nothing AndAlso SelectedAlgorithm.CommentThreadID.HasValue Then

            Me.ThreadedCommentsVM = New ThreadedComments(New Model.CommentThread() With {.ID = SelectedAlgorithm.CommentThreadID.Value})

        Else

            Me.ThreadedCommentsVM = New ThreadedComments

        End If

    End Sub

    ''' <summary>
    ''' Handle the response from the dirty data dialog
    ''' </summary>
    ''' <param name="args">The dialog response args</param>
    Private Sub OnDomainChanged(args As MessageBoxButtonPressedEventArgs)

        If args.Result = MessageBoxResult.Yes Then

            ' User wants to lose dirty data.
            ' Get out of dirty state.

            PageIsDirty = False
            ' Dropping the comment view model before re-entering the setter matters because
            ' PageIsDirty also reads the comments' dirty flag. If the comments stayed dirty,
            ' the setter would prompt again instead of switching. The algorithm reload that
            ' follows builds a fresh comment view model.
            Me.ThreadedCommentsVM = Nothing

            SelectedDomainID = DomainIDChange

        Else  ' User changed their mind.

            ' The backing field was never changed while the prompt was open. Raising the
            ' notification makes the bound combo box reread the old value and snap back.
            RaisePropertyChanged("SelectedDomainID")

        End If

    End Sub

    ''' <summary>
    ''' Handle the response from the dirty data dialog
    ''' </summary>
    ''' <param name="args">The dialog response args</param>
    Private Sub OnAlgorithmChanged(args As MessageBoxButtonPressedEventArgs)

        If args.Result = MessageBoxResult.Yes Then

            ' User wants to lose dirty data.
            ' Get out of dirty state.

            PageIsDirty = False
            ' Dropping the comment view model clears the comments' share of PageIsDirty, so
            ' the setter call below applies the change instead of prompting again. The new
            ' selection then builds a fresh comment view model through SelectedAlgorithm.
            Me.ThreadedCommentsVM = Nothing

            SelectedAlgorithmID = AlgorithmIDChange

        Else  ' User changed their mind.

            ' The backing field still holds the previous ID. The notification makes the combo
            ' box reselect it.
            RaisePropertyChanged("SelectedAlgorithmID")

        End If

    End Sub

#End Region ' " Callbacks "

    ''' <summary>
    ''' The item used for every element of the infix formula stack
    ''' </summary>
    Public Class InfixFormulaItem

        Public Enum FormulaItemType
            [Operator]
            Placeholder
            Operand
            [Function]
        End Enum

        Private m_ItemType As FormulaItemType
        ''' <summary>
        ''' The type of this formula item
        ''' </summary>
        ''' <value>One of the FormulaItemType enumerated types</value>
        ''' <returns>One of the FormulaItemType enumerated types</returns>
        Public ReadOnly Property ItemType() As FormulaItemType
            Get
                Return m_ItemType
            End Get
        End Property

        ''' <summary>
        ''' For operands this is the number itself. For the other types it holds an ID, which is
        ''' why a Decimal is used for all of them.
        ''' </summary>
        Private m_Value As Decimal
        ''' <summary>
        ''' The formula item value
        ''' </summary>
        ''' <value>Numeric value of the items in this stack</value>
        ''' <returns>Numeric value of the items in this stack</returns>
        ''' <remarks>For operators and functions, this value represents the operator and function ID from the database.</remarks>
        Public ReadOnly Property Value() As Decimal
            Get
                Return m_Value
            End Get
        End Property

        ''' <summary>
        ''' The value formatted for display
        ''' </summary>
        ''' <returns>The string representation of this infix formula item</returns>
        Public ReadOnly Property Display() As String
            Get
                Select Case Me.ItemType
                    Case FormulaItemType.Operator
                        ' Single throws if the ID matches no configured entry or more than
                        ' one. The same applies to the placeholder and function lookups below.
                        Return (From _Formula As Model.Lookup.AlgorithmOperator _
                                In Model.Configuration.Current.AlgorithmOperators _
                                Where _Formula.ID = Me.Value).Select(Function(e As Model.Lookup.AlgorithmOperator) e.Name).Single

                    Case FormulaItemType.Placeholder
                        Return "{" + (From _Formula As Model.Lookup.AlgorithmPlaceholder _
                                In Model.Configuration.Current.AlgorithmPlaceholders _
                                Where _Formula.ID = Me.Value).Select(Function(e As Model.Lookup.AlgorithmPlaceholder) e.Name).Single + "}"

                    Case FormulaItemType.Operand
                        Dim item As String = Me.Value.ToString()

                        ' Trailing zeros are trimmed only when a "." is present, so 100 stays
                        ' 100 while 3.000 becomes 3 and 2.500 becomes 2.5.
                        If item.Contains(".") Then
                            item = item.TrimEnd("0"c).TrimEnd("."c)
                        End If

                        Return item

                    Case FormulaItemType.Function
                        Return (From _Formula As Model.Lookup.AlgorithmFunction _
                                In Model.Configuration.Current.AlgorithmFunctions _
                                Where _Formula.ID = Me.Value).Select(Function(e As Model.Lookup.AlgorithmFunction) e.Name).Single

                    Case Else
                        Throw New ApplicationException("Invalid formula item type")
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new instance of the InfixFormulaItem class
        ''' </summary>
        ''' <param name="itemType">The type of object in this formula item (operator, placeholder, etc)</param>
        ''' <param name="value">The value associated with this formula item</param>
        Public Sub New(ByVal itemType As FormulaItemType, ByVal value As Decimal)
            m_ItemType = itemType
            m_Value = value
        End Sub
    End Class

End Class

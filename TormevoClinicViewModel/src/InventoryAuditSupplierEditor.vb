''' <summary>
''' Adds or edits a grocery or formula supplier and saves it to the model when the popup closes.
''' Initialize chooses the mode: an ID of 0 means adding, a type of exactly "G" means grocery and
''' any other code means formula. It also sets the header label and, when editing, Name and a
''' SupplierViewModel holding the existing ID. OnSaveCommand reads that state back to load or create
''' the model object, copies the edited fields and inserts or updates it. Closing always saves
''' first, while cancelling only sets ShowPopup to False and raises CancelButtonPressed.
''' </summary>
Public Class InventoryAuditSupplierEditor
    Inherits PopupBase

    Private m_ShowPopup As Boolean
    Private m_Grocery As Model.GrocerySupplier
    Private m_Formula As Model.FormulaSupplier
    Private m_Supplier As SupplierViewModel
    Private m_Name, m_EmailAddress, m_Phone As String
    Private m_HeaderLabel As String = "Edit Supplier"
    Private m_SupplierType As String
    Private m_Adding As Boolean = False ' Indicates whether we are adding or editing supplier information.
    Public Event CancelButtonPressed()

    Protected Overrides Sub OnClosePopup(Optional ByVal value As Object = Nothing)

        ' The save runs before the base close, so an exception from the model calls propagates out
        ' and the base close is never reached.
        OnSaveCommand(Nothing)

        MyBase.OnClosePopup(value)

    End Sub


    Public Sub New(ByVal Supplier As Integer, ByVal SupplierType As String, ByVal SupplierName As String)
        Me.Initialize(Supplier, SupplierType, SupplierName)
    End Sub

    Public Sub Initialize(Supplier As Integer, SupplierType As String, SupplierName As String)

        ' The type defaults to "G", and only the else branches switch it to "F", so Nothing or any
        ' other code is treated as formula.
        Me.m_SupplierType = "G"
        If Supplier = 0 Then
            ' We are adding a Supplier, so we could start with blank values!
            Me.m_Adding = True
            If SupplierType = "G" Then
                Me.HeaderLabel = "Enter New Grocery Supplier"
            Else
                Me.m_SupplierType = "F"
                Me.HeaderLabel = "Enter New Formula Supplier"
            End If
        Else
            If SupplierType = "G" Then
                Me.HeaderLabel = "Edit Grocery Supplier"
            Else
                Me.m_SupplierType = "F"
                Me.HeaderLabel = "Edit Formula Supplier"
            End If
            Me.Name = SupplierName
            ' Only the ID and name are kept here; EmailAddress and PhoneNumber are not loaded, so
            ' they start as Nothing when editing.
            Me.Supplier = New SupplierViewModel With {.ID = Supplier, .Name = SupplierName}
        End If

    End Sub

    Private Sub OnSaveCommand(ByVal NavigateTo As Object)

        If Me.m_SupplierType = "G" Then
            If Me.m_Adding Then
                ' We are adding a Supplier, so instantiate a new Supplier object.
                Me.m_Grocery = New Model.GrocerySupplier
                ' The new record gets ID 0, the same value Initialize treats as "adding".
                Me.m_Grocery.ID = 0
            Else
                ' When editing, the stored record is loaded by ID, so fields this editor does not
                ' touch keep their stored values.
                Me.m_Grocery = Model.GrocerySupplier.GetGrocerySupplierByID(Supplier.ID)
            End If

            Me.m_Grocery.Name = Me.Name
            Model.GrocerySupplier.InsertOrUpdateGrocerySupplier(m_Grocery)
        Else
            If Me.m_Adding Then
                ' We are adding a Supplier, so instantiate a new Supplier object.
                Me.m_Formula = New Model.FormulaSupplier
                Me.m_Formula.ID = 0
            Else
                Me.m_Formula = Model.FormulaSupplier.GetFormulaSupplierByID(Supplier.ID)
            End If

            Me.m_Formula.Name = Me.Name
            ' EmailAddress is copied as it stands in both modes.
            Me.m_Formula.OfficeEmailAddress = Me.EmailAddress
            ' Every save of a formula supplier marks it active.
            Me.m_Formula.IsActive = True
            Model.FormulaSupplier.InsertOrUpdateFormulaSupplier(m_Formula)
        End If

    End Sub

    Private Sub OnCancelCommand(ByVal NavigateTo As Object)

        ' Cancelling bypasses OnClosePopup, so nothing is saved.
        Me.ShowPopup = False
        RaiseEvent CancelButtonPressed()

    End Sub
    ''' <summary>
    ''' This holds the identity of the supplier being edited; the save path reads only its ID.
    ''' </summary>
    Public Class SupplierViewModel
        Public Property ID As Integer
        Public Property Name As String
        Public Property EmailAddress As String
        Public Property PhoneNumber As String

    End Class
    Public Property HeaderLabel As String
        Get
            Return Me.m_HeaderLabel
        End Get
        Set(ByVal value As String)
            Me.m_HeaderLabel = value
            MyBase.RaisePropertyChanged("HeaderLabel")
        End Set
    End Property

    Public Property Name As String
        Get
            Return Me.m_Name
        End Get
        Set(ByVal value As String)
            ' Unlike the report view model, these setters raise PropertyChanged even when the
            ' value has not changed.
            Me.m_Name = value
            MyBase.RaisePropertyChanged("Name")
        End Set
    End Property

    Public Property EmailAddress As String
        Get
            Return Me.m_EmailAddress
        End Get
        Set(ByVal value As String)
            Me.m_EmailAddress = value
            MyBase.RaisePropertyChanged("EmailAddress")
        End Set
    End Property

    Public Property PhoneNumber As String
        Get
            Return Me.m_Phone
        End Get
        Set(ByVal value As String)
            Me.m_Phone = value
            MyBase.RaisePropertyChanged("PhoneNumber")
        End Set
    End Property

    Public Property Supplier As SupplierViewModel
        Get
            Return Me.m_Supplier
        End Get
        Set(ByVal value As SupplierViewModel)
            Me.m_Supplier = value
            MyBase.RaisePropertyChanged("Supplier")
        End Set
    End Property

End Class

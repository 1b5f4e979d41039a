''' <summary>
''' The operations of a vendor store: registers, square footage, sales.
''' </summary>
Public Class VendorOperations
    Inherits ViewModelBase

    ''' <summary>The operation record loaded for the vendor; Vendor saves through it when set.</summary>
    Public Property VendorOperationModel As Model.VendorOperation

    Private m_ID As Integer
    Public Property ID As Integer
        Get
            Return m_ID
        End Get
        Set(value As Integer)
            m_ID = value
            ' The string passed here must equal the property name exactly, because bindings match
            ' on that text; renaming the property means changing this literal too.
            RaisePropertyChanged("ID")
        End Set
    End Property

    ''' <summary>
    ''' Kept as text rather than a number: the setter does no parsing or range check, so whatever
    ''' was typed, including an empty string or Nothing, is stored as it stands.
    ''' </summary>
    Private m_NumberOfRegisters As String
    Public Property NumberOfRegisters As String
        Get
            Return m_NumberOfRegisters
        End Get
        Set(value As String)
            m_NumberOfRegisters = value
            RaisePropertyChanged("NumberOfRegisters")
        End Set
    End Property

    ''' <summary>
    ''' Text like NumberOfRegisters, with no parsing or check in its setter.
    ''' </summary>
    Private m_SquareFootage As String
    Public Property SquareFootage As String
        Get
            Return m_SquareFootage
        End Get
        Set(value As String)
            m_SquareFootage = value
            RaisePropertyChanged("SquareFootage")
        End Set
    End Property

    ''' <summary>
    ''' A plain Decimal, so it starts at 0 and cannot express "not entered", unlike the nullable
    ''' sales figures below.
    ''' </summary>
    Private m_NormalShoppingRadius As Decimal
    Public Property NormalShoppingRadius As Decimal
        Get
            Return m_NormalShoppingRadius
        End Get
        Set(value As Decimal)
            m_NormalShoppingRadius = value
            RaisePropertyChanged("NormalShoppingRadius")
        End Set
    End Property

    ''' <summary>
    ''' Also held as text, so a value such as an empty string is accepted without complaint.
    ''' </summary>
    Private m_SalesYear As String
    Public Property SalesYear As String
        Get
            Return m_SalesYear
        End Get
        Set(value As String)
            m_SalesYear = value
            RaisePropertyChanged("SalesYear")
        End Set
    End Property

    ''' <summary>
    ''' Nullable: Nothing means no figure was given and stays distinct from an entered 0.
    ''' </summary>
    Private m_SNAPSalesActual As Decimal?
    Public Property SNAPSalesActual As Decimal?
        Get
            Return m_SNAPSalesActual
        End Get
        Set(value As Decimal?)
            m_SNAPSalesActual = value
            ' Like every setter in this class, this only stores the value and raises the change;
            ' none sets PageIsDirty or validates, unlike the owner and parent screens.
            RaisePropertyChanged("SNAPSalesActual")
        End Set
    End Property

    Private m_SNAPSalesProjected As Decimal?
    Public Property SNAPSalesProjected As Decimal?
        Get
            Return m_SNAPSalesProjected
        End Get
        Set(value As Decimal?)
            m_SNAPSalesProjected = value
            RaisePropertyChanged("SNAPSalesProjected")
        End Set
    End Property

    Private m_FoodSalesActual As Decimal?
    Public Property FoodSalesActual As Decimal?
        Get
            Return m_FoodSalesActual
        End Get
        Set(value As Decimal?)
            m_FoodSalesActual = value
            RaisePropertyChanged("FoodSalesActual")
        End Set
    End Property

    Private m_FoodSalesProjected As Decimal?
    Public Property FoodSalesProjected As Decimal?
        Get
            Return m_FoodSalesProjected
        End Get
        Set(value As Decimal?)
            m_FoodSalesProjected = value
            RaisePropertyChanged("FoodSalesProjected")
        End Set
    End Property

    ''' <summary>
    ''' Holds the supplier object itself; the setter keeps whatever instance it is given, and
    ''' Nothing is accepted.
    ''' </summary>
    Private m_OtherFormulaSource As Model.FormulaSupplier
    Public Property OtherFormulaSource As Model.FormulaSupplier
        Get
            Return m_OtherFormulaSource
        End Get
        Set(value As Model.FormulaSupplier)
            m_OtherFormulaSource = value
            RaisePropertyChanged("OtherFormulaSource")
        End Set
    End Property

    Private m_OtherGrocerySource As Model.GrocerySupplier
    Public Property OtherGrocerySource As Model.GrocerySupplier
        Get
            Return m_OtherGrocerySource
        End Get
        Set(value As Model.GrocerySupplier)
            m_OtherGrocerySource = value
            RaisePropertyChanged("OtherGrocerySource")
        End Set
    End Property

    ''' <summary>
    ''' A plain Boolean, so it reads False until set.
    ''' </summary>
    Private m_HasScanner As Boolean
    Public Property HasScanner As Boolean
        Get
            Return m_HasScanner
        End Get
        Set(value As Boolean)
            m_HasScanner = value
            RaisePropertyChanged("HasScanner")
        End Set
    End Property

    Private m_EWICCapable As Boolean
    Public Property EWICCapable As Boolean
        Get
            Return m_EWICCapable
        End Get
        Set(value As Boolean)
            m_EWICCapable = value
            RaisePropertyChanged("EWICCapable")
        End Set
    End Property

    ''' <summary>
    ''' Three states: Nothing for unanswered, and True or False once answered.
    ''' </summary>
    Private m_UnemploymentCompliant As Boolean?
    Public Property UnemploymentCompliant As Boolean?
        Get
            Return m_UnemploymentCompliant
        End Get
        Set(value As Boolean?)
            m_UnemploymentCompliant = value
            RaisePropertyChanged("UnemploymentCompliant")
        End Set
    End Property

    ''' <summary>
    ''' A nullable Decimal, not a flag; the setter puts no bounds on it, so any value or Nothing is
    ''' stored.
    ''' </summary>
    Private m_WICSalesMoreThan50Percent As Decimal?
    Public Property WICSalesMoreThan50Percent As Decimal?
        Get
            Return m_WICSalesMoreThan50Percent
        End Get
        Set(value As Decimal?)
            m_WICSalesMoreThan50Percent = value
            RaisePropertyChanged("WICSalesMoreThan50Percent")
        End Set
    End Property

    Private m_IsAuthorizedByOtherStates As Boolean
    Public Property IsAuthorizedByOtherStates As Boolean
        Get
            Return m_IsAuthorizedByOtherStates
        End Get
        Set(value As Boolean)
            m_IsAuthorizedByOtherStates = value
            RaisePropertyChanged("IsAuthorizedByOtherStates")
        End Set
    End Property

    ''' <summary>
    ''' Three-state like UnemploymentCompliant, so Nothing is kept apart from False.
    ''' </summary>
    Private m_Percent50InveInvoAvail As Boolean?
    Public Property Percent50InveInvoAvail As Boolean?
        Get
            Return m_Percent50InveInvoAvail
        End Get
        Set(value As Boolean?)
            m_Percent50InveInvoAvail = value
            ' The change is raised under this exact name, so a binding must use the name as it
            ' stands.
            RaisePropertyChanged("Percent50InveInvoAvail")
        End Set
    End Property

End Class

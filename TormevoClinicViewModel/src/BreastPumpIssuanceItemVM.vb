' Holds the details of one item in a breast pump issuance: its identity and name, WIC serial
' number, transaction type, issue, expected-return and reservation dates, reserved-member count,
' serialization flag and quantity on hand, plus a link back to a product view model. Each property
' passes straight through to its backing field with no validation. None of the setters raises a
' property-change notification, so a bound view does not learn of a change made after binding.
Imports Tormevo.Framework.ViewModels
Imports Tormevo.Model
Imports Tormevo.Model.Lookup

''' <summary>
''' Summary description for BreastPumpIssuanceItemVM.
''' </summary>
''' <remarks>
''' Provides specific item detail information for breast pump issuance.
''' </remarks>
Public Class BreastPumpIssuanceItemVM
    Inherits ViewModelBase

#Region " Data Members"
    ''' <summary>
    ''' Reference to the owning product view model, as set by the caller; nothing here fills it in
    ''' or checks it for Nothing.
    ''' </summary>
    Private m_ProductVM As BreastPumpIssuanceProductVM
    Private m_TransactionType As TransactionType
    Private m_ItemID As Integer
    Private m_ItemName As String
    Private m_WICSerialNumber As String
    ''' <summary>
    ''' The four dates are nullable, so Nothing means the date was not recorded, and a caller must
    ''' test HasValue before reading Value.
    ''' </summary>
    Private m_ExpectedreturnDate As Nullable(Of Date)
    Private m_IssuedDate As Nullable(Of Date)
    Private m_ReservedDate As Nullable(Of Date)
    Private m_ReserveExpirationDate As Nullable(Of Date)
    ''' <summary>
    ''' Count kept exactly as the caller sets it; nothing here ties it to the reservation dates.
    ''' </summary>
    Private m_ReservedMemebersCount As Integer
    ''' <summary>
    ''' Starts False explicitly, so an item counts as not serialized until a caller sets it; the WIC
    ''' serial number is stored independently of this flag.
    ''' </summary>
    Private m_IsSerialized As Boolean = False
    ''' <summary>
    ''' Stored as given; a negative value is not rejected here.
    ''' </summary>
    Private m_QuantityOnHand As Integer
#End Region

#Region " Properties "
    Public Property ProductVM() As BreastPumpIssuanceProductVM
        Get
            Return m_ProductVM
        End Get
        Set(ByVal value As BreastPumpIssuanceProductVM)
            m_ProductVM = value
        End Set
    End Property
    Public Property ItemID() As Integer
        Get
            Return m_ItemID
        End Get
        Set(ByVal value As Integer)
            m_ItemID = value
        End Set
    End Property
    Public Property QuantityOnHand() As Integer
        Get
            Return m_QuantityOnHand
        End Get
        Set(ByVal value As Integer)
            m_QuantityOnHand = value
        End Set
    End Property
    Public Property ItemName() As String
        Get
            Return m_ItemName
        End Get
        Set(ByVal value As String)
            m_ItemName = value
        End Set
    End Property
    Public Property TransactionType() As TransactionType
        Get
            Return m_TransactionType
        End Get
        Set(ByVal value As TransactionType)
            m_TransactionType = value
        End Set
    End Property
    Public Property IssuedDate() As Nullable(Of Date)
        Get
            Return m_IssuedDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            m_IssuedDate = value
        End Set
    End Property
    Public Property ExpectedReturnDate() As Nullable(Of Date)
        Get
            Return m_ExpectedreturnDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            m_ExpectedreturnDate = value
        End Set
    End Property
    Public Property ReservedDate() As Nullable(Of Date)
        Get
            Return m_ReservedDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            m_ReservedDate = value
        End Set
    End Property
    Public Property ReserveExpirationDate() As Nullable(Of Date)
        Get
            Return m_ReserveExpirationDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            m_ReserveExpirationDate = value
        End Set
    End Property
    Public Property WICSerialNumber() As String
        Get
            Return m_WICSerialNumber
        End Get
        Set(ByVal value As String)
            m_WICSerialNumber = value
        End Set
    End Property
    Public Property ReservedMemebersCount() As Integer
        Get
            Return m_ReservedMemebersCount
        End Get
        Set(ByVal value As Integer)
            m_ReservedMemebersCount = value
        End Set
    End Property
    Public Property IsSerialized() As Boolean
        Get
            Return m_IsSerialized
        End Get
        Set(ByVal value As Boolean)
            m_IsSerialized = value
        End Set
    End Property
#End Region

#Region " Methods "

    Private Sub Initialize(ProductType As ProductType)

    End Sub

#End Region

End Class

''' <summary>
''' Wraps one food instrument search result for display, passing its serial number, amounts, vendor
''' and type straight through from the helper row. It also holds a reconciliation exception record,
''' loaded once in the constructor from the helper's exception ID, which the vendor WIC ID
''' properties read. The presented vendor ID falls back to that record until a non-empty value is
''' set, while the presented type ID is kept only locally.
''' </summary>
Public Class ExceptionsSearchHelperVM
    Inherits ViewModelBase
    Private m_FoodInstrumentSearchHelper As Model.FoodInstrumentSearchHelperClass
    Private m_Comments As String
    Private m_FoodInstrumentReconciliationException As Model.FoodInstrumentReconciliationException
    Private m_PresentedVendorWicId As String
    Private m_PresentedFoodInstrumentTypeID As Integer?
    Sub New(helper As Model.FoodInstrumentSearchHelperClass)
        m_FoodInstrumentSearchHelper = helper
        ' An empty exception is created first so the vendor WIC ID getters always have an object
        ' to read; an exception ID of 0 or below keeps this empty instance.
        m_FoodInstrumentReconciliationException = New Model.FoodInstrumentReconciliationException
        If m_FoodInstrumentSearchHelper.FIExceptionID > 0 Then
            m_FoodInstrumentReconciliationException = Model.FoodInstrumentReconciliationException.GetFoodInstrumentReconciliationExceptionbyId(m_FoodInstrumentSearchHelper.FIExceptionID)
        End If
    End Sub
    Public ReadOnly Property FoodInstrumentReconciliationException As Model.FoodInstrumentReconciliationException
        Get
            Return m_FoodInstrumentReconciliationException
        End Get

    End Property
    ''' <summary>
    ''' Reads the nullable ctFIExceptionID, not the helper's FIExceptionID used by ID and the
    ''' constructor; a missing value gives 0.
    ''' </summary>
    Public ReadOnly Property FIExceptionID As Integer
        Get
            Return m_FoodInstrumentSearchHelper.ctFIExceptionID.GetValueOrDefault()
        End Get
    End Property
    ''' <summary>
    ''' Finds the display name in the configured exception list by ctFIExceptionID; when that ID is
    ''' Nothing no entry matches and Nothing is returned, and SingleOrDefault throws if two entries
    ''' share the ID.
    ''' </summary>
    Public ReadOnly Property FIException As String
        Get
            Return (From fi As Model.Lookup.FIReconciliationException In Model.Configuration.Current.FIReconciliationExceptions
                   Where fi.ID = m_FoodInstrumentSearchHelper.ctFIExceptionID Select fi.Name).SingleOrDefault
        End Get

    End Property
    Public ReadOnly Property SerialNumber As Decimal
        Get

            Return m_FoodInstrumentSearchHelper.SerialNumber

        End Get
    End Property
    Public ReadOnly Property FIVendorRedemptionDate As Date?
        Get
            Return m_FoodInstrumentSearchHelper.FIVendorRedemptionDate
        End Get
    End Property
    Public ReadOnly Property PresentmentAmount As Decimal?
        Get
            Return m_FoodInstrumentSearchHelper.PresentmentAmount
        End Get
    End Property
    Public ReadOnly Property PaidAmount As Decimal?
        Get
            Return m_FoodInstrumentSearchHelper.PaidAmount
        End Get
    End Property

    Public ReadOnly Property VendorID As String
        Get
            Return m_FoodInstrumentSearchHelper.VendorNumber
        End Get
    End Property

    ''' <summary>
    ''' A local value wins only while it is non-empty; setting Nothing or an empty string makes the
    ''' getter return the loaded exception's presented vendor WIC ID again.
    ''' </summary>
    Public Property PresentedVendorID As String
        Get
            If Not String.IsNullOrEmpty(m_PresentedVendorWicId) Then
                Return m_PresentedVendorWicId
            Else
                Return m_FoodInstrumentReconciliationException.PresentedVendorWicId
            End If


        End Get
        Set(value As String)
            m_PresentedVendorWicId = value
        End Set
    End Property
    ReadOnly Property UpdatedVendorWICID As String
        Get
            Return m_FoodInstrumentReconciliationException.UpdatedVendorWicId
        End Get
    End Property
    Public ReadOnly Property VendorName As String
        Get
            Return m_FoodInstrumentSearchHelper.VendorName
        End Get
    End Property

    ''' <summary>
    ''' Starts as Nothing and, unlike PresentedVendorID, never falls back to the exception record or
    ''' to FoodInstrumentTypeID.
    ''' </summary>
    Public Property PresentedFoodInstrumentTypeID As Integer?
        Get
            Return m_PresentedFoodInstrumentTypeID
        End Get
        Set(value As Integer?)
            m_PresentedFoodInstrumentTypeID = value
        End Set
    End Property
    Public ReadOnly Property FoodInstrumentTypeID As Integer?
        Get
            Return m_FoodInstrumentSearchHelper.FoodInstrumentTypeID
        End Get
    End Property
    Public ReadOnly Property ID As Integer
        Get
            Return m_FoodInstrumentSearchHelper.FIExceptionID
        End Get
    End Property
    Public ReadOnly Property FoodInstrumentID As Integer?
        Get
            Return m_FoodInstrumentSearchHelper.ID
        End Get
    End Property

End Class

' Wraps one FoodInstrument model for display and editing. Most properties read and write the model
' directly. A few add display text, a vendor lookup through the vendor data service, or void
' details from FoodIssuance. The vendor and the void record are each fetched on first read and
' cached in fields. Setting VendorID clears the vendor cache. Only IsSelected and IsEditable raise
' change notifications, so views bound to the other properties are not told when they change.
Imports Tormevo.Model
Imports Tormevo.Common
Imports Tormevo.Model.Lookup

Public Class FoodInstrumentHelperVM
    Inherits ViewModelBase

#Region " Private Data Members "
    ''' <summary>
    ''' The wrapped model. It is set only in the constructor, and every pass-through property below
    ''' reads or writes it.
    ''' </summary>
    Private m_FoodInstrument As FoodInstrument
    Private m_IsSelected As Boolean
    ''' <summary>
    ''' Vendor cache for the Vendor property. Nothing means either not yet loaded or no VendorID.
    ''' </summary>
    Private m_Vendor As Model.Vendor
    ''' <summary>
    ''' Local fallbacks returned by VoidedDate and VoidReason only while no void record is
    ''' available.
    ''' </summary>
    Private m_VoidedDate As DateTime?
    Private m_VoidReason As String
    ''' <summary>
    ''' Cached void record, filled lazily by the FoodInstrumentVoid getter or set directly by a
    ''' caller.
    ''' </summary>
    Private m_FIVoid As FoodInstrumentVoid
    Private m_IsEditable As Boolean
    Private m_HasRedemptions As Boolean
#End Region

#Region " ViewModels "
    ''' <summary>
    ''' Sets editability through the property, so new helpers start editable and raise IsEditable
    ''' once, before anything can be listening.
    ''' </summary>
    Public Sub New(ByVal _FoodInstrument As FoodInstrument)
        m_FoodInstrument = _FoodInstrument
        IsEditable = True
    End Sub

    Public ReadOnly Property FoodInstrument As FoodInstrument
        Get
            Return m_FoodInstrument
        End Get
    End Property
#End Region

#Region " Properties "
    Public ReadOnly Property ID() As Integer
        Get
            Return m_FoodInstrument.ID
        End Get
    End Property

    Public Property SerialNumber() As Decimal
        Get
            Return m_FoodInstrument.SerialNumber
        End Get
        Set(ByVal value As Decimal)
            m_FoodInstrument.SerialNumber = value
        End Set
    End Property

    Public ReadOnly Property IssuedFormat() As String
        Get
            ' Both NotSet and any unlisted format show "Not Properly Issued"; the two texts differ
            ' only by the trailing period.
            Select Case m_FoodInstrument.IssuedFormat
                Case FoodInstrumentIssuedFormat.EBT
                    Return "EBT"
                Case FoodInstrumentIssuedFormat.Paper
                    Return "Paper"
                Case FoodInstrumentIssuedFormat.NotSet
                    Return "Not Properly Issued"
                Case Else
                    Return "Not Properly Issued."
            End Select
        End Get
    End Property

    Public Property FirstUseDate() As DateTime?
        Get
            Return m_FoodInstrument.FirstUseDate
        End Get
        Set(ByVal value As DateTime?)
            m_FoodInstrument.FirstUseDate = value
        End Set
    End Property

    Public Property LastUseDate() As DateTime
        Get
            ' With no last use date this returns the default DateTime (MinValue), not Nothing.
            Return m_FoodInstrument.LastUseDate.GetValueOrDefault()
        End Get
        Set(ByVal value As DateTime)
            ' The setter always stores a value, so this property can never clear the model's last
            ' use date back to Nothing.
            m_FoodInstrument.LastUseDate = value
        End Set
    End Property

    Public ReadOnly Property Status() As String
        Get
            Return m_FoodInstrument.FICreationStatus.Name
        End Get
    End Property

    Public Property IssuedDate() As DateTime
        Get
            If m_FoodInstrument.IssuedDate.HasValue Then
                Return m_FoodInstrument.IssuedDate.Value
            Else
                ' Nothing in a DateTime-returning getter yields the default DateTime (MinValue),
                ' not a null, so a missing issued date reads as MinValue.
                Return Nothing
            End If
        End Get
        Set(ByVal value As DateTime)
            m_FoodInstrument.IssuedDate = value
        End Set
    End Property

    Public Property PrintDate() As DateTime?
        Get
            Return m_FoodInstrument.PrintDate
        End Get
        Set(ByVal value As DateTime?)
            m_FoodInstrument.PrintDate = value
        End Set
    End Property

    Public Property FoodInstrumentTypeID() As Integer?
        Get
            Return m_FoodInstrument.FoodInstrumentTypeID
        End Get
        Set(ByVal value As Integer?)
            m_FoodInstrument.FoodInstrumentTypeID = value
        End Set
    End Property

    Public Property ObligationAmount() As Decimal?
        Get
            Return m_FoodInstrument.ObligationAmount
        End Get
        Set(ByVal value As Decimal?)
            m_FoodInstrument.ObligationAmount = value
        End Set
    End Property

    Public Property PresentmentAmount() As Decimal?
        Get
            Return m_FoodInstrument.PresentmentAmount
        End Get
        Set(ByVal value As Decimal?)
            m_FoodInstrument.PresentmentAmount = value
        End Set
    End Property

    Public Property PaidAmount() As Decimal?
        Get
            Return m_FoodInstrument.PaidAmount
        End Get
        Set(ByVal value As Decimal?)
            m_FoodInstrument.PaidAmount = value
        End Set
    End Property

    Public Property PaidDate() As Date?
        Get
            Return m_FoodInstrument.PaidDate
        End Get
        Set(ByVal value As Date?)
            m_FoodInstrument.PaidDate = value
        End Set
    End Property

    Public Property SignatureID() As Integer?
        Get
            Return m_FoodInstrument.SignatureID
        End Get
        Set(ByVal value As Integer?)
            m_FoodInstrument.SignatureID = value
        End Set
    End Property

    Public ReadOnly Property FICreationStatusID() As Integer
        Get
            Return m_FoodInstrument.ctFICreationStatusID
        End Get
    End Property

    Public Property FamilyID() As Integer?
        Get
            Return m_FoodInstrument.FamilyID
        End Get
        Set(ByVal value As Integer?)
            m_FoodInstrument.FamilyID = value
        End Set
    End Property

    Public Property ClinicID() As Integer?
        Get
            Return m_FoodInstrument.ClinicID
        End Get
        Set(ByVal value As Integer?)
            m_FoodInstrument.ClinicID = value
        End Set
    End Property

    Public Property Clinic() As Model.Clinic
        Get
            Return m_FoodInstrument.Clinic
        End Get
        Set(ByVal value As Model.Clinic)
            m_FoodInstrument.Clinic = value
        End Set
    End Property

    Public ReadOnly Property RejectedReason() As String
        Get
            ' Always returns the same no-result message, whatever the instrument's state.
            Return StringTable.Food.FoodInstrument.InformationMessages.NoResultFound
        End Get
    End Property

    Public Property VendorID() As Integer?
        Get
            Return m_FoodInstrument.VendorID
        End Get
        Set(ByVal value As Integer?)
            m_FoodInstrument.VendorID = value
            ' Drops the cached vendor so the next Vendor read fetches the one for the new ID.
            m_Vendor = Nothing
        End Set
    End Property

    Public ReadOnly Property Vendor() As Model.Vendor
        Get
            If m_FoodInstrument.VendorID.HasValue Then
                ' Fetched once and kept. Setting VendorID through this helper clears it, so
                ' the next read loads the new vendor.
                If m_Vendor Is Nothing Then m_Vendor = DataServicesFactory.GetVendorDataservice.GetVendor(m_FoodInstrument.VendorID.Value)
                Return m_Vendor
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property VendorWICID() As String
        Get

            ' With no vendor this returns an empty string, whereas VendorName returns the
            ' no-result message instead.
            Return If(Vendor IsNot Nothing, Me.Vendor.WicId, String.Empty)

        End Get
    End Property

    Public ReadOnly Property VendorName() As String
        Get

            Return If(Vendor IsNot Nothing, Me.Vendor.Name, StringTable.Food.FoodInstrument.InformationMessages.NoResultFound)

        End Get
    End Property

    Public ReadOnly Property PeerGroupID() As Integer
        Get
            ' For an Integer, Nothing is 0, so a missing peer group reads as 0 and a stored 7
            ' reads as 7.
            Return If(m_FoodInstrument.PeerGroupID Is Nothing, Nothing, CInt(m_FoodInstrument.PeerGroupID))
        End Get
    End Property
#End Region

#Region "IsSelected"
    Public Property IsSelected As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(value As Boolean)
            m_IsSelected = value
            ' Notifies bound views; among this helper's properties, only this one and IsEditable
            ' do so.
            Me.RaisePropertyChanged("IsSelected")
        End Set
    End Property
#End Region

#Region "VoidedDate/Reason"
    Public Property VoidedDate As DateTime?
        Get
            ' A void record's date overwrites the locally set value on each read. A date set
            ' through the setter shows only while no record exists, for example on statuses other
            ' than 4 or 5.
            If FoodInstrumentVoid IsNot Nothing Then
                m_VoidedDate = FoodInstrumentVoid.VoidDate
            End If

            Return m_VoidedDate
        End Get
        Set(value As DateTime?)
            m_VoidedDate = value
        End Set
    End Property

    Public Property VoidReason As String
        Get
            If FoodInstrumentVoid IsNot Nothing Then
                ' Same precedence as VoidedDate: the record's reason name replaces any locally set
                ' reason on each read.
                m_VoidReason = FoodInstrumentVoid.FIVoidReason.Name
            End If

            Return m_VoidReason
        End Get
        Set(value As String)
            m_VoidReason = value
        End Set
    End Property

    Public Property FoodInstrumentVoid As FoodInstrumentVoid
        Get
            ' Loads lazily. If the lookup returns Nothing, the cache stays empty and the lookup
            ' repeats on the next read.
            If m_FIVoid Is Nothing Then

                ' Only creation status IDs 4 and 5 trigger a lookup. Any other status returns
                ' Nothing without a data call.
                If m_FoodInstrument.ctFICreationStatusID = 4 Or m_FoodInstrument.ctFICreationStatusID = 5 Then
                    m_FIVoid = FoodIssuance.GetFoodInstrumentVoid(ID)
                End If
            End If

            Return m_FIVoid
        End Get
        Set(value As FoodInstrumentVoid)
            ' Lets a caller supply the record. Setting Nothing allows a fresh lookup on the next
            ' read when the status is 4 or 5.
            m_FIVoid = value
        End Set
    End Property

#End Region

#Region "IsEditable"
    Public Property IsEditable As Boolean
        Get
            Return m_IsEditable
        End Get
        Set(value As Boolean)
            m_IsEditable = value
            Me.RaisePropertyChanged("IsEditable")
        End Set
    End Property
#End Region

#Region "HasRedemptions"
    ''' <summary>
    ''' A plain flag set from outside. It is not derived from the model and raises no change
    ''' notification.
    ''' </summary>
    Public Property HasRedemptions() As Boolean
        Get
            Return m_HasRedemptions
        End Get
        Set(ByVal value As Boolean)
            m_HasRedemptions = value
        End Set
    End Property
#End Region

End Class

' Presents one forced payment override, with its vendor, as display-ready values for the UI. Every
' property reads straight from the wrapped FoodInstrumentOverrideWithVendor, so replacing
' ForcePaymentDetail changes all later reads. The reason name is looked up in
' Configuration.Current, and blank or missing values become empty strings.
Imports Tormevo.Model
Public Class ForcePaymentVM
    Inherits ViewModelBase

    Private m_ForcePaymentDetail As FoodInstrumentOverrideWithVendor

    Public Sub New(Override As FoodInstrumentOverrideWithVendor)
        m_ForcePaymentDetail = Override
    End Sub

    Public Property ForcePaymentDetail As FoodInstrumentOverrideWithVendor
        Get
            Return m_ForcePaymentDetail
        End Get
        Set(value As FoodInstrumentOverrideWithVendor)
            m_ForcePaymentDetail = value
        End Set
    End Property

    Public ReadOnly Property InitiatedDate() As Date?
        Get
            Return New Date?(m_ForcePaymentDetail.OverrideDatetime)
        End Get
    End Property

    Public ReadOnly Property OverrideReason() As String
        Get
            ' FirstOrDefault lets an unknown reason ID show as an empty string rather than throw.
            Dim fIOverridePaymentReason = (
                    From x In Configuration.Current.FIOverridePaymentReasons
                    Where x.ID = m_ForcePaymentDetail.FIOverridePaymentReasonID).FirstOrDefault()

            If fIOverridePaymentReason Is Nothing Then
                Return String.Empty
            End If
            Return fIOverridePaymentReason.Name

        End Get
    End Property

    Public ReadOnly Property SerialNumber() As String
        Get
            ' A serial number of 0 is treated as "none" and shown blank.
            If m_ForcePaymentDetail.FISerialNumber = 0 Then
                Return String.Empty
            Else
                Return m_ForcePaymentDetail.FISerialNumber.ToString
            End If

        End Get
    End Property

    Public ReadOnly Property PaidDate() As Date?
        Get
            Dim pd As Date?
            ' The null-conditional operator yields Nothing when m_ForcePaymentDetail itself is
            ' Nothing, so the result is always nullable.
            pd = m_ForcePaymentDetail?.ACHPaymentDate
            Return pd
        End Get
    End Property

    Public ReadOnly Property PaymentAmount() As String
        Get
            ' The "c" format uses the current culture's currency style, e.g. 12.5 becomes "$12.50"
            ' under en-US.
            Return m_ForcePaymentDetail.OverridePaymentAmount.ToString("c")
        End Get
    End Property

    Public ReadOnly Property VendorID() As String
        Get
            If m_ForcePaymentDetail.VendorID Is Nothing Then
                Return String.Empty
            Else
                ' The ID is shown with a "V" prefix, e.g. "123" becomes "V123".
                Return "V" + m_ForcePaymentDetail.VendorID
            End If

        End Get
    End Property

    Public ReadOnly Property VendorName() As String
        Get
            Return m_ForcePaymentDetail.VendorName
        End Get
    End Property
End Class

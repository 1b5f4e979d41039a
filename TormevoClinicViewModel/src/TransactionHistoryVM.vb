' Presents one reconciliation exception for the UI. The exception name comes from a position
' lookup in Configuration.Current.FIReconciliationExceptions, and the presented and updated values
' come from whichever field matches the exception type ID. ExceptionDate keeps a local override
' once set, and the presented and updated values keep their set values only for type IDs the
' getters don't map.
Imports Tormevo.Model

Public Class TransactionHistoryVM
    Inherits ViewModelBase

    Private m_ExceptionDate As Date?
    Private m_Exception As String

    Private m_PresentedValue As String
    Private m_UpdatedValue As String

    Private m_ExceptionDetails As FoodInstrumentReconciliationException

    Public Sub New(exceptionDetails As FoodInstrumentReconciliationException)
        ReconciliationExceptionDetails = exceptionDetails
    End Sub

    Public Property ReconciliationExceptionDetails As FoodInstrumentReconciliationException
        Get
            Return m_ExceptionDetails
        End Get
        Set(value As FoodInstrumentReconciliationException)
            m_ExceptionDetails = value
        End Set
    End Property


    Public Property ExceptionDate() As Date?
        Get
            ' A value set through the setter takes precedence; until then the date comes from the
            ' wrapped exception.
            If m_ExceptionDate.HasValue Then Return m_ExceptionDate
            Return New Date?(m_ExceptionDetails.ExceptionDate)
        End Get
        Set(value As Date?)
            Me.m_ExceptionDate = value
            MyBase.RaisePropertyChanged("ExceptionDate")
        End Set
    End Property

    Public ReadOnly Property Exception() As String
        Get
            ' The ID is used as a 1-based index, so ID 1 reads element 0. This relies on the
            ' configured list being ordered by ID with no gaps. An ID of 0 or one past the end
            ' throws.
            Return Configuration.Current.FIReconciliationExceptions(m_ExceptionDetails.ctFIReconciliationExceptionID - 1).Name
        End Get

    End Property

    Public Property PresentedValue() As String
        Get
            ' IDs 1, 4 and 5 read the serial number, ID 2 the vendor WIC ID and ID 3 the food
            ' instrument type. For any other ID the getter returns whatever was last set.
            If m_ExceptionDetails.ctFIReconciliationExceptionID = 2 Then
                m_PresentedValue = m_ExceptionDetails.PresentedVendorWicId
            ElseIf m_ExceptionDetails.ctFIReconciliationExceptionID = 1 Or m_ExceptionDetails.ctFIReconciliationExceptionID = 5 Or m_ExceptionDetails.ctFIReconciliationExceptionID = 4 Then
                m_PresentedValue = m_ExceptionDetails.PresentedSerialNumber
            ElseIf m_ExceptionDetails.ctFIReconciliationExceptionID = 3 Then
                m_PresentedValue = m_ExceptionDetails.PresentedFoodInstrumentTypeId
            End If

            ' For mapped IDs the getter overwrites any value assigned through the setter, so a set
            ' value only survives for unmapped IDs.
            Return m_PresentedValue

        End Get
        Set(value As String)
            m_PresentedValue = value
            MyBase.RaisePropertyChanged("PresentedValue")
        End Set
    End Property

    Public Property UpdatedValue() As String
        Get
            ' Unlike PresentedValue, ID 5 is not mapped here, so for ID 5 this returns the last
            ' set value, or Nothing if none was set.
            If m_ExceptionDetails.ctFIReconciliationExceptionID = 1 Or m_ExceptionDetails.ctFIReconciliationExceptionID = 4 Then

                m_UpdatedValue = m_ExceptionDetails.UpdatedSerialNumber

            ElseIf m_ExceptionDetails.ctFIReconciliationExceptionID = 2 Then
                m_UpdatedValue = m_ExceptionDetails.UpdatedVendorWicId
            ElseIf m_ExceptionDetails.ctFIReconciliationExceptionID = 3 Then

                m_UpdatedValue = m_ExceptionDetails.UpdatedFoodInstrumentTypeId
            End If

            Return m_UpdatedValue
        End Get
        Set(value As String)
            m_UpdatedValue = value
            MyBase.RaisePropertyChanged("UpdatedValue")
        End Set
    End Property

End Class

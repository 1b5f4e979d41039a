' Wraps one food instrument rejection for display, exposing its rejected date and the code and
' name of its rejection reason. The reason is found by matching lkFIRejectedReasonID against
' Configuration.Current.FIRejectedReasons, and the lookup runs again on every property read.
Imports Tormevo.Model

Public Class FoodInstrumentRejectionHelper
    Private m_FIRejection As FoodInstrumentRejection

    Public Sub New(FIRejection As FoodInstrumentRejection)
        m_FIRejection = FIRejection
    End Sub

    Public ReadOnly Property RejectedDate() As Date
        Get
            Return m_FIRejection.RejectedDate
        End Get
    End Property

    Public ReadOnly Property Code() As String
        Get
            ' Single throws unless exactly one configured reason has this ID, so a missing or
            ' duplicated reason ID fails here and in Name.
            Dim m As FIRejectedReason = (
                    From _FIRejectedReason In Configuration.Current.FIRejectedReasons
                    Where _FIRejectedReason.ID = m_FIRejection.lkFIRejectedReasonID
                ).Single

            Return m.Code

        End Get

    End Property

    Public ReadOnly Property Name() As String
        Get
            Dim m As FIRejectedReason = (
                    From _FIRejectedReason In Configuration.Current.FIRejectedReasons
                    Where _FIRejectedReason.ID = m_FIRejection.lkFIRejectedReasonID
                ).Single

            Return m.Name

        End Get

    End Property
End Class

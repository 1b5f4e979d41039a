''' <summary>
''' Re-wraps the clinic model held by an existing ClinicVM in a new view model whose equality and
''' hash code depend on ID alone, so two instances for the same clinic match in sets and lookups.
''' IsCheckedOut and CheckedOutDate read and write the wrapped model's fields directly instead of
''' keeping their own values.
''' </summary>
Public Class ClinicLocation
    Inherits ClinicVM

    Public Sub New(Clinic As ClinicVM)
        MyBase.New(Clinic.Clinic)
    End Sub


    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then Return False
        If Not TypeOf obj Is ClinicLocation Then Return False

        Dim ReportItem As ClinicLocation = obj
        Return ReportItem.ID = Me.ID

    End Function

    Public Overrides Function GetHashCode() As Integer
        Return Me.ID.GetHashCode
    End Function

    Public Property IsCheckedOut As Boolean
        Get
            Return Me.Clinic.IsCheckedOut
        End Get
        Set(value As Boolean)
            Me.Clinic.IsCheckedOut = value
        End Set
    End Property

    Public Property CheckedOutDate As Date?
        Get
            Return Me.Clinic.CheckedOutDate
        End Get
        Set(value As Date?)
            Me.Clinic.CheckedOutDate = value
        End Set
    End Property
End Class

''' <summary>
''' A vendor violation as the vendor screens list it: the model's vendor violation with the
''' violation definition it is an instance of.
''' </summary>
Public Class VendorViolation
    Inherits ViewModelBase

    Private m_VendorViolation As Model.VendorViolation

    ''' <summary>Wraps that vendor violation.</summary>
    Public Sub New(ByVal VendorViolation As Model.VendorViolation)
        m_VendorViolation = VendorViolation
    End Sub

    ''' <summary>The vendor violation wrapped.</summary>
    Public ReadOnly Property VendorViolationModel As Model.VendorViolation
        Get
            Return m_VendorViolation
        End Get
    End Property

    ''' <summary>ID of the vendor violation.</summary>
    Public ReadOnly Property ID As Integer
        Get
            Return m_VendorViolation.ID
        End Get
    End Property

    Private m_Violation As Violation
    ''' <summary>The violation definition of the vendor violation.</summary>
    Public Property Violation As Violation
        Get
            Return m_Violation
        End Get
        Set(ByVal value As Violation)
            m_Violation = value
            RaisePropertyChanged("Violation")
        End Set
    End Property

End Class

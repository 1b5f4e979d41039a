' Wraps one clinic function order record for binding, passing IDs, agency, clinic and display
' order straight through to the model and deriving the link text shown for its navigation page.
Imports Tormevo.Clinic.Model.Clinic
Imports Tormevo.Framework.Logging
Public Class ClinicFunctionOrder
    Inherits ViewModelBase

#Region " Class Members "
    Private m_StateAgencyID As Nullable(Of Integer)
    Private m_ClinicID As Nullable(Of Integer)
    Private m_NavPageID As Integer
    Private m_DisplayOrder As Integer
    Private m_ClinicFunctionOrder As Tormevo.Model.ClinicFunctionOrder

#End Region

#Region " Constructor "
    Public Sub New(ByVal FunctionOrder As Tormevo.Model.ClinicFunctionOrder)
        MyBase.New()
        m_ClinicFunctionOrder = FunctionOrder
    End Sub
#End Region

#Region " Public Instance Properties "

    Public ReadOnly Property ClinicFunctionOrderModel As Tormevo.Model.ClinicFunctionOrder
        Get
            Return m_ClinicFunctionOrder
        End Get
    End Property

    Public ReadOnly Property ID As Integer
        Get
            Return m_ClinicFunctionOrder.ID
        End Get
    End Property

    Public ReadOnly Property NavPageID As Integer
        Get
            Return m_ClinicFunctionOrder.NavPageID
        End Get
    End Property

    ''' <summary>
    ''' Changes to the agency and clinic IDs raise PropertyChanged but, unlike DisplayOrder, do not
    ''' mark the page dirty.
    ''' </summary>
    Public Property StateAgencyID As Nullable(Of Integer)
        Get
            Return m_ClinicFunctionOrder.StateAgencyID
        End Get
        Set(value As Nullable(Of Integer))
            m_ClinicFunctionOrder.StateAgencyID = value
            RaisePropertyChanged("StateAgencyID")
        End Set
    End Property

    Public Property ClinicID As Nullable(Of Integer)
        Get
            Return m_ClinicFunctionOrder.ClinicID
        End Get
        Set(value As Nullable(Of Integer))
            m_ClinicFunctionOrder.ClinicID = value
            RaisePropertyChanged("ClinicID")
        End Set
    End Property

    Public Property DisplayOrder As Integer
        Get
            Return m_ClinicFunctionOrder.DisplayOrder

        End Get
        Set(value As Integer)
            ' Reordering marks the page dirty so the new position is treated as an unsaved change.
            m_ClinicFunctionOrder.DisplayOrder = value
            PageIsDirty = True
            RaisePropertyChanged("DisplayOrder")
        End Set
    End Property

    Public ReadOnly Property LinkText As String
        Get
            ' Chosen by the navigation page's View name: four views get fixed labels, the two EBT
            ' card views sharing one, and any other view falls back to the navigation page's own
            ' LinkText. Example: a View of "EditChild" shows "Participant Demographics".
            Select Case m_ClinicFunctionOrder.NavPage.View
                Case "ChildHealthView"
                    Return "Health Information"
                Case "EditChild"
                    Return "Participant Demographics"
                Case "EBTCardIssuanceView"
                    Return "Issued ID/EBT Card"
                Case "EBTFarmersMarketCardIssuanceView"
                    Return "Issued ID/EBT Card"
                Case Else
                    Return m_ClinicFunctionOrder.NavPage.LinkText
            End Select
        End Get
    End Property
#End Region

End Class

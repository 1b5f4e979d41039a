' Wraps one contact detail for display in a risk summary, raising a change notification when the
' detail is replaced.
Imports Tormevo.Framework
Imports Tormevo.Model
Imports System.Windows
Imports Tormevo.Framework.PdfCreator
Imports System.Drawing.Printing

Public Class RiskContentControl
    Inherits ViewModelBase
    Dim m_Individual As Individual
    Private m_RiskFactorDetail As New ContactDetail
    Public Property RiskFactorDetail As ContactDetail
        Get
            Return m_RiskFactorDetail
        End Get
        Set(value As ContactDetail)
            m_RiskFactorDetail = value
            Me.RaisePropertyChanged("RiskFactorDetail")
        End Set
    End Property
    '---------------------------------------------------------------------
    Public Sub New(ByVal _Individual As Individual)
        m_Individual = _Individual
    End Sub 'New

    ''' <summary>
    ''' Assigns the field directly, so no notification is raised; m_Individual stays Nothing here,
    ''' while the other constructor keeps a new empty ContactDetail.
    ''' </summary>
    Public Sub New(ByVal ContactDetail As ContactDetail)
        m_RiskFactorDetail = ContactDetail
    End Sub 'New
End Class 'RiskContentControl

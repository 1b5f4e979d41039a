Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Framework
Imports Tormevo.Model

Namespace Global.Tormevo.Model

    ''' <summary>
    ''' Corporate Parent Name VM
    ''' </summary>
    Public Class CorporateParentNameVM
        Inherits ModelBase

        ''' <summary>
        ''' The current corporate parent model object
        ''' </summary>
        Public ReadOnly Property CorporateParentNameModel() As VendorParent
            Get
                ' Set only in the constructor, which refuses Nothing, so ID and Description never
                ' dereference a null model.
                Return m_CorporateParentNameModel
            End Get
        End Property
        Private m_CorporateParentNameModel As VendorParent

        ''' <summary>
        ''' Reader for current ID of selected corporate parent object
        ''' </summary>
        Public ReadOnly Property ID() As Integer
            Get
                Return m_CorporateParentNameModel.ID
            End Get
        End Property

        ''' <summary>
        '''  Reader for current Name of the selected corporate parent object
        ''' </summary>
        Public ReadOnly Property Description() As String
            Get
                Return m_CorporateParentNameModel.Name
            End Get
        End Property

        ''' <summary>
        ''' Creates new CorporateParentNameVM
        ''' </summary>
        ''' <param name="corporateParentNameObj">Corporate parent object to pass into view</param>
        Public Sub New(ByVal corporateParentNameObj As VendorParent)
            ' Fail at construction rather than later in the ID or Description getters.
            If corporateParentNameObj Is Nothing Then
                Throw New ArgumentNullException("corporateParentName")
            End If
            m_CorporateParentNameModel = corporateParentNameObj

        End Sub

    End Class

End Namespace

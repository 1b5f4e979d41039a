' Wraps an AdjunctDetail model for data binding. Most setters write through to the wrapped model,
' set PageIsDirty and raise change notifications, including those for properties derived from the
' changed value. Each constructor sets the model field before calling Initialize, which reads that
' field to build the proof wrapper and the WIC category lookup. Initialize assigns through the
' AdjunctProofDocument property, so constructing the object also sets PageIsDirty and writes the
' proof model back onto the detail.
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Model

Public Class AdjunctDetailVM : Inherits ViewModelBase

    Private m_AdjunctDetail As AdjunctDetail
    Private m_AdjunctProofDocument As AdjunctProof
    Private m_IsVerifyVisible As Boolean
    Private m_WicCategory As Lookup.WicCategory

#Region " Properties - Single "

    ''' <summary>
    ''' Replacing the model raises only this one notification. The proof wrapper and the WIC
    ''' category are not rebuilt, and the dependent properties are not re-announced.
    ''' </summary>
    Public Property AdjunctDetail() As AdjunctDetail
        Get
            Return Me.m_AdjunctDetail
        End Get
        Set(ByVal value As AdjunctDetail)
            Me.m_AdjunctDetail = value
            Me.RaisePropertyChanged("AdjunctDetail")
        End Set
    End Property

    Public Property AdjunctProgram() As AdjunctProgram
        Get
            Return Me.AdjunctDetail.AdjunctProgram
        End Get
        Set(ByVal value As AdjunctProgram)
            Me.m_AdjunctDetail.AdjunctProgram = value
            Me.PageIsDirty = True
            Me.RaisePropertyChanged("AdjunctProgram")
        End Set
    End Property

    Public ReadOnly Property IsAdjunctEligible() As Boolean
        Get
            Return Me.AdjunctDetail.IsEligible
        End Get
    End Property

    Public Property VerificationDate() As Nullable(Of Date)
        Get
            Return Me.AdjunctDetail.VerificationDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            Me.PageIsDirty = True
            Me.m_AdjunctDetail.VerificationDate = value
            Me.RaisePropertyChanged("VerificationDate")
        End Set
    End Property

    Public Property VerifiedByAppUserID() As Nullable(Of Integer)
        Get
            Return Me.AdjunctDetail.VerifiedByAppUserID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            Me.PageIsDirty = True
            Me.m_AdjunctDetail.VerifiedByAppUserID = value
            ' VerifiedByAppUserName is also announced because it is computed from this ID.
            Me.RaisePropertyChanged(New String() {"VerifiedByAppUserID", "VerifiedByAppUserName"})
        End Set
    End Property

    Public ReadOnly Property VerifiedByAppUserName() As String
        Get
            ' The user is looked up by ID on every read. An empty string is returned when no
            ' verifier is set.
            Return If(Me.VerifiedByAppUserID.HasValue, AppUser.GetUser(Me.VerifiedByAppUserID.Value).UserName, String.Empty)
        End Get
    End Property

    Public Property IsVerified() As Boolean
        Get
            Return Me.m_AdjunctDetail.IsVerified
        End Get
        Set(ByVal value As Boolean)
            Me.PageIsDirty = True
            Me.m_AdjunctDetail.IsVerified = value
            ' Checking the box stamps the logged-in user and the current time. Unchecking clears
            ' both, so a verifier and a date exist only while IsVerified is true.
            If value = True Then
                Me.m_AdjunctDetail.VerifiedByAppUserID = AppUser.LoggedInUser.ID
                Me.m_AdjunctDetail.VerificationDate = TormevoDateTime.Now
            Else
                Me.m_AdjunctDetail.VerifiedByAppUserID = Nothing
                Me.m_AdjunctDetail.VerificationDate = Nothing
            End If
            ' A single notification covers all four values that this setter can change.
            Me.RaisePropertyChanged(New String() {"IsVerified", "VerifiedByAppUserID", "VerifiedByAppUserName", "VerificationDate"})
        End Set
    End Property

    Public Property ExternalProgramIdentifier() As String
        Get
            Return Me.AdjunctDetail.ExternalProgramIdentifier
        End Get
        Set(ByVal value As String)
            Me.m_AdjunctDetail.ExternalProgramIdentifier = value
            Me.PageIsDirty = True
            Me.RaisePropertyChanged("ExternalProgramIdentifier")
        End Set
    End Property

    ''' <summary>
    ''' This is view state only. It is not stored on the model and does not mark the page dirty.
    ''' </summary>
    Public Property IsVerifyVisible() As Boolean
        Get
            Return Me.m_IsVerifyVisible
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsVerifyVisible = value  'boolean
            Me.RaisePropertyChanged("IsVerifyVisible")
        End Set
    End Property

    Public Property AdjunctProofDocument() As AdjunctProof
        Get
            Return Me.m_AdjunctProofDocument
        End Get
        Set(ByVal value As AdjunctProof)
            Me.m_AdjunctProofDocument = value
            ' Keeps the model's proof in step with the wrapper by unwrapping AdjunctProofModel. A
            ' null wrapper clears the model's proof.
            Me.m_AdjunctDetail.AdjunctProof = If(Me.m_AdjunctProofDocument Is Nothing, Nothing, Me.m_AdjunctProofDocument.AdjunctProofModel)
            Me.PageIsDirty = True
            Me.RaisePropertyChanged("AdjunctProofDocument")
        End Set
    End Property

    Public ReadOnly Property WicCategory() As Lookup.WicCategory
        Get
            Return Me.m_WicCategory
        End Get
    End Property

    Public ReadOnly Property IndividualFullName() As String
        Get
            Return Me.m_AdjunctDetail.IndividualFullName
        End Get
    End Property

#End Region

    Public Sub New()
        Me.m_AdjunctDetail = New AdjunctDetail()
        Me.Initialize()
    End Sub
    Public Sub New(ByVal adjunctDetail As AdjunctDetail)
        Me.m_AdjunctDetail = adjunctDetail
        Me.Initialize()
    End Sub

    Private Sub Initialize()
        ' A proof wrapper is created only when the model already carries a proof.
        Me.AdjunctProofDocument = If(Me.m_AdjunctDetail.AdjunctProof Is Nothing, Nothing, New AdjunctProof(Me.m_AdjunctDetail.AdjunctProof))
        ' Built once here and exposed read-only, so later changes to the model's WICCategory do
        ' not reach this lookup.
        Me.m_WicCategory = New Lookup.WicCategory(Me.m_AdjunctDetail.WICCategory)
    End Sub

End Class

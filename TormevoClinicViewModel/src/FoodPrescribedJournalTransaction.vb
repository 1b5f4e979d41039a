' Builds a display model of one food prescription from a journal history entry. The constructor
' passes the entry to Initialize, which loads the prescription's detail rows by the entry's
' ActivityId. It turns each row into a FoodPrescriptionHelperClass holding a description, a unit
' of measure and a formatted quantity, and appends it to the lazily created
' GetFoodPrescriptionDetailsForPrescription list. Initialize then copies the date, activity
' description, participant name and staff name from the entry into backing fields. The entry is
' read only during Initialize, so later changes to it do not reach this object.
Imports Tormevo.Model
Imports Tormevo.Model.Lookup

Public Class FoodPrescribedJournalTransaction
    Inherits ViewModelBase

    Public Sub New(FoodPrescription As JournalTransactionHistory)
        Initialize(FoodPrescription)
    End Sub
#Region " Constructors "
    ''' <summary>
    ''' Initialize is public and can be called again. It appends to the existing list without
    ''' clearing it, so a second call with the same entry doubles the rows, while the scalar fields
    ''' are simply overwritten.
    ''' </summary>
    Public Sub Initialize(FoodPrescription As JournalTransactionHistory)
        ' This fresh history instance is used only to reach the detail lookup. The rows are
        ' selected by the passed entry's ActivityId, not by anything in this new instance.
        Dim objLCJournalTransactionHist As New JournalTransactionHistory
        Dim objLCMedicalDocumentation As New Model.MedicalDocumentation
        ' FoodPrescriptionDetail is reset to an empty model on every call, so it never keeps a
        ' value from an earlier call.
        FoodPrescriptionDetail = New Model.FoodPrescriptionDetail()
        Dim newlist As List(Of Model.FoodPrescriptionDetail) = objLCJournalTransactionHist.GetFoodPrescriptionDetailsForPrescription(FoodPrescription.ActivityId)
        For Each FoodCategortDetail As Model.FoodPrescriptionDetail In newlist
            Dim ObjFoodPrescriptionHelperClass As New FoodPrescriptionHelperClass
            ' Each row's FoodSubcategory and its UnitOfMeasure are dereferenced here without a
            ' check, so each row is expected to carry both.
            ObjFoodPrescriptionHelperClass.Description = FoodCategortDetail.FoodSubcategory.Description
            ObjFoodPrescriptionHelperClass.UOM = FoodCategortDetail.FoodSubcategory.UnitOfMeasure
            ObjFoodPrescriptionHelperClass.UOMName = FoodCategortDetail.FoodSubcategory.UnitOfMeasure.Name
            ' The raw numeric quantity is not stored. The subcategory turns it into display text
            ' according to its category code, so the helper's Quantity holds a string.
            ObjFoodPrescriptionHelperClass.Quantity = FoodCategortDetail.FoodSubcategory.GetQuantityStringbyCategoryCodeForPrescription(FoodCategortDetail.Quantity)
            ' Reading the property creates the list on first use, which is why Add works here even
            ' though the list was never assigned.
            GetFoodPrescriptionDetailsForPrescription.Add(ObjFoodPrescriptionHelperClass)
        Next
        m_PrescriptionDate = FoodPrescription.OccurrenceDate
        m_ActivityDescription = FoodPrescription.ActivityDescription
        m_ParticipantName = FoodPrescription.IndividualName
        m_StaffName = FoodPrescription.WICStaffNameModified
    End Sub
#End Region

#Region " Properties "
    Private m_PrescriptionDate As Date

    Public Property PrescriptionDate() As Date
        Get
            Return m_PrescriptionDate
        End Get
        Set(ByVal value As Date)
            m_PrescriptionDate = value
        End Set
    End Property

    Private m_Description As String
    Public Property Description() As String
        Get
            Return m_Description
        End Get
        Set(ByVal value As String)
            m_Description = value
        End Set
    End Property

    Private m_QuantityofMeasure As String

    Public Property QuantityofMeasure() As String
        Get
            Return m_QuantityofMeasure
        End Get
        Set(ByVal value As String)
            m_QuantityofMeasure = value
        End Set
    End Property

    Private m_StandardofMeasure As String
    Public Property StandardofMeasure() As String
        Get
            Return m_StandardofMeasure
        End Get
        Set(ByVal value As String)
            m_StandardofMeasure = value
        End Set
    End Property

    Private m_CommentDate As Date
    Public Property CommentDate() As Date
        Get
            Return m_CommentDate
        End Get
        Set(ByVal value As Date)
            m_CommentDate = value
        End Set
    End Property

    Private m_CommentDescription As String
    Public Property CommentDescription() As String
        Get
            Return m_CommentDescription
        End Get
        Set(ByVal value As String)
            m_CommentDescription = value
        End Set
    End Property

    Private m_StaffName As String
    Public Property StaffName() As String
        Get
            Return m_StaffName
        End Get
        Set(ByVal value As String)
            m_StaffName = value
        End Set
    End Property

    Private m_ActivityDescription As String
    Public Property ActivityDescription() As String
        Get
            Return m_ActivityDescription
        End Get
        Set(ByVal value As String)
            m_ActivityDescription = value
        End Set
    End Property


    Private m_ParticipantName As String

    Public Property ParticipantName() As String
        Get
            Return m_ParticipantName
        End Get
        Set(ByVal value As String)
            m_ParticipantName = value
        End Set
    End Property

    Private m_FoodPrescriptionDetail As Model.FoodPrescriptionDetail
    Public Property FoodPrescriptionDetail() As Model.FoodPrescriptionDetail
        Get
            Return m_FoodPrescriptionDetail
        End Get
        Set(ByVal value As Model.FoodPrescriptionDetail)
            m_FoodPrescriptionDetail = value
        End Set
    End Property


    Private m_GetFoodPrescriptionDetailsForPrescription As List(Of FoodPrescriptionHelperClass)
    ''' <summary>
    ''' The getter creates an empty list on demand, so Initialize and callers never read Nothing.
    ''' Assigning Nothing makes the next read start a fresh empty list.
    ''' </summary>
    Public Property GetFoodPrescriptionDetailsForPrescription() As List(Of FoodPrescriptionHelperClass)
        Get
            If m_GetFoodPrescriptionDetailsForPrescription Is Nothing Then
                m_GetFoodPrescriptionDetailsForPrescription = New List(Of FoodPrescriptionHelperClass)
            End If
            Return m_GetFoodPrescriptionDetailsForPrescription
        End Get
        Set(ByVal value As List(Of FoodPrescriptionHelperClass))
            m_GetFoodPrescriptionDetailsForPrescription = value
        End Set
    End Property

#End Region


End Class
